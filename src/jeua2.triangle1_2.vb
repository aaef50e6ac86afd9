' Handles dropping the draggable tile triangle1_2 on the jeua2 form. A right-button release swaps
' it for triangle1_3; any other release tries to attach it beside or below a tile already placed
' in Panel1. Three attachment attempts run in order: to the right of a placed tile, then to its
' left, then under it, and each later attempt runs only when the earlier ones did not snap the
' tile. After a snap the handler looks for more placed neighbours around the new position and
' rejects a colour mismatch or an exact overlap by sending the tile back to triangle1_1's
' position; otherwise it opens a calculseul form with one to three operations and increments
' compteurtriangle. Neighbour data passes through shared class fields: couleur1 or chiffre names a
' tile edge, couleur_triangle or chiffrage is called, and couleur or chiffred, chiffreg or
' chiffreb is read back.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Every rejection below ends in Exit Sub, which also skips the calculseul form and the counter
    ''' at the end. So only a drop that passes every colour check and the overlap check is counted.
    ''' The first matching neighbour fixes the snapped position, and the side checks then need exact
    ''' pixel equality against that position.
    ''' </summary>
    Private Sub triangle1_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle1_2.MouseUpEvent
        ' The right button swaps this tile for triangle1_3 and brings it to the front. The
        ' attachment checks below do not run for this release.
        If e.button = 2 Then
            triangle1_2.Visible = False
            triangle1_3.Visible = True
            triangle1_3.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown; any button other than 1 or 2 skips that reset but still
        ' runs all the attachment checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        'Si les triangles sont posés et valides,on envoie le pavé
        trg1 = 0
        ' These nine flags, trg1 through trh3, record which neighbours matched. The "g" flag of
        ' each attempt says the tile snapped; the other two say whether rows 2 and 3 of that
        ' attempt's calculseul form are filled. They are cleared on every drop so a result from an
        ' earlier drop cannot leak in.
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this tile's own numbers, 3, 6 and 5. In every attempt, chiffre1g is paired
        ' with a neighbour's "d" number, chiffre1d with a neighbour's "g" number and chiffre1h
        ' with a neighbour's "b" number.
        chiffre1g = 3
        chiffre1d = 6
        chiffre1h = 5

        ' This builds the names triangle1_1, triangle1_3, triangle1_5 up to triangle61_5, 183
        ' names in all, and compares each one against every control in Panel1. So only
        ' odd-suffixed tiles can serve as the anchor here, and a name with no control is simply
        ' never matched.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as placed, because this handler disables a
                        ' tile when it snaps it. The Top test means a drop matches only when it is
                        ' above socle1.Top minus triangle1_1.Height. For example, with socle1.Top
                        ' 500 and a height of 53, the tile's Top must be under 447.
                        If ctrl.Enabled = 0 And triangle1_2.Top < socle1.Top - triangle1_1.Height Then
                            ' "triangle" is eight characters long, so Mid from position 9 keeps
                            ' just the index suffix; triangle12_3 gives "coul12_3d". The length 12
                            ' is more than any suffix here, which is at most four characters, such
                            ' as "61_5".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called with couleur1 set, and the code then
                            ' tests couleur, so the call must leave that edge's colour there
                            ' before the next comparison.
                            Call couleur_triangle()

                            ' This is a tolerance box of ±10 px around the slot at (ctrl.Left +
                            ' 30, ctrl.Top). For example, with ctrl at Left 100, Top 200, a tile
                            ' dropped at Left 135, Top 195 gives 135 − 130 = 5 and 195 − 200 = −5,
                            ' so it matches.
                            If triangle1_2.Top - ctrl.Top <= 10 And triangle1_2.Top - ctrl.Top >= -10 And triangle1_2.Left - (ctrl.Left + 30) <= 10 And triangle1_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colours 1 and 4 are accepted for a "d" edge. A tile that
                                ' lands in range next to an edge of any other colour is rejected
                                ' outright, not left where it was dropped.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    ' chiffre names the neighbour's edge, and chiffred is read
                                    ' right after chiffrage returns. So the order chiffre, then
                                    ' chiffrage, then chiffred must be kept.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    'positionnement du triangle positionné
                                    triangle1_2.Top = ctrl.Top
                                    ' The snap sets exact coordinates because the later neighbour
                                    ' and overlap checks compare with "=" and no tolerance. Any
                                    ' other offset would make them miss tiles that are really
                                    ' adjacent.
                                    triangle1_2.Left = ctrl.Left + 30

                                    ' Disabling marks the tile as placed for later drops. The
                                    ' loops keep running after this, so the remaining controls are
                                    ' still compared against the new, snapped position.
                                    triangle1_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The tile goes back to triangle1_1's Top and Left. Exit Sub
                                    ' leaves trg1 at 0 and skips the form and the counter.
                                    triangle1_2.Top = triangle1_1.Top
                                    triangle1_2.Left = triangle1_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The right-side neighbour must sit exactly 30 px to the right of the snapped tile, at the
        ' same Top. Its "g" edge is read and, as row 2, paired with chiffre1d.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = 0 Then
                                ' The neighbour touches this tile with its "g" edge, so the colour
                                ' and number keys use the "g" suffix.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()

                                ' For example, after a snap to Left 130, Top 200, only a placed
                                ' tile at exactly Left 160, Top 200 passes.
                                If triangle1_2.Left + 30 = ctrl2.Left And triangle1_2.Top = ctrl2.Top Then
                                    ' Colours 2 and 4 are accepted for a "g" edge, mirroring
                                    ' colours 1 and 4 for "d" and 3 and 4 for "b".
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffreg is read right after chiffrage and kept in
                                        ' chiffre3g for row 2 of the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatched neighbour undoes the whole placement: the
                                        ' tile returns home and is re-enabled so it can be dragged
                                        ' again. trg1 stays 1, but Exit Sub comes before anything
                                        ' reads it.
                                        triangle1_2.Top = triangle1_1.Top
                                        triangle1_2.Left = triangle1_1.Left
                                        triangle1_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This third search uses the same anchor list. It accepts only a tile exactly 53 px above
        ' at the same Left, and its number fills row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = 0 Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                ' A placed tile exactly 53 px higher at the same Left touches this
                                ' tile from above; its "b" number is paired with chiffre1h, 5.
                                If triangle1_2.Top - 53 = ctrl3.Top And triangle1_2.Left = ctrl3.Left Then
                                    ' Only colours 3 and 4 are accepted on a "b" edge.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' As with the side check, a wrong colour above returns the
                                        ' snapped tile home, re-enabled, before the form is built.
                                        triangle1_2.Top = triangle1_1.Top
                                        triangle1_2.Left = triangle1_1.Left
                                        triangle1_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If

                    Next
                Next
            Next
        End If


        ' This overlap check scans even-suffixed tiles (_2, _4, _6) and rejects a drop that lands
        ' exactly on one already placed. triangle1_2 is itself even-suffixed, which is why it is
        ' excluded by name. The check runs whether or not the tile snapped.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = 0 Then
                            If triangle1_2.Top = ctrl4.Top And triangle1_2.Left = ctrl4.Left And ctrl4.Name <> "triangle1_2" Then
                                triangle1_2.Enabled = True
                                triangle1_2.Top = triangle1_1.Top
                                triangle1_2.Left = triangle1_1.Left
                                triangle1_2.Enabled = True
                                ' Exiting here means an overlapping placement neither opens the
                                ' form nor counts.
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' The form is shown first and its fields are filled afterwards. Row 1 always pairs the
        ' anchor's "d" number, chiffre2d, with chiffre1g, 3.
        If trg1 = 1 Then
            Dim calcul1 As New calculseul
            calcul1.Show()
            ' operation selects the sign for all three rows: 1 is "+", 2 is "-", 3 is "x" and 4 is
            ' ":".
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For subtraction the larger number goes first; chiffre2d = 2 against chiffre1g =
                ' 3 shows "3 - 2". On a tie the else branch runs, which shows the same two equal
                ' values.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If

                calcul1.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer, and Int(2 * Rnd() + 1) gives 1 or 2 because
                ' Rnd is in [0, 1). For example, Rnd = 0.7 gives Int(2.4) = 2, which puts
                ' chiffre1g first.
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

                ' Division uses the same larger-first order as subtraction.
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
            ' neighbour's "g" number with chiffre1d, 6.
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
                    ' mul is drawn again for each row, so the operand order of each multiplication
                    ' row is chosen on its own.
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


            ' Row 3 pairs the upper neighbour's "b" number, chiffre4b, with chiffre1h, 5.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4b
                    calcul1.chiffre6.Text = chiffre1h
                    calcul1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    ' For example, chiffre4b = 8 shows "8 - 5", and chiffre4b = 2 shows "5 - 2".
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

            ' A missing neighbour turns row 2 into "/" placeholders and disables its result box so
            ' no answer can be typed there.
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

            ' With a single row there is nothing to add up, so the total box is also set to "/"
            ' and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each operand label gets a prefix; with nombrechiffre = 4
            ' it reads "4 x". The labels of rows 2 and 3 are set only when those rows are in use.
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

        ' The second attempt runs only when the first did not snap. It looks for an anchor whose
        ' "g" edge the tile can sit against, 30 px to that anchor's left.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And triangle1_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()

                                ' The slot is ctrl.Left − 30 this time. With ctrl.Left 100, a tile
                                ' at Left 62 gives 62 − 70 = −8, so it matches.
                                If triangle1_2.Top - ctrl.Top <= 10 And triangle1_2.Top - ctrl.Top >= -10 And triangle1_2.Left - (ctrl.Left - 30) <= 10 And triangle1_2.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        Call chiffrage()

                                        ' Row 1 of this form pairs chiffre2g with chiffre1d, 6.
                                        chiffre2g = chiffreg
                                        'positionnement du triangle positionné
                                        triangle1_2.Top = ctrl.Top
                                        triangle1_2.Left = ctrl.Left - 30
                                        triangle1_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path and nothing in this
                                        ' handler reads it.
                                        gauche = 1
                                    Else
                                        ' A wrong colour here sends the tile home before it has
                                        ' been disabled, so there is no need to re-enable it.
                                        triangle1_2.Top = triangle1_1.Top
                                        triangle1_2.Left = triangle1_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' The neighbour on the other side must be exactly 30 px further left, at the same Top.
            ' Its "d" number becomes row 2, paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    If triangle1_2.Left - 30 = ctrl2.Left And triangle1_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            ' chiffre3d is shared with the third attempt, but the
                                            ' attempts are exclusive, so each form reads only the
                                            ' value its own attempt set.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle1_2.Top = triangle1_1.Top
                                            triangle1_2.Left = triangle1_1.Left
                                            triangle1_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The search above the tile is identical to the first attempt's, and it feeds the same
            ' chiffre4b field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()

                                    If triangle1_2.Top - 53 = ctrl3.Top And triangle1_2.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle1_2.Top = triangle1_1.Top
                                            triangle1_2.Left = triangle1_1.Left
                                            triangle1_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' This repeats the exact-overlap rejection for a tile snapped in this attempt, before
            ' any form is opened.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then
                                If triangle1_2.Top = ctrl4.Top And triangle1_2.Left = ctrl4.Left And ctrl4.Name <> "triangle1_2" Then
                                    triangle1_2.Enabled = True
                                    triangle1_2.Top = triangle1_1.Top
                                    triangle1_2.Left = triangle1_1.Left
                                    triangle1_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Row 1 pairs the anchor's "g" number, chiffre2g, with chiffre1d.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2g = 9 against chiffre1d = 6 shows "9 - 6"; chiffre2g =
                    ' 4 shows "6 - 4".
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
                    ' This gives the same 1-or-2 coin flip as in the first form.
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

                ' Row 2 pairs the left neighbour's "d" number with chiffre1g, 3.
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

                ' Row 3 pairs the upper neighbour's "b" number with chiffre1h, 5, as in the first
                ' attempt.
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

                ' These placeholder rules match the first form, row by row.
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

                ' m1 and m2 always get the prefix; the other pairs get it only for rows in use.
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


        'Si les triangles ne sont pa posés et valides,on envoie le pavé
        If trg1 = 0 And trg2 = 0 Then
            ' The third attempt runs only when neither side attempt snapped, and it tries to hang
            ' the tile under a placed anchor through that anchor's "b" edge.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And triangle1_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()

                                ' The two bounds use 52 and 53, so this accepts a vertical gap
                                ' from 43 through 62 px and a horizontal offset within ±10. With
                                ' ctrl.Top 100, a tile at Top 160 gives 8 ≤ 10 and 7 ≥ −10, so it
                                ' matches.
                                If triangle1_2.Top - ctrl.Top - 52 <= 10 And triangle1_2.Top - ctrl.Top - 53 >= -10 And triangle1_2.Left - ctrl.Left <= 10 And triangle1_2.Left - ctrl.Left >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        'positionnement du triangle positionné
                                        triangle1_2.Top = ctrl.Top + 53

                                        ' The tile snaps exactly 53 px below the anchor at the
                                        ' same Left, the same spacing the above-checks test with
                                        ' "=".
                                        triangle1_2.Left = ctrl.Left
                                        triangle1_2.Enabled = False
                                        ' Row 1 of this form pairs chiffre2b with chiffre1h, 5.
                                        trg3 = 1
                                    Else
                                        ' A colour other than 3 or 4 sends the tile home before it
                                        ' has been disabled.
                                        triangle1_2.Top = triangle1_1.Top
                                        triangle1_2.Left = triangle1_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In this attempt trd3 comes from a tile exactly 30 px to the left, read through its
            ' "d" edge and paired with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    If triangle1_2.Left - 30 = ctrl2.Left And triangle1_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle1_2.Top = triangle1_1.Top
                                            triangle1_2.Left = triangle1_1.Left
                                            triangle1_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' trh3 here comes from a tile exactly 30 px to the right, read through its "g" edge,
            ' not from a tile above. Its number, chiffre4g, is paired with chiffre1d.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()

                                    If triangle1_2.Left + 30 = ctrl3.Left And triangle1_2.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            ' chiffre4g is used only by this attempt's row 3.
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle1_2.Top = triangle1_1.Top
                                            triangle1_2.Left = triangle1_1.Left
                                            triangle1_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same exact-overlap rejection as in the other two attempts.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then
                                If triangle1_2.Top = ctrl4.Top And triangle1_2.Left = ctrl4.Left And ctrl4.Name <> "triangle1_2" Then
                                    triangle1_2.Enabled = True
                                    triangle1_2.Top = triangle1_1.Top
                                    triangle1_2.Left = triangle1_1.Left
                                    triangle1_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Row 1 pairs the anchor's "b" number with chiffre1h.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2b = 7 against chiffre1h = 5 shows "7 - 5"; chiffre2b =
                    ' 5 goes to the else branch and shows "5 - 5".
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

                ' Row 2 pairs the left neighbour's "d" number with chiffre1g, 3.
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

                ' Row 3 pairs the right neighbour's "g" number with chiffre1d, 6.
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


                ' The placeholders and disabled boxes follow the same rules as the other two
                ' forms.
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

                ' The multiplier prefix follows the same row rules as the other two forms.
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


        ' A drop that reaches this point without any snap matched no anchor in range, and it is
        ' sent back to triangle1_1's position without an Exit Sub.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle1_2.Top = triangle1_1.Top
            triangle1_2.Left = triangle1_1.Left
        End If

        ' Any flag still set here means no rejection fired, so each accepted drop raises
        ' compteurtriangle by exactly one, and the compteur label shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
