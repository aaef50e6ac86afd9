' Handles a mouse release on the triangle25_4 tile in Panel1. A right-button release swaps it for
' triangle25_5. Any other release tries to dock it beside a disabled odd-numbered tile: first to
' that tile's right, then to its left, then below it. Each attempt sets couleur1 or chiffre, calls
' couleur_triangle or chiffrage, then reads couleur, chiffred, chiffreg or chiffreb, so each call
' must stay paired with its string setup. A successful dock checks two more neighbours, rejects
' overlaps with disabled even-numbered tiles, opens a calculseul window with up to three
' arithmetic rows, and bumps a counter.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every button release over the tile. The three calculseul variables are local, so
    ''' each successful drop opens a new window and this method keeps no reference to it after
    ''' returning.
    ''' </summary>
    Private Sub triangle25_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle25_4.MouseUpEvent
        ' At most one of these three is created per call, because the second branch needs trg1 = 0
        ' and the third needs both trg1 and trg2 to be 0.
        Dim calculdroit As calculseul
        Dim calculgauche As calculseul
        Dim calculdebas As calculseul

        ' A right-button release hides this tile and shows triangle25_5 in its place. The checks
        ' below do not run for triangle25_4.
        If e.button = 2 Then 'bouton droit souris relâché
            ' The tile is hidden before triangle25_5 is shown, so only one orientation is visible
            ' at a time.
            triangle25_4.Visible = False

            triangle25_5.Visible = True 'rotation 90°
            ' BringToFront raises triangle25_5 in Panel1's z-order, so it is drawn over any
            ' overlapping controls and takes clicks ahead of them.
            triangle25_5.BringToFront()
            ' Leaving here skips the left-button bookkeeping below, so a right-button release
            ' never clears _mouseDown.
            Exit Sub

        End If

        ' _mouseDown is cleared only for button value 1. Any other non-right value still runs the
        ' docking checks below with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False 'bouton gauche de la souris est relâché
        End If

        ' These nine flags are form fields, so they are cleared on every release; otherwise a
        ' neighbour found on an earlier drop would still count. The trg flags mark the first dock
        ' in each branch, while trd and trh mark that branch's second and third neighbour rows.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0



        'ouverture du bon triangle avant
        'chiffres unités.
        chiffre1g = 4
        ' chiffre1g, chiffre1d and chiffre1h are this tile's own digits: 4, 9 and 9. Each
        ' calculation row pairs one of them with a neighbour's digit; for example, row one of the
        ' first window pairs chiffre2d with chiffre1g.
        chiffre1d = 9
        chiffre1h = 9

        'le seul 1
        For a = 1 To 61
            ' Only the odd suffixes 1, 3 and 5 are scanned here, which gives 61 × 3 = 183
            ' candidate names. Each name is matched by a full pass over Panel1.Controls.
            For b = 1 To 5 Step 2
                ' For a = 12 and b = 3, the name is triangle12_3.
                triangle = "triangle" & a & "_" & b

                ' Several tiles can match within the window below. A later match moves the tile
                ' again and overwrites chiffre2d.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' Disabled marks a tile that is already placed. The Top test allows
                        ' docking only while this tile is above socle1's Top minus one tile
                        ' height; below that line nothing matches and trg1 stays 0.
                        If ctrl.Enabled = False And triangle25_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the 8-character prefix "triangle". For
                            ' triangle12_3 it yields 12_3, so couleur1 becomes coul12_3d. The
                            ' length 12 simply takes the rest of the name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is tested right after this call and is not assigned in this
                            ' method, so couleur_triangle must be called after couleur1 is set.
                            couleur_triangle()

                            ' Both offsets must be within ±10 pixels of the spot 30 px right of
                            ' ctrl at the same Top. For example, with ctrl at Left 100 and Top
                            ' 200, a tile at Left 137 and Top 205 gives offsets 7 and 5, so it
                            ' matches and snaps to Left 130, Top 200.
                            If (triangle25_4.Top - ctrl.Top) <= 10 And (triangle25_4.Top - ctrl.Top) >= -10 And (triangle25_4.Left - (ctrl.Left + 30)) <= 10 And (triangle25_4.Left - (ctrl.Left + 30)) >= -10 Then
                                ' On a d side only colour codes 3 and 4 pass. Code 4 passes on
                                ' every side, while g sides take 2 and b sides take 1 instead of
                                ' 3.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from the name in chiffre. For a d side, its
                                    ' digit is then taken from chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates lets the neighbour checks
                                    ' below use plain equality instead of a tolerance window.
                                    triangle25_4.Top = ctrl.Top
                                    triangle25_4.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, which is the same
                                    ' state the scans look for in other tiles.
                                    triangle25_4.Enabled = False
                                    trg1 = 1 'vérifier que le seul2 est sur la charnière

                                Else
                                    ' A colour mismatch sends the tile back to triangle25_1's
                                    ' position and ends the handler, so neither the other branches
                                    ' nor the counter are reached.
                                    triangle25_4.Top = triangle25_1.Top
                                    triangle25_4.Left = triangle25_1.Left
                                    Exit Sub


                                End If

                            End If
                        End If
                    End If

                Next

            Next
        Next

        'le seul 3
        If trg1 = 1 Then
            ' This runs only after a successful first dock. It scans the same odd-numbered tiles
            ' for one sitting exactly 30 px to the right.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Here the neighbour's g side is read, not the d side used for the
                                ' first dock.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is enough because the tile was just snapped. For
                                ' example, a tile snapped to Left 130, Top 200 needs this
                                ' neighbour at exactly Left 160, Top 200.
                                If triangle25_4.Left + 30 = ctrl2.Left And triangle25_4.Top = ctrl2.Top Then
                                    ' Codes 2 and 4 pass on a g side.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds row two of the window, paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A wrong colour on this neighbour undoes the dock. The
                                        ' tile returns to triangle25_1's place and is enabled
                                        ' again so it can be dragged once more, and no window
                                        ' opens even though trg1 is already 1.
                                        triangle25_4.Top = triangle25_1.Top
                                        triangle25_4.Left = triangle25_1.Left
                                        triangle25_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next
            Next
        End If

        'le seul 5
        'vérifier que le seul3 est sur la charnière

        If trg1 = 1 Then 'seul3 est correct
            ' This looks for a placed tile exactly 53 px above this one at the same Left, and
            ' reads its b side.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' For example, a tile at Top 200, Left 130 matches only a
                                ' neighbour at Top 147, Left 130.
                                If triangle25_4.Top - 53 = ctrl3.Top And triangle25_4.Left = ctrl3.Left Then


                                    ' Codes 1 and 4 pass on a b side.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b feeds row three, paired with chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' This rejection follows the same pattern as the
                                        ' right-neighbour check: the tile is reset and re-enabled,
                                        ' and the handler ends with no window and no count.
                                        triangle25_4.Top = triangle25_1.Top
                                        triangle25_4.Left = triangle25_1.Left
                                        triangle25_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next

                Next
            Next

        End If




        'seul 4 en dernier car 4 a le pfs fort
        For h = 1 To 61
            ' The even suffixes 2, 4 and 6 are checked for exact overlap with the tile's new
            ' position. The name test excludes this tile itself, since it also has an even suffix
            ' and matches its own coordinates.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' Only an exact Top and Left match counts as an overlap. A tile offset
                            ' by even one pixel is not rejected here.
                            If triangle25_4.Top = ctrl4.Top And triangle25_4.Left = ctrl4.Left And ctrl4.Name <> "triangle25_4" Then

                                ' Any overlap undoes the drop, even after the colour checks
                                ' passed, and the handler exits before a window opens or the
                                ' counter changes.
                                triangle25_4.Enabled = True
                                triangle25_4.Top = triangle25_1.Top
                                triangle25_4.Left = triangle25_1.Left
                                triangle25_4.Enabled = True
                                Exit Sub


                            End If
                        End If
                    End If
                Next

            Next
        Next


        'si le seul 1 est à la bonne place, on va dérouler le calcul mental.

        If trg1 = 1 Then
            ' A new calculseul window is created and shown first, and then its labels are filled
            ' from the digits gathered above.
            calculdroit = New calculseul
            calculdroit.Show()
            ' Timer2 is started and valide is set alongside every window; all three branches
            ' repeat this same pair of steps.
            Timer2.Enabled = True
            ' The integer 1 becomes the text "1", which is the same value the third branch assigns
            ' as a string literal.
            valide.Text = 1
            ' operation picks the row style: 1 is addition, 2 is subtraction, 3 is multiplication
            ' and 4 is division shown with ":". Any other value leaves the numbers and signs unset
            ' by this code.
            If operation = 1 Then
                ' For example, with operation 1 and chiffre2d = 5, row one reads 5 + 4.
                calculdroit.chiffre1.Text = chiffre2d
                calculdroit.chiffre2.Text = chiffre1g
                calculdroit.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts the larger digit first, so the difference is never negative.
                ' With chiffre2d = 3, the Else branch runs and the row reads 4 - 3; equal digits
                ' also take the Else branch and give the same row.
                If chiffre2d > chiffre1g Then
                    calculdroit.chiffre1.Text = chiffre2d
                    calculdroit.chiffre2.Text = chiffre1g
                Else
                    calculdroit.chiffre1.Text = chiffre1g
                    calculdroit.chiffre2.Text = chiffre2d
                End If

                calculdroit.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3), and Int gives 1
                ' or 2. This only picks the order of the two factors. Randomize reseeds from the
                ' system timer before each draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculdroit.chiffre1.Text = chiffre2d
                    calculdroit.chiffre2.Text = chiffre1g
                Else
                    calculdroit.chiffre1.Text = chiffre1g
                    calculdroit.chiffre2.Text = chiffre2d
                End If

                ' Each multiplication row draws its own order, so rows in the same window can list
                ' the tile's digit first or second independently.
                calculdroit.signe1.Text = "x"


            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction. For example, chiffre2d
                ' = 9 with chiffre1g = 4 gives 9 : 4.
                If chiffre2d > chiffre1g Then
                    calculdroit.chiffre1.Text = chiffre2d
                    calculdroit.chiffre2.Text = chiffre1g
                Else
                    calculdroit.chiffre1.Text = chiffre1g
                    calculdroit.chiffre2.Text = chiffre2d
                End If

                calculdroit.signe1.Text = ":"

            End If

            ' Row two is filled only when the right-hand neighbour passed its check; otherwise it
            ' is replaced by slashes further down.
            If trd1 = 1 Then

                If operation = 1 Then
                    calculdroit.chiffre3.Text = chiffre3g
                    ' This pairs the neighbour's g digit with this tile's d digit 9. For example,
                    ' chiffre3g = 2 gives 2 + 9.
                    calculdroit.chiffre4.Text = chiffre1d
                    calculdroit.signe2.Text = "+"

                ElseIf operation = 2 Then
                    ' With chiffre3g = 2, the Else branch runs and the row reads 9 - 2.
                    If chiffre3g > chiffre1d Then
                        calculdroit.chiffre3.Text = chiffre3g
                        calculdroit.chiffre4.Text = chiffre1d

                    Else
                        calculdroit.chiffre3.Text = chiffre1d
                        calculdroit.chiffre4.Text = chiffre3g
                    End If


                    calculdroit.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculdroit.chiffre3.Text = chiffre3g
                        calculdroit.chiffre4.Text = chiffre1d
                    Else
                        calculdroit.chiffre3.Text = chiffre1d
                        calculdroit.chiffre4.Text = chiffre3g
                    End If

                    calculdroit.signe2.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculdroit.chiffre3.Text = chiffre3g
                        calculdroit.chiffre4.Text = chiffre1d

                    Else
                        calculdroit.chiffre3.Text = chiffre1d
                        calculdroit.chiffre4.Text = chiffre3g
                    End If


                    calculdroit.signe2.Text = ":"

                End If

            End If


            ' Row three uses the tile above: its b digit paired with this tile's h digit 9.
            If trh1 = 1 Then


                If operation = 1 Then
                    calculdroit.chiffre5.Text = chiffre4b
                    calculdroit.chiffre6.Text = chiffre1h
                    calculdroit.signe3.Text = "+"

                ElseIf operation = 2 Then
                    ' For example, chiffre4b = 7 is below 9, so the row reads 9 - 7.
                    If chiffre4b > chiffre1h Then
                        calculdroit.chiffre5.Text = chiffre4b
                        calculdroit.chiffre6.Text = chiffre1h
                    Else
                        calculdroit.chiffre5.Text = chiffre1h
                        calculdroit.chiffre6.Text = chiffre4b
                    End If

                    calculdroit.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculdroit.chiffre5.Text = chiffre4b
                        calculdroit.chiffre6.Text = chiffre1h
                    Else
                        calculdroit.chiffre5.Text = chiffre1h
                        calculdroit.chiffre6.Text = chiffre4b
                    End If

                    calculdroit.signe3.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculdroit.chiffre5.Text = chiffre4b
                        calculdroit.chiffre6.Text = chiffre1h
                    Else
                        calculdroit.chiffre5.Text = chiffre1h
                        calculdroit.chiffre6.Text = chiffre4b
                    End If

                    calculdroit.signe3.Text = ":"

                End If

            End If

            If trd1 = 0 Then
                ' A missing right-hand neighbour turns row two into slashes and disables
                ' resultat2, so no answer can be typed there.
                calculdroit.chiffre3.Text = "/"
                calculdroit.chiffre4.Text = "/"
                calculdroit.resultat2.Text = "/"
                calculdroit.resultat2.Enabled = False

            End If


            ' Row three is blanked the same way when no tile was found above.
            If trh1 = 0 Then
                calculdroit.chiffre5.Text = "/"
                calculdroit.chiffre6.Text = "/"
                calculdroit.resultat3.Text = "/"
                calculdroit.resultat3.Enabled = False

            End If

            ' The total box is disabled only when both extra rows are missing, which leaves row
            ' one as the whole exercise.
            If trd1 = 0 And trh1 = 0 Then
                calculdroit.total.Text = "/"
                calculdroit.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each active operand label gets nombrechiffre followed by
            ' " x"; for example, nombrechiffre 3 gives "3 x". Rows that were blanked with slashes
            ' get no prefix.
            If chiffremultiple = 1 Then
                calculdroit.m1.Text = nombrechiffre & " x"
                calculdroit.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculdroit.m3.Text = nombrechiffre & " x"
                    calculdroit.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calculdroit.m5.Text = nombrechiffre & " x"
                    calculdroit.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If


        ' The left-side attempt runs only when the right-side attempt found no dock. It mirrors
        ' that attempt with the g and d sides swapped.
        If trg1 = 0 Then

            'le seul 2
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            ' This uses the same placement guard as the first branch.
                            If ctrl.Enabled = False And triangle25_4.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the tile is placed 30 px left of ctrl, so ctrl's g side is
                                ' tested.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' For example, with ctrl at Left 100 and Top 200, a tile at Left
                                ' 65 and Top 195 gives offsets -5 and -5 and snaps to Left 70, Top
                                ' 200.
                                If (triangle25_4.Top - ctrl.Top) <= 10 And (triangle25_4.Top - ctrl.Top) >= -10 And triangle25_4.Left - (ctrl.Left - 30) <= 10 And triangle25_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g pairs with chiffre1d in row one of the
                                        ' left-side window.
                                        chiffre2g = chiffreg
                                        triangle25_4.Top = ctrl.Top
                                        triangle25_4.Left = ctrl.Left - 30
                                        triangle25_4.Enabled = False
                                        trg2 = 1 'vérifier que le seul2 est sur la charnière
                                        gauche = 1

                                    Else
                                        ' A mismatch returns the tile to triangle25_1's position
                                        ' and ends the handler, so the branch that docks below a
                                        ' tile never gets a try.
                                        triangle25_4.Top = triangle25_1.Top
                                        triangle25_4.Left = triangle25_1.Left
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If

                    Next

                Next
            Next

            'le seul 4
            If trg2 = 1 Then
                ' This looks for a second neighbour exactly 30 px further left and reads its d
                ' side.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' For example, a tile snapped to Left 70, Top 200 needs this
                                    ' neighbour at Left 40, Top 200.
                                    If triangle25_4.Left - 30 = ctrl2.Left And triangle25_4.Top = ctrl2.Top Then
                                        ' Codes 3 and 4 pass on a d side, as in the first dock of
                                        ' the first branch.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is the same field the third branch fills
                                            ' for its own row two.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle25_4.Top = triangle25_1.Top
                                            triangle25_4.Left = triangle25_1.Left
                                            triangle25_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next
                Next
            End If
            'seul6
            'vérifier que le seul5 est sur la charnière
            If trg2 = 1 Then
                ' The above-neighbour check is identical to the first branch and also writes
                ' chiffre4b, so row three of both side windows reads that field.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' For example, a tile at Top 200, Left 70 matches only a
                                    ' neighbour at Top 147, Left 70.
                                    If triangle25_4.Top - 53 = ctrl3.Top And triangle25_4.Left = ctrl3.Left Then


                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            ' trh2 enables row three of the left-side window.
                                            trh2 = 1
                                        Else
                                            ' A mismatch here resets and re-enables the tile and
                                            ' skips the window even though trg2 is 1.
                                            triangle25_4.Top = triangle25_1.Top
                                            triangle25_4.Left = triangle25_1.Left
                                            triangle25_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next

                    Next
                Next

            End If


            ' This is the same exact-overlap rejection as before, checked at the left-side
            ' position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                ' A match with any other disabled even-numbered tile sends this
                                ' tile home and ends the handler.
                                If triangle25_4.Top = ctrl4.Top And triangle25_4.Left = ctrl4.Left And ctrl4.Name <> "triangle25_4" Then

                                    triangle25_4.Enabled = True
                                    triangle25_4.Top = triangle25_1.Top
                                    triangle25_4.Left = triangle25_1.Left
                                    triangle25_4.Enabled = True
                                    Exit Sub


                                End If
                            End If
                        End If
                    Next

                Next
            Next


            'si le seul 2 est à la bonne place, on va dérouler le calcul mental.

            If trg2 = 1 Then
                ' Row one pairs chiffre2g with this tile's d digit 9, row two pairs chiffre3d with
                ' the g digit 4, and row three pairs chiffre4b with the h digit 9.
                calculgauche = New calculseul
                calculgauche.Show()
                Timer2.Enabled = True
                valide.Text = 1
                If operation = 1 Then
                    calculgauche.chiffre1.Text = chiffre2g
                    ' For example, with operation 1 and chiffre2g = 6, row one reads 6 + 9.
                    calculgauche.chiffre2.Text = chiffre1d
                    calculgauche.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' With chiffre2g = 6, the Else branch runs and the row reads 9 - 6.
                    If chiffre2g > chiffre1d Then
                        calculgauche.chiffre1.Text = chiffre2g
                        calculgauche.chiffre2.Text = chiffre1d
                    Else
                        calculgauche.chiffre1.Text = chiffre1d
                        calculgauche.chiffre2.Text = chiffre2g
                    End If
                    calculgauche.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculgauche.chiffre1.Text = chiffre2g
                        calculgauche.chiffre2.Text = chiffre1d
                    Else
                        calculgauche.chiffre1.Text = chiffre1d
                        calculgauche.chiffre2.Text = chiffre2g
                    End If
                    calculgauche.signe1.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculgauche.chiffre1.Text = chiffre2g
                        calculgauche.chiffre2.Text = chiffre1d
                    Else
                        calculgauche.chiffre1.Text = chiffre1d
                        calculgauche.chiffre2.Text = chiffre2g
                    End If
                    calculgauche.signe1.Text = ":"

                End If

                If trd2 = 1 Then

                    If operation = 1 Then
                        ' For example, chiffre3d = 8 with operation 1 reads 8 + 4.
                        calculgauche.chiffre3.Text = chiffre3d
                        calculgauche.chiffre4.Text = chiffre1g
                        calculgauche.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        ' For example, chiffre3d = 8 is above 4, so the row reads 8 - 4.
                        If chiffre3d > chiffre1g Then
                            calculgauche.chiffre3.Text = chiffre3d
                            calculgauche.chiffre4.Text = chiffre1g

                        Else
                            calculgauche.chiffre3.Text = chiffre1g
                            calculgauche.chiffre4.Text = chiffre3d
                        End If

                        calculgauche.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculgauche.chiffre3.Text = chiffre3d
                            calculgauche.chiffre4.Text = chiffre1g
                        Else
                            calculgauche.chiffre3.Text = chiffre1g
                            calculgauche.chiffre4.Text = chiffre3d
                        End If
                        calculgauche.signe2.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculgauche.chiffre3.Text = chiffre3d
                            calculgauche.chiffre4.Text = chiffre1g

                        Else
                            calculgauche.chiffre3.Text = chiffre1g
                            calculgauche.chiffre4.Text = chiffre3d
                        End If

                        calculgauche.signe2.Text = ":"

                    End If

                End If

                If trh2 = 1 Then

                    If operation = 1 Then
                        calculgauche.chiffre5.Text = chiffre4b
                        calculgauche.chiffre6.Text = chiffre1h
                        calculgauche.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculgauche.chiffre5.Text = chiffre4b
                            calculgauche.chiffre6.Text = chiffre1h
                        Else
                            calculgauche.chiffre5.Text = chiffre1h
                            calculgauche.chiffre6.Text = chiffre4b
                        End If

                        calculgauche.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculgauche.chiffre5.Text = chiffre4b
                            calculgauche.chiffre6.Text = chiffre1h
                        Else

                            calculgauche.chiffre5.Text = chiffre1h
                            calculgauche.chiffre6.Text = chiffre4b
                        End If

                        calculgauche.signe3.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculgauche.chiffre5.Text = chiffre4b
                            calculgauche.chiffre6.Text = chiffre1h
                        Else
                            calculgauche.chiffre5.Text = chiffre1h
                            calculgauche.chiffre6.Text = chiffre4b
                        End If

                        calculgauche.signe3.Text = ":"

                    End If

                End If

                ' Blank rows, the disabled answer boxes and the disabled total follow the same
                ' rules as in the right-side window.
                If trd2 = 0 Then
                    calculgauche.chiffre3.Text = "/"
                    calculgauche.chiffre4.Text = "/"
                    calculgauche.resultat2.Text = "/"
                    calculgauche.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculgauche.chiffre5.Text = "/"
                    calculgauche.chiffre6.Text = "/"
                    calculgauche.resultat3.Text = "/"
                    calculgauche.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculgauche.total.Text = "/"
                    calculgauche.total.Enabled = False
                End If

                ' The " x" prefixes are applied exactly as in the right-side window, keyed on trd2
                ' and trh2.
                If chiffremultiple = 1 Then
                    calculgauche.m1.Text = nombrechiffre & " x"
                    calculgauche.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculgauche.m3.Text = nombrechiffre & " x"
                        calculgauche.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calculgauche.m5.Text = nombrechiffre & " x"
                        calculgauche.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If


        ' Docking below a tile is tried only when neither side dock succeeded.
        If trg1 = 0 And trg2 = 0 Then

            'le seul 3
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle25_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The tile must be within ±10 px of the spot 53 px below ctrl at
                                ' the same Left. For example, with ctrl at Top 100 and Left 80, a
                                ' tile at Top 150 and Left 84 gives offsets -3 and 4, and it snaps
                                ' to Top 153, Left 80.
                                If (triangle25_4.Top - ctrl.Top) - 53 <= 10 And (triangle25_4.Top - ctrl.Top) - 53 >= -10 And triangle25_4.Left - ctrl.Left <= 10 And triangle25_4.Left - ctrl.Left >= -10 Then
                                    ' Codes 1 and 4 pass on the b side of the tile above.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b pairs with chiffre1h in row one of this
                                        ' window.
                                        chiffre2b = chiffreb
                                        triangle25_4.Top = ctrl.Top + 53
                                        triangle25_4.Left = ctrl.Left
                                        triangle25_4.Enabled = False
                                        trg3 = 1 'vérifier que le seul2 est sur la charnière
                                    Else
                                        ' A mismatch sends the tile home and ends the handler, so
                                        ' the final reset and the counter are not reached.
                                        triangle25_4.Top = triangle25_1.Top
                                        triangle25_4.Left = triangle25_1.Left
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If

                    Next

                Next
            Next

            'le seul 5
            If trg3 = 1 Then
                ' From the lower position, the second neighbour is sought 30 px to the left (its d
                ' side) and the third 30 px to the right (its g side), both at the same Top.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' For example, a tile at Left 80, Top 153 needs this neighbour
                                    ' at Left 50, Top 153.
                                    If triangle25_4.Left - 30 = ctrl2.Left And triangle25_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle25_4.Top = triangle25_1.Top
                                            triangle25_4.Left = triangle25_1.Left
                                            triangle25_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next
                Next
            End If


            ' Unlike the side branches, row three here comes from the right-hand neighbour, not
            ' from a tile above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' For example, a tile at Left 80, Top 153 needs this neighbour
                                    ' at Left 110, Top 153.
                                    If triangle25_4.Left + 30 = ctrl3.Left And triangle25_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' chiffre4g feeds row three together with chiffre1d.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle25_4.Top = triangle25_1.Top
                                            triangle25_4.Left = triangle25_1.Left
                                            triangle25_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' This is the same exact-overlap rejection, checked at the lower position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle25_4.Top = ctrl4.Top And triangle25_4.Left = ctrl4.Left And ctrl4.Name <> "triangle25_4" Then
                                    triangle25_4.Enabled = True
                                    triangle25_4.Top = triangle25_1.Top
                                    triangle25_4.Left = triangle25_1.Left
                                    triangle25_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next


            'si le seul 3 est à la bonne place, on va dérouler le calcul mental.

            If trg3 = 1 Then
                ' Row one pairs chiffre2b with the h digit 9, row two pairs chiffre3d with the g
                ' digit 4, and row three pairs chiffre4g with the d digit 9.
                calculdebas = New calculseul
                calculdebas.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calculdebas.chiffre1.Text = chiffre2b
                    calculdebas.chiffre2.Text = chiffre1h
                    calculdebas.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' For example, chiffre2b = 9 equals chiffre1h, so the Else branch runs and row
                    ' one reads 9 - 9, which is the same order either way.
                    If chiffre2b > chiffre1h Then
                        calculdebas.chiffre1.Text = chiffre2b
                        calculdebas.chiffre2.Text = chiffre1h
                    Else
                        calculdebas.chiffre1.Text = chiffre1h
                        calculdebas.chiffre2.Text = chiffre2b

                    End If
                    calculdebas.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculdebas.chiffre1.Text = chiffre2b
                        calculdebas.chiffre2.Text = chiffre1h
                    Else
                        calculdebas.chiffre1.Text = chiffre1h
                        calculdebas.chiffre2.Text = chiffre2b
                    End If
                    calculdebas.signe1.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculdebas.chiffre1.Text = chiffre2b
                        calculdebas.chiffre2.Text = chiffre1h
                    Else
                        calculdebas.chiffre1.Text = chiffre1h
                        calculdebas.chiffre2.Text = chiffre2b
                    End If
                    calculdebas.signe1.Text = ":"

                End If

                ' Row two is filled only when the left neighbour of the lower position passed its
                ' check.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculdebas.chiffre3.Text = chiffre3d
                        calculdebas.chiffre4.Text = chiffre1g
                        calculdebas.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculdebas.chiffre3.Text = chiffre3d
                            calculdebas.chiffre4.Text = chiffre1g
                        Else
                            calculdebas.chiffre3.Text = chiffre1g
                            calculdebas.chiffre4.Text = chiffre3d
                        End If
                        calculdebas.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculdebas.chiffre3.Text = chiffre3d
                            calculdebas.chiffre4.Text = chiffre1g
                        Else
                            calculdebas.chiffre3.Text = chiffre1g
                            calculdebas.chiffre4.Text = chiffre3d
                        End If
                        calculdebas.signe2.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculdebas.chiffre3.Text = chiffre3d
                            calculdebas.chiffre4.Text = chiffre1g
                        Else
                            calculdebas.chiffre3.Text = chiffre1g
                            calculdebas.chiffre4.Text = chiffre3d
                        End If
                        calculdebas.signe2.Text = ":"
                    End If
                End If

                ' Row three is filled only when the right neighbour of the lower position passed
                ' its check.
                If trh3 = 1 Then

                    If operation = 1 Then
                        calculdebas.chiffre5.Text = chiffre4g
                        calculdebas.chiffre6.Text = chiffre1d
                        calculdebas.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        ' For example, chiffre4g = 5 is below 9, so the row reads 9 - 5.
                        If chiffre4g > chiffre1d Then
                            calculdebas.chiffre5.Text = chiffre4g
                            calculdebas.chiffre6.Text = chiffre1d
                        Else
                            calculdebas.chiffre5.Text = chiffre1d
                            calculdebas.chiffre6.Text = chiffre4g
                        End If
                        calculdebas.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculdebas.chiffre5.Text = chiffre4g
                            calculdebas.chiffre6.Text = chiffre1d

                        Else
                            calculdebas.chiffre5.Text = chiffre1d
                            calculdebas.chiffre6.Text = chiffre4g
                        End If
                        calculdebas.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculdebas.chiffre5.Text = chiffre4g
                            calculdebas.chiffre6.Text = chiffre1d
                        Else
                            calculdebas.chiffre5.Text = chiffre1d
                            calculdebas.chiffre6.Text = chiffre4g
                        End If
                        calculdebas.signe3.Text = ":"

                    End If

                End If

                ' Missing neighbours blank their rows and disable their answer boxes, as in the
                ' other two windows.
                If trd3 = 0 Then
                    calculdebas.chiffre3.Text = "/"
                    calculdebas.chiffre4.Text = "/"
                    calculdebas.resultat2.Text = "/"
                    calculdebas.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculdebas.chiffre5.Text = "/"
                    calculdebas.chiffre6.Text = "/"
                    calculdebas.resultat3.Text = "/"
                    calculdebas.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculdebas.total.Text = "/"
                    calculdebas.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculdebas.m1.Text = nombrechiffre & " x"
                    calculdebas.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculdebas.m3.Text = nombrechiffre & " x"
                        calculdebas.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calculdebas.m5.Text = nombrechiffre & " x"
                        calculdebas.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If


        ' When no branch docked the tile, it returns to triangle25_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle25_4.Top = triangle25_1.Top
            triangle25_4.Left = triangle25_1.Left

        End If

        ' The counter grows by one for each successful dock. Every rejection path above exits
        ' before this point, so a rejected drop is never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            ' compteurtriangle is a form field, so the displayed count accumulates across drops.
            compteur.Text = compteurtriangle
        End If

    End Sub



End Class
