' Handles the mouse release on triangle26_2, a draggable piece that the player drops onto a board
' of triangle cells held in Panel1. A right-button release swaps it for triangle26_3. Any other
' release tries up to three anchor placements in order: the piece just right of a placed cell,
' then just left of one, then just below one. Each anchor, and each exact neighbour found after
' it, must carry an accepted colour code, and the piece must not sit exactly on another placed
' piece. Each accepted placement gathers the neighbours' numbers through chiffrage and opens a
' calculseul window that pairs them with the piece's own numbers under the sign chosen by
' operation. A failed drop sends the piece back to triangle26_1's position; a successful one
' increments the counter.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The whole handler works on form-level state shared with couleur_triangle and chiffrage:
    ''' couleur1 and chiffre are inputs set before each call, and couleur, chiffred, chiffreg and
    ''' chiffreb are read right after. The trg, trd and trh flags record which anchor and which
    ''' neighbours were found.
    ''' </summary>
    Private Sub triangle26_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle26_2.MouseUpEvent
        ' Button 2 is the right button. It swaps this tile for triangle26_3, the next orientation
        ' of tile 26. The rest of the handler does not run on triangle26_2.
        If e.button = 2 Then
            ' Hiding this control and showing triangle26_3 changes which control receives the next
            ' mouse events. The Exit Sub below then leaves the placement logic for that control's
            ' own handler.
            triangle26_2.Visible = False
            triangle26_3.Visible = True
            ' Without BringToFront, triangle26_3 could be drawn beneath board cells it overlaps
            ' and would not receive clicks there.
            triangle26_3.BringToFront()
            Exit Sub
        End If

        ' gere le rotation du triangle # 26
        If e.button = 1 Then
            ' Only button 1 clears _mouseDown. Every button other than 2 still goes on through the
            ' placement checks below.
            _mouseDown = False
        End If

        ' These nine flags are not declared in this handler, so they keep their values from the
        ' previous drop. Clearing them first stops an old success from making this drop look
        ' placed or from adding rows to the calculation window. Row 1 (g), row 2 (d) and row 3 (h)
        ' flags are used by placements 1, 2 and 3 respectively.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' couleur des chiffres

        chiffre1g = 4
        ' These are the three numbers the piece itself carries. The pairing code below always puts
        ' chiffre1g against the neighbour found on the g check, chiffre1d against the d check and
        ' chiffre1h against the b check, so changing one value changes every sum that uses that
        ' side.
        chiffre1d = 5
        chiffre1h = 8

        ' à droite

        For a = 1 To 61    ' lignes
            ' Placement 1: rows 1 to 61 and only the odd columns 1, 3 and 5 are scanned as
            ' possible anchor cells. Even columns are checked separately further down for overlap.
            For b = 1 To 5 Step 2       ' colonnes 
                ' For a = 12 and b = 3 the name becomes "triangle12_3". The loop below finds the
                ' control by comparing names, not by a lookup.
                triangle = "triangle" + a.ToString + "_" + b.ToString
                ' Every control in Panel1 is compared against the one name. This costs 61 × 3
                ' passes over the whole collection per scan, and the handler runs several such
                ' scans.
                For Each ctrl In Panel1.Controls

                    ' intervertis avec seul
                    If ctrl.Name = triangle Then
                        ' A disabled cell is one that already holds a placed piece; a free cell
                        ' cannot anchor. The Top test only accepts drops above socle1 by at least
                        ' one triangle1_1 height, so a release over the bottom strip is never
                        ' snapped here.
                        If ctrl.Enabled = False And triangle26_2.Top < socle1.Top - triangle1_1.Height Then

                            ' est sur la case
                            ' couleur du chiffre de a droite

                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' Mid from position 9 drops the 8-letter prefix "triangle". For
                            ' "triangle12_3" it yields "12_3", so couleur1 = "coul12_3d". The
                            ' colour test two lines down reads couleur, which the code expects
                            ' couleur_triangle to set from couleur1.
                            couleur_triangle()

                            ' This is a ±10 pixel tolerance around the point 30 pixels right of
                            ' the cell. Example: cell at Top 100, Left 100 and piece at Top 105,
                            ' Left 132 gives 5 and 2, both inside the range, so the piece snaps
                            ' below to Top 100, Left 130.
                            If (triangle26_2.Top - ctrl.Top <= 10 And triangle26_2.Top - ctrl.Top >= -10 And triangle26_2.Left - (ctrl.Left + 30) <= 10 And triangle26_2.Left - (ctrl.Left + 30) >= -10) Then
                                ' The right side accepts colour codes 1 and 4 only. Code 4 is also
                                ' accepted on the left and bottom checks, so it matches any side.
                                If couleur = 1 Or couleur = 4 Then
                                    ' recupere le nombre
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffre must be set before chiffrage runs; the result is
                                    ' then read from chiffred, the variable matching the "d"
                                    ' suffix.
                                    chiffrage()
                                    ' chiffre2d becomes the first number of row 1 in the
                                    ' calculation window, paired with chiffre1g.
                                    chiffre2d = chiffred   ' chiffre sur la colonne # 2
                                    ' Snapping to the exact offset is required: the neighbour
                                    ' checks below use exact equality, so an unsnapped piece would
                                    ' find no neighbours.
                                    triangle26_2.Top = ctrl.Top
                                    triangle26_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, in the same way board
                                    ' cells are marked. Because of that, the overlap scan further
                                    ' down must skip this control by name.
                                    triangle26_2.Enabled = False
                                    ' trg1 = 1 makes the following neighbour scans run and blocks
                                    ' placements 2 and 3.
                                    trg1 = 1

                                Else
                                    ' A colour mismatch sends the piece back to triangle26_1's
                                    ' coordinates. Enabled was not changed on this path, so it is
                                    ' left as is. Exit Sub also skips the counter and the
                                    ' calculation window.
                                    triangle26_2.Top = triangle26_1.Top
                                    triangle26_2.Left = triangle26_1.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If

                Next
            Next
        Next

        ' à gauche

        If trg1 = 1 Then
            ' Neighbour scans only make sense once the piece has snapped, because they compare
            ' exact coordinates.
            For c = 1 To 61    ' lignes
                For d = 1 To 5 Step 2       ' colonnes 
                    ' Reuses the same odd-column grid as the anchor scan. The anchor cell itself
                    ' cannot match, because its Left differs from the tested position by 60
                    ' pixels.
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Panel1.Controls

                        ' intervertis avec seul
                        If ctrl2.Name = triangle2 Then
                            ' Only placed (disabled) cells count as neighbours. An empty cell at
                            ' the matching spot adds no row and does not reject the drop.
                            If ctrl2.Enabled = False Then
                                ' est sur la case

                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                ' couleur1 now uses the "g" suffix, so the colour is read from the
                                ' neighbour's left side.
                                couleur_triangle()

                                ' Exact match on the cell whose Left is 30 pixels greater than the
                                ' snapped piece's and whose Top is equal; no tolerance is needed
                                ' after snapping.
                                If triangle26_2.Left + 30 = ctrl2.Left And triangle26_2.Top = ctrl2.Top Then
                                    ' The left side accepts codes 3 and 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        ' recupere le nombre
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g becomes row 2's first number, paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        ' trd1 = 1 tells the window code to fill row 2 instead of
                                        ' writing "/" placeholders.
                                        trd1 = 1

                                    Else
                                        ' A wrong neighbour colour undoes the snap: the piece goes
                                        ' home and is re-enabled so it can be dragged again. trg1
                                        ' stays 1, but Exit Sub means no window opens and the
                                        ' counter does not change.
                                        triangle26_2.Top = triangle26_1.Top
                                        triangle26_2.Left = triangle26_1.Left
                                        triangle26_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If

                    Next
                Next
            Next

        End If

        ' en bas
        If trg1 = 1 Then
            ' Third check for placement 1: a placed cell exactly above the piece.
            For f = 1 To 61    ' lignes
                For g = 1 To 5 Step 2       ' colonnes 
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Panel1.Controls

                        ' intervertis avec seul
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' est sur la case

                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                ' The neighbour must sit exactly 53 pixels higher with the same
                                ' Left. Example: piece snapped at Top 153, Left 130 matches a cell
                                ' at Top 100, Left 130.
                                If triangle26_2.Top - 53 = ctrl3.Top And triangle26_2.Left = ctrl3.Left Then
                                    ' The bottom check accepts codes 2 and 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        ' recupere le nombre
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        ' chiffre4b fills row 3, paired with chiffre1h. Placement
                                        ' 2 writes the same variable.
                                        chiffre4b = chiffreb
                                        ' trh1 = 1 enables row 3 in the window.
                                        trh1 = 1

                                    Else
                                        triangle26_2.Top = triangle26_1.Top
                                        triangle26_2.Left = triangle26_1.Left
                                        triangle26_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Next
                Next
            Next

        End If

        ' retour
        For h = 1 To 61    ' lignes
            ' Overlap scan on even columns 2, 4 and 6. It runs even when no anchor was found, and
            ' a piece resting exactly on a placed even-column control is sent home.
            For i = 2 To 6 Step 2       ' colonnes 
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls

                    ' intervertis avec seul
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes triangle26_2 itself: after snapping it is
                            ' disabled and sits at its own coordinates, so without it every
                            ' successful drop would be rejected as overlapping.
                            If triangle26_2.Top = ctrl4.Top And triangle26_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle26_2" Then
                                'est superpose
                                triangle26_2.Enabled = True
                                ' Enabled is restored so a piece that snapped and was disabled can
                                ' be dragged again.
                                triangle26_2.Top = triangle26_1.Top
                                triangle26_2.Left = triangle26_1.Left
                                triangle26_2.Enabled = True
                                ' Leaving here skips the window and the counter even though trg1
                                ' may already be 1.
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' operation opposée opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation
        ' operation opposée opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation
        ' operation opposée opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation
        ' operation opposée opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation
        ' operation opposée opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation
        ' operation opposée opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation
        ' operation opposée opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation
        ' operation opposée opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation
        ' operation opposée opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation
        ' operation opposée opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation opposée operation

        If trg1 = 1 Then
            ' A new calculseul window is created for each successful drop; this handler keeps no
            ' reference to it after returning.
            Dim calculs11 As calculseul = New calculseul
            calculs11.Show()
            ' Timer2 and valide are switched on only when a window actually opens. The same two
            ' steps repeat for placements 2 and 3.
            Timer2.Enabled = True
            valide.Text = "1"
            ' Operation 1 (+) keeps a fixed order: neighbour number first, the piece's number
            ' second.
            If operation = 1 Then
                ' affihce chiffres
                calculs11.chiffre1.Text = chiffre2d
                calculs11.chiffre2.Text = chiffre1g
                calculs11.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Operations 2 (-) and 4 (:) put the larger value first. Example: chiffre2d = 3
                ' and chiffre1g = 4 gives "4 - 3". On equal values the Else branch puts the
                ' piece's number first.
                If chiffre2d > chiffre1g Then
                    calculs11.chiffre1.Text = chiffre2d
                    calculs11.chiffre2.Text = chiffre1g
                Else
                    calculs11.chiffre1.Text = chiffre1g
                    calculs11.chiffre2.Text = chiffre2d
                End If
                calculs11.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the timer before each draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal odds. The odds decide whether the neighbour's number or the
                ' piece's number appears first in the x row.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculs11.chiffre1.Text = chiffre2d
                    calculs11.chiffre2.Text = chiffre1g
                Else
                    calculs11.chiffre1.Text = chiffre1g
                    calculs11.chiffre2.Text = chiffre2d
                End If
                calculs11.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculs11.chiffre1.Text = chiffre2d
                    calculs11.chiffre2.Text = chiffre1g
                Else
                    calculs11.chiffre1.Text = chiffre1g
                    calculs11.chiffre2.Text = chiffre2d
                End If
                calculs11.signe1.Text = ":"
            End If

            ' Row 2 repeats the same four-way pattern with chiffre3g and chiffre1d, only when the
            ' left-side neighbour was found.
            If trd1 = 1 Then
                If operation = 1 Then
                    ' affiche chiffres
                    calculs11.chiffre3.Text = chiffre3g
                    calculs11.chiffre4.Text = chiffre1d
                    calculs11.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' As in row 1, 7 against 5 shows "7 - 5" or "7 : 5", and a tie puts chiffre1d
                    ' first.
                    If chiffre3g > chiffre1d Then
                        calculs11.chiffre3.Text = chiffre3g
                        calculs11.chiffre4.Text = chiffre1d
                    Else
                        calculs11.chiffre3.Text = chiffre1d
                        calculs11.chiffre4.Text = chiffre3g
                    End If
                    calculs11.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculs11.chiffre3.Text = chiffre3g
                        calculs11.chiffre4.Text = chiffre1d
                    Else
                        calculs11.chiffre3.Text = chiffre1d
                        calculs11.chiffre4.Text = chiffre3g
                    End If
                    calculs11.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculs11.chiffre3.Text = chiffre3g
                        calculs11.chiffre4.Text = chiffre1d
                    Else
                        calculs11.chiffre3.Text = chiffre1d
                        calculs11.chiffre4.Text = chiffre3g
                    End If
                    calculs11.signe2.Text = ":"
                End If
            End If

            ' Row 3 uses chiffre4b against chiffre1h, only when the neighbour above was found.
            If trh1 = 1 Then

                If operation = 1 Then
                    ' affiche chiffres
                    calculs11.chiffre5.Text = chiffre4b
                    calculs11.chiffre6.Text = chiffre1h
                    calculs11.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculs11.chiffre5.Text = chiffre4b
                        calculs11.chiffre6.Text = chiffre1h
                    Else
                        calculs11.chiffre5.Text = chiffre1h
                        calculs11.chiffre6.Text = chiffre4b
                    End If
                    calculs11.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculs11.chiffre5.Text = chiffre4b
                        calculs11.chiffre6.Text = chiffre1h
                    Else
                        calculs11.chiffre5.Text = chiffre1h
                        calculs11.chiffre6.Text = chiffre4b
                    End If
                    calculs11.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculs11.chiffre5.Text = chiffre4b
                        calculs11.chiffre6.Text = chiffre1h
                    Else
                        calculs11.chiffre5.Text = chiffre1h
                        calculs11.chiffre6.Text = chiffre4b
                    End If
                    calculs11.signe3.Text = ":"
                End If
            End If
            ' A missing neighbour fills row 2 with "/" and disables its result box, so the player
            ' cannot type an answer there.
            If trd1 = 0 Then
                calculs11.chiffre3.Text = "/"
                calculs11.chiffre4.Text = "/"
                calculs11.resultat2.Text = "/"
                ' Disabling resultat2 here, with the "/" text, is the only thing the window
                ' receives for an unused row; this handler never hides the row.
                calculs11.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculs11.chiffre5.Text = "/"
                calculs11.chiffre6.Text = "/"
                calculs11.resultat3.Text = "/"
                calculs11.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are empty; with one neighbour or
            ' more it stays active.
            If trd1 = 0 And trh1 = 0 Then
                calculs11.total.Text = "/"
                calculs11.total.Enabled = False
            End If

            ' When chiffremultiple is 1, every filled row gets a "nombrechiffre x" prefix before
            ' both of its numbers. Example: nombrechiffre 3 shows "3 x" before each number; rows
            ' left as "/" get no prefix.
            If chiffremultiple = 1 Then
                calculs11.m1.Text = nombrechiffre & " x"
                calculs11.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculs11.m3.Text = nombrechiffre & " x"
                    calculs11.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calculs11.m5.Text = nombrechiffre & " x"
                    calculs11.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' opération opposée opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération
        ' opération opposée opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération
        ' opération opposée opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération
        ' opération opposée opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération
        ' opération opposée opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération
        ' opération opposée opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération
        ' opération opposée opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération
        ' opération opposée opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération
        ' opération opposée opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération
        ' opération opposée opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération opposée opération

        If trg1 = 0 Then ' opération triangle de gauche (2)
            ' Placement 2 runs only when placement 1 found no anchor. It tries the piece to the
            ' left of a placed cell, over the same odd-column grid.
            For a = 1 To 61    ' lignes
                For b = 1 To 5 Step 2       ' colonnes  colonnes  colonnes  colonnes  colonnes  
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls

                        ' intervertis avec seul
                        If ctrl.Name = triangle Then
                            ' Same preconditions as placement 1: the anchor must be a placed cell,
                            ' and the release must be above socle1 by a triangle1_1 height.
                            If ctrl.Enabled = False And triangle26_2.Top < socle1.Top - triangle1_1.Height Then

                                ' est sur la case
                                ' couleur du chiffre de à gauche

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                ' The "g" suffix reads the anchor's left-side colour, because in
                                ' this placement the piece touches the cell's left side.
                                couleur_triangle()
                                ' Tolerance is ±10 pixels around the point 30 pixels left of the
                                ' cell. Example: cell Left 100, piece Left 65 gives 65 - 70 = -5,
                                ' so the piece snaps to Left 70.
                                If triangle26_2.Top - ctrl.Top <= 10 And triangle26_2.Top - ctrl.Top >= -10 And triangle26_2.Left - (ctrl.Left - 30) <= 10 And triangle26_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        ' recupere le nombre
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre2g is row 1's first number, paired below with
                                        ' chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle26_2.Top = ctrl.Top
                                        triangle26_2.Left = ctrl.Left - 30
                                        triangle26_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not cleared
                                        ' anywhere in this handler, so it keeps 1 across later
                                        ' drops.
                                        gauche = 1
                                    Else
                                        triangle26_2.Top = triangle26_1.Top
                                        triangle26_2.Left = triangle26_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Next
                Next
            Next

            ' opération triangle de  droite
            If trg2 = 1 Then
                ' Neighbour check after placement 2: an exact cell whose Left is 30 pixels less
                ' than the piece's, with the same Top.
                For c = 1 To 61    ' lignes
                    For d = 1 To 5 Step 2       ' colonnes  colonnes  colonnes  colonnes  colonnes  
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls

                            ' intervertis avec seul
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' Example: piece snapped at Left 70 matches a placed cell at
                                    ' Left 40 on the same Top.
                                    If triangle26_2.Left - 30 = ctrl2.Left And triangle26_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            ' recupere le nombre
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            ' chiffre3d fills row 2 against chiffre1g.
                                            chiffre3d = chiffred
                                            ' trd2 plays, for placement 2, the role trd1 plays for
                                            ' placement 1.
                                            trd2 = 1
                                        Else
                                            triangle26_2.Top = triangle26_1.Top
                                            triangle26_2.Left = triangle26_1.Left
                                            triangle26_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If

                        Next
                    Next
                Next
            End If

            'opération triangle du bas

            If trg2 = 1 Then
                ' Cell exactly 53 pixels above the piece, as in placement 1.
                For f = 1 To 61    ' lignes
                    For g = 1 To 5 Step 2       ' colonnes  colonnes  colonnes  colonnes  colonnes  
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls

                            ' intervertis avec seul
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    ' Exact equality only; a neighbour off by even one pixel is
                                    ' ignored rather than rejected.
                                    If triangle26_2.Top - 53 = ctrl3.Top And triangle26_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            ' recupere le nombre
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            ' chiffre4b is shared with placement 1, and row 3
                                            ' pairs it with chiffre1h here too.
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle26_2.Top = triangle26_1.Top
                                            triangle26_2.Left = triangle26_1.Left
                                            triangle26_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' retour
            For h = 1 To 61    ' lignes
                ' Same overlap test on even columns, repeated inside placement 2. It runs whether
                ' or not trg2 was set.
                For i = 2 To 6 Step 2       ' colonnes  colonnes  colonnes  colonnes  colonnes  
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls

                        ' intervertis avec triangle26_2
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' triangle26_2 is excluded by name for the same reason as before:
                                ' it is disabled at its own position once snapped.
                                If triangle26_2.Top = ctrl4.Top And triangle26_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle26_2" Then
                                    'est superpose
                                    triangle26_2.Enabled = True
                                    triangle26_2.Top = triangle26_1.Top
                                    triangle26_2.Left = triangle26_1.Left

                                    triangle26_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' affichage des calculs

            If trg2 = 1 Then
                ' The window for placement 2 is filled with the same layout as placement 1, with
                ' left and right swapped.
                Dim calculs11g As calculseul = New calculseul
                calculs11g.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                ' Row 1 pairs the anchor's left number chiffre2g with the piece's chiffre1d.
                If operation = 1 Then
                    ' affihce chiffres
                    calculs11g.chiffre1.Text = chiffre2g
                    calculs11g.chiffre2.Text = chiffre1d
                    calculs11g.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger value first for subtraction. Example: chiffre2g = 9, chiffre1d = 5
                    ' gives "9 - 5".
                    If chiffre2g > chiffre1d Then
                        calculs11g.chiffre1.Text = chiffre2g
                        calculs11g.chiffre2.Text = chiffre1d
                    Else
                        calculs11g.chiffre1.Text = chiffre1d
                        calculs11g.chiffre2.Text = chiffre2g
                    End If
                    calculs11g.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculs11g.chiffre1.Text = chiffre2g
                        calculs11g.chiffre2.Text = chiffre1d
                    Else
                        calculs11g.chiffre1.Text = chiffre1d
                        calculs11g.chiffre2.Text = chiffre2g
                    End If
                    calculs11g.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculs11g.chiffre1.Text = chiffre2g
                        calculs11g.chiffre2.Text = chiffre1d
                    Else
                        calculs11g.chiffre1.Text = chiffre1d
                        calculs11g.chiffre2.Text = chiffre2g
                    End If
                    calculs11g.signe1.Text = ":"
                End If

                ' Row 2 pairs chiffre3d with chiffre1g only when the trd2 neighbour was found.
                If trd2 = 1 Then
                    If operation = 1 Then
                        ' affiche chiffres
                        calculs11g.chiffre3.Text = chiffre3d
                        calculs11g.chiffre4.Text = chiffre1g
                        calculs11g.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculs11g.chiffre3.Text = chiffre3d
                            calculs11g.chiffre4.Text = chiffre1g
                        Else
                            calculs11g.chiffre3.Text = chiffre1g
                            calculs11g.chiffre4.Text = chiffre3d
                        End If
                        calculs11g.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculs11g.chiffre3.Text = chiffre3d
                            calculs11g.chiffre4.Text = chiffre1g
                        Else
                            calculs11g.chiffre3.Text = chiffre1g
                            calculs11g.chiffre4.Text = chiffre3d
                        End If
                        calculs11g.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculs11g.chiffre3.Text = chiffre3d
                            calculs11g.chiffre4.Text = chiffre1g
                        Else
                            calculs11g.chiffre3.Text = chiffre1g
                            calculs11g.chiffre4.Text = chiffre3d
                        End If
                        calculs11g.signe2.Text = ":"
                    End If
                End If

                ' Row 3 pairs chiffre4b with chiffre1h only when the trh2 neighbour was found.
                If trh2 = 1 Then

                    If operation = 1 Then
                        ' affiche chiffres
                        calculs11g.chiffre5.Text = chiffre4b
                        calculs11g.chiffre6.Text = chiffre1h
                        calculs11g.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculs11g.chiffre5.Text = chiffre4b
                            calculs11g.chiffre6.Text = chiffre1h
                        Else
                            calculs11g.chiffre5.Text = chiffre1h
                            calculs11g.chiffre6.Text = chiffre4b
                        End If
                        calculs11g.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculs11g.chiffre5.Text = chiffre4b
                            calculs11g.chiffre6.Text = chiffre1h
                        Else
                            calculs11g.chiffre5.Text = chiffre1h
                            calculs11g.chiffre6.Text = chiffre4b
                        End If
                        calculs11g.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculs11g.chiffre5.Text = chiffre4b
                            calculs11g.chiffre6.Text = chiffre1h
                        Else
                            calculs11g.chiffre5.Text = chiffre1h
                            calculs11g.chiffre6.Text = chiffre4b
                        End If
                        calculs11g.signe3.Text = ":"
                    End If
                End If
                ' Unfilled rows get "/" and a disabled result box, as for placement 1.
                If trd2 = 0 Then
                    calculs11g.chiffre3.Text = "/"
                    calculs11g.chiffre4.Text = "/"
                    calculs11g.resultat2.Text = "/"
                    calculs11g.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculs11g.chiffre5.Text = "/"
                    calculs11g.chiffre6.Text = "/"
                    calculs11g.resultat3.Text = "/"
                    calculs11g.resultat3.Enabled = False
                End If
                ' Total is disabled only when placement 2 found neither extra neighbour.
                If trd2 = 0 And trh2 = 0 Then
                    calculs11g.total.Text = "/"
                    calculs11g.total.Enabled = False
                End If

                ' Multiplier prefixes are written only for row 1 and the rows that were filled.
                If chiffremultiple = 1 Then

                    calculs11g.m1.Text = nombrechiffre & " x"
                    calculs11g.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculs11g.m3.Text = nombrechiffre & " x"
                        calculs11g.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calculs11g.m5.Text = nombrechiffre & " x"
                        calculs11g.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

            ' opération triangle du bas

            '  opération triangle du bas (3)
            If trg1 = 0 And trg2 = 0 Then
                ' Placement 3 runs only after both side placements failed. It tries the piece
                ' directly below a placed cell, still inside the trg1 = 0 block.
                For a = 1 To 61    ' lignes
                    For b = 1 To 5 Step 2       ' colonnes
                        triangle = "triangle" + a.ToString + "_" + b.ToString
                        For Each ctrl In Panel1.Controls

                            ' intervertis avec seul
                            If ctrl.Name = triangle Then
                                ' Same placed-cell and above-socle1 preconditions as the other two
                                ' anchors.
                                If ctrl.Enabled = False And triangle26_2.Top < socle1.Top - triangle1_1.Height Then

                                    ' est sur la case

                                    couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                    couleur_triangle()
                                    ' Tolerance is ±10 around 53 pixels below the cell with equal
                                    ' Left. Example: cell Top 100, piece Top 160 gives 160 - 100 -
                                    ' 53 = 7, so it snaps to Top 153.
                                    If triangle26_2.Top - ctrl.Top - 53 <= 10 And triangle26_2.Top - ctrl.Top - 53 >= -10 And triangle26_2.Left - (ctrl.Left) <= 10 And triangle26_2.Left - (ctrl.Left) >= -10 Then
                                        If couleur = 2 Or couleur = 4 Then
                                            ' recupere le nombre
                                            chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                            chiffrage()
                                            chiffre2b = chiffreb
                                            ' The snap puts the piece exactly 53 pixels under the
                                            ' cell so the exact neighbour tests below can match.
                                            triangle26_2.Top = ctrl.Top + 53
                                            triangle26_2.Left = ctrl.Left
                                            triangle26_2.Enabled = False
                                            ' trg3 is set only here; it enables the neighbour
                                            ' scans and the window for placement 3.
                                            trg3 = 1
                                        Else
                                            triangle26_2.Top = triangle26_1.Top
                                            triangle26_2.Left = triangle26_1.Left
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next
                    Next
                Next

                ' opération triangle de droite
                If trg3 = 1 Then
                    ' Right-side neighbour check: a cell 30 pixels to the left on the same Top,
                    ' read with the "d" colour.
                    For c = 1 To 61    ' lignes
                        For d = 1 To 5 Step 2       ' colonnes  colonnes  colonnes  colonnes  colonnes  
                            triangle2 = "triangle" + c.ToString + "_" + d.ToString
                            For Each ctrl2 In Panel1.Controls

                                ' intervertis avec seul
                                If ctrl2.Name = triangle2 Then
                                    If ctrl2.Enabled = False Then
                                        couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                        couleur_triangle()
                                        ' Example: piece at Left 130 matches a placed cell at Left
                                        ' 100.
                                        If triangle26_2.Left - 30 = ctrl2.Left And triangle26_2.Top = ctrl2.Top Then
                                            If couleur = 1 Or couleur = 4 Then
                                                ' recupere le nombre
                                                chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                                chiffrage()
                                                ' chiffre3d fills row 2 against chiffre1g.
                                                chiffre3d = chiffred
                                                trd3 = 1
                                            Else
                                                triangle26_2.Top = triangle26_1.Top
                                                triangle26_2.Left = triangle26_1.Left
                                                triangle26_2.Enabled = True
                                                Exit Sub
                                            End If
                                        End If
                                    End If

                                End If

                            Next
                        Next
                    Next
                End If

                ' opération triangle d gauche

                If trg3 = 1 Then
                    ' Left-side neighbour check: a cell 30 pixels to the right on the same Top,
                    ' read with the "g" colour.
                    For f = 1 To 61    ' lignes
                        For g = 1 To 5 Step 2       ' colonnes  colonnes  colonnes  colonnes  colonnes  
                            triangle3 = "triangle" + f.ToString + "_" + g.ToString
                            For Each ctrl3 In Panel1.Controls

                                ' intervertis avec seul
                                If ctrl3.Name = triangle3 Then
                                    If ctrl3.Enabled = False Then
                                        couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                        couleur_triangle()
                                        ' Example: piece at Left 130 matches a placed cell at Left
                                        ' 160 with the same Top.
                                        If triangle26_2.Left + 30 = ctrl3.Left And triangle26_2.Top = ctrl3.Top Then
                                            If couleur = 3 Or couleur = 4 Then
                                                ' recupere le nombre
                                                chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                                chiffrage()
                                                ' chiffre4g is used only by placement 3; row 3 pairs
                                                ' it with chiffre1d, not chiffre1h.
                                                chiffre4g = chiffreg
                                                trh3 = 1
                                            Else
                                                triangle26_2.Top = triangle26_1.Top
                                                triangle26_2.Left = triangle26_1.Left
                                                triangle26_2.Enabled = True
                                                Exit Sub
                                            End If
                                        End If
                                    End If

                                End If

                            Next
                        Next
                    Next
                End If

                ' retour
                For h = 1 To 61    ' lignes
                    ' Overlap scan repeated for placement 3, on even columns 2, 4 and 6.
                    For i = 2 To 6 Step 2       ' colonnes  colonnes  colonnes  colonnes  colonnes  
                        triangle4 = "triangle" + h.ToString + "_" + i.ToString
                        For Each ctrl4 In Panel1.Controls

                            ' intervertis avec triangle26_2
                            If ctrl4.Name = triangle4 Then
                                If ctrl4.Enabled = False Then
                                    ' A piece resting exactly on another placed even-column
                                    ' control is sent home and re-enabled.
                                    If triangle26_2.Top = ctrl4.Top And triangle26_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle26_2" Then
                                        'est superpose
                                        triangle26_2.Enabled = True
                                        triangle26_2.Top = triangle26_1.Top
                                        triangle26_2.Left = triangle26_1.Left

                                        triangle26_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

                ' affichage des calculs

                If trg3 = 1 Then
                    ' Window for placement 3: row 1 uses the anchor's bottom number against
                    ' chiffre1h.
                    Dim calculs11b As calculseul = New calculseul
                    calculs11b.Show()
                    Timer2.Enabled = True
                    valide.Text = "1"
                    ' Operation codes 1 to 4 map to "+", "-", "x" and ":". Any other value leaves
                    ' row 1's texts untouched.
                    If operation = 1 Then
                        ' affihce chiffres
                        calculs11b.chiffre1.Text = chiffre2b
                        calculs11b.chiffre2.Text = chiffre1h
                        calculs11b.signe1.Text = "+"
                    ElseIf operation = 2 Then
                        ' Example: chiffre2b = 2, chiffre1h = 8 is not greater, so "8 - 2" is
                        ' shown.
                        If chiffre2b > chiffre1h Then
                            calculs11b.chiffre1.Text = chiffre2b
                            calculs11b.chiffre2.Text = chiffre1h
                        Else
                            calculs11b.chiffre1.Text = chiffre1h
                            calculs11b.chiffre2.Text = chiffre2b
                        End If
                        calculs11b.signe1.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculs11b.chiffre1.Text = chiffre2b
                            calculs11b.chiffre2.Text = chiffre1h
                        Else
                            calculs11b.chiffre1.Text = chiffre1h
                            calculs11b.chiffre2.Text = chiffre2b
                        End If
                        calculs11b.signe1.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre2b > chiffre1h Then
                            calculs11b.chiffre1.Text = chiffre2b
                            calculs11b.chiffre2.Text = chiffre1h
                        Else
                            calculs11b.chiffre1.Text = chiffre1h
                            calculs11b.chiffre2.Text = chiffre2b
                        End If
                        calculs11b.signe1.Text = ":"
                    End If

                    ' Row 2 pairs chiffre3d with chiffre1g only when trd3 is set.
                    If trd3 = 1 Then
                        If operation = 1 Then
                            ' affiche chiffres
                            calculs11b.chiffre3.Text = chiffre3d
                            calculs11b.chiffre4.Text = chiffre1g
                            calculs11b.signe2.Text = "+"
                        ElseIf operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculs11b.chiffre3.Text = chiffre3d
                                calculs11b.chiffre4.Text = chiffre1g
                            Else
                                calculs11b.chiffre3.Text = chiffre1g
                                calculs11b.chiffre4.Text = chiffre3d
                            End If
                            calculs11b.signe2.Text = "-"
                        ElseIf operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculs11b.chiffre3.Text = chiffre3d
                                calculs11b.chiffre4.Text = chiffre1g
                            Else
                                calculs11b.chiffre3.Text = chiffre1g
                                calculs11b.chiffre4.Text = chiffre3d
                            End If
                            calculs11b.signe2.Text = "x"
                        ElseIf operation = 4 Then
                            If chiffre3d > chiffre1g Then
                                calculs11b.chiffre3.Text = chiffre3d
                                calculs11b.chiffre4.Text = chiffre1g
                            Else
                                calculs11b.chiffre3.Text = chiffre1g
                                calculs11b.chiffre4.Text = chiffre3d
                            End If
                            calculs11b.signe2.Text = ":"
                        End If
                    End If

                    ' Row 3 pairs chiffre4g with chiffre1d only when trh3 is set.
                    If trh3 = 1 Then

                        If operation = 1 Then
                            ' affiche chiffres
                            calculs11b.chiffre5.Text = chiffre4g
                            calculs11b.chiffre6.Text = chiffre1d
                            calculs11b.signe3.Text = "+"
                        ElseIf operation = 2 Then
                            ' Larger first for "-" and ":": chiffre4g = 6 against chiffre1d = 5
                            ' shows "6 : 5".
                            If chiffre4g > chiffre1d Then
                                calculs11b.chiffre5.Text = chiffre4g
                                calculs11b.chiffre6.Text = chiffre1d
                            Else
                                calculs11b.chiffre5.Text = chiffre1d
                                calculs11b.chiffre6.Text = chiffre4g
                            End If
                            calculs11b.signe3.Text = "-"
                        ElseIf operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculs11b.chiffre5.Text = chiffre4g
                                calculs11b.chiffre6.Text = chiffre1d
                            Else
                                calculs11b.chiffre5.Text = chiffre1d
                                calculs11b.chiffre6.Text = chiffre4g
                            End If
                            calculs11b.signe3.Text = "x"
                        ElseIf operation = 4 Then
                            If chiffre4g > chiffre1d Then
                                calculs11b.chiffre5.Text = chiffre4g
                                calculs11b.chiffre6.Text = chiffre1d
                            Else
                                calculs11b.chiffre5.Text = chiffre1d
                                calculs11b.chiffre6.Text = chiffre4g
                            End If
                            calculs11b.signe3.Text = ":"
                        End If
                    End If
                    ' Unused rows are marked "/" with their result boxes disabled.
                    If trd3 = 0 Then
                        calculs11b.chiffre3.Text = "/"
                        calculs11b.chiffre4.Text = "/"
                        calculs11b.resultat2.Text = "/"
                        calculs11b.resultat2.Enabled = False
                    End If

                    If trh3 = 0 Then
                        calculs11b.chiffre5.Text = "/"
                        calculs11b.chiffre6.Text = "/"
                        calculs11b.resultat3.Text = "/"
                        calculs11b.resultat3.Enabled = False
                    End If
                    If trd3 = 0 And trh3 = 0 Then
                        calculs11b.total.Text = "/"
                        calculs11b.total.Enabled = False
                    End If

                    ' Prefixes follow the same filled-rows rule as the other placements.
                    If chiffremultiple = 1 Then
                        calculs11b.m1.Text = nombrechiffre & " x"
                        calculs11b.m2.Text = nombrechiffre & " x"
                        If trd3 = 1 Then
                            calculs11b.m3.Text = nombrechiffre & " x"
                            calculs11b.m4.Text = nombrechiffre & " x"
                        End If

                        If trh3 = 1 Then
                            calculs11b.m5.Text = nombrechiffre & " x"
                            calculs11b.m6.Text = nombrechiffre & " x"
                        End If
                    End If
                End If
            End If
        End If

        ' perdu

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No anchor matched in any placement. The piece goes back to triangle26_1's
            ' coordinates; Enabled is not touched, since no snap disabled it.
            triangle26_2.Top = triangle26_1.Top
            triangle26_2.Left = triangle26_1.Left
        End If

        ' Reached only by drops that were not rejected by an Exit Sub, so each counted drop also
        ' opened one calculation window. compteurtriangle is shown as text in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
