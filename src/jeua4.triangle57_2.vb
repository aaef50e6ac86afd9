' Handles the mouse release on the triangle57_2 tile in Panel1. A right release swaps it for
' triangle57_3; any other release tries to attach it to a tile already placed (disabled) on the
' board. Up to three placements are tried in turn: to the right of a placed tile, to its left,
' then under it, each only when the earlier ones did not snap, and each checks the colour code of
' the touched side through couleur_triangle. After a snap, further scans find neighbours at exact
' offsets (30 px sideways, 53 px vertically) and read their numbers through chiffrage, and a scan
' of even-suffixed tiles rejects the drop if one already occupies the spot. A successful drop
' fills a new calculseul form with one to three number pairs, using the shared operation setting,
' and raises the shared tile counter; any rejection puts the tile back on triangle57_1's position.
Imports System.Media
Imports System.Drawing.Printing
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once per button release on triangle57_2 and works almost entirely through class-level
    ''' fields (the tr* flags, the chiffre* values, couleur, couleur1, chiffre, operation, mul,
    ''' compteurtriangle). Each couleur1 or chiffre string is built just before couleur_triangle or
    ''' chiffrage runs, and the result is read or copied right after, before the next call, so that
    ''' order must be kept when editing.
    ''' </summary>
    Private Sub triangle57_2_MouseUpEvent(ByVal sender As Object, _
    ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) _
    Handles triangle57_2.MouseUpEvent

        ' A right-button release swaps this tile for triangle57_3 and brings that one to the
        ' front. The placement checks below do not run after a right release.
        If e.button = 2 Then
            triangle57_2.Visible = False
            triangle57_3.Visible = True
            triangle57_3.BringToFront()
            ' Leaving here skips the flag reset and everything below, so the tr* flags, the
            ' counter and this tile's position stay as the previous release left them.
            Exit Sub
        End If

        ' Only a left release clears _mouseDown. A middle release, for example, still runs all the
        ' placement logic below but leaves _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine flags are class-level and still hold values from the previous drop, so they
        ' are cleared first. trgN marks that placement N snapped; trdN and trhN mark that the
        ' second and third neighbour of that placement were found. Later sections test trg1 and
        ' trg2 to decide whether to run at all, so stale values would skip or wrongly repeat them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers on this tile's g, d and h sides. Each is paired with the number read from
        ' the touching side of a neighbour. In the first placement, chiffre1g (3) meets the left
        ' tile's d value, so with operation 1 and a neighbour value of 5, row 1 of the form shows
        ' 5 + 3.
        chiffre1g = 3
        chiffre1d = 6
        chiffre1h = 1


        ' First placement: find a placed tile whose right side this tile can sit against, so this
        ' tile ends up 30 px to its right. Only suffixes 1, 3 and 5 are scanned, so triangle57_2
        ' (suffix 2) is never compared with itself here.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                ' The name is built as text and matched against control names. For a pair (a, b)
                ' with no such control in Panel1, nothing matches and nothing happens.
                triangle = "triangle" + CStr(a) + "_" + CStr(b)

                ' Every one of the 183 names (61 × 3) walks the full Panel1.Controls collection.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Placed tiles are the disabled ones; this handler marks itself the same
                        ' way when it snaps. The Top test only accepts drops higher than socle1's
                        ' top minus one tile height (triangle1_1's height). A lower drop matches
                        ' nothing here and ends with the tile sent back to triangle57_1 unless
                        ' another placement snaps.
                        If ctrl.Enabled = False And triangle57_2.Top < (socle1.Top - triangle1_1.Height) Then ' EST CE QUE LE TRIANGLE DE DEPART 
                            'N'EST PAS DEPLACE


                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d" ' ON PRELEVE LA COULEUR DU TRIANGLE SUR LEQUEL ON EST POSITIONNE

                            ' couleur1 was built by dropping the 8-letter prefix "triangle" with
                            ' Mid from position 9, so triangle12_3 gives "coul12_3d"; the length
                            ' 12 just has to cover the rest of the name. couleur_triangle runs for
                            ' every placed tile scanned, before the distance test, so couleur
                            ' matches the tile being tested when the test below reads it.
                            couleur_triangle()

                            ' Snap window: this tile's Top may be up to 10 px either way from the
                            ' placed tile's Top, and its Left up to 10 px from the placed tile's
                            ' Left + 30. Example: a placed tile at Top 200, Left 100 and a drop at
                            ' Top 207, Left 122 give 7 and 122 - 130 = -8, both within ±10, so the
                            ' tile snaps. The loops go on after a match, so later tiles are tested
                            ' against the snapped position.
                            If (triangle57_2.Top - ctrl.Top <= 10) And (triangle57_2.Top - ctrl.Top >= -10) And _
                            (triangle57_2.Left - (ctrl.Left + 30) <= 10) And (triangle57_2.Left - (ctrl.Left + 30) >= -10) Then

                                ' Only codes 2 and 4 accept a tile on this side. Inside the
                                ' window, any other code sends the tile back and ends the handler
                                ' at once, before the counter.
                                If couleur = 2 Or couleur = 4 Then ' SI CE TRIANGLE N'EST PAS BLEU OU BLANC

                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d" ' ON PRELEVE LE CHIFFRE DE L'AUTRE CARTE PLACEE

                                    chiffrage()

                                    ' chiffred is copied into chiffre2d straight away because the
                                    ' neighbour scans below call chiffrage again and read their
                                    ' own result fields.
                                    chiffre2d = chiffred

                                    ' The snap sets exact values, ctrl.Top and ctrl.Left + 30. The
                                    ' neighbour and overlap scans below compare positions with =
                                    ' rather than a window, so they depend on these exact numbers.
                                    triangle57_2.Top = ctrl.Top
                                    triangle57_2.Left = ctrl.Left + 30

                                    ' Disabling marks this tile as placed, the state the scans
                                    ' look for on other tiles. trg1 = 1 enables the neighbour
                                    ' scans and the form below, and keeps the second and third
                                    ' placements from running.
                                    triangle57_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejected colour code: the tile returns to triangle57_1's
                                    ' position.
                                    triangle57_2.Top = triangle57_1.Top
                                    triangle57_2.Left = triangle57_1.Left

                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Right-hand neighbour: a placed tile exactly 30 px to the right on the same Top. Its g
        ' side must carry code 3 or 4. Its number goes into chiffre3g, and trd1 marks that row 2
        ' of the form is used.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2

                    ' Same name-building scheme as the first scan, again over odd suffixes only.
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then ' EST CE QUE LE TRIANGLE DE DEPART 
                                'N'EST PAS DEPLACE


                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g" ' ON PRELEVE LA COULEUR DU TRIANGLE SUR LEQUEL ON EST POSITIONNE

                                ' couleur1 ends in "g" here, so the colour code read is the one
                                ' for the neighbour's g side, the side facing this tile.
                                couleur_triangle()

                                ' Exact equality is needed here; the snap above made both values
                                ' exact, so any tile not exactly aligned is ignored.
                                If (triangle57_2.Left + 30) = ctrl2.Left And triangle57_2.Top = ctrl2.Top Then

                                    If couleur = 3 Or couleur = 4 Then ' SI CE TRIANGLE N'EST PAS BLEU OU BLANC

                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g" ' ON PRELEVE LE CHIFFRE DE L'AUTRE CARTE PLACEE

                                        chiffrage()

                                        ' The g-side number is read through chiffreg, the field
                                        ' that matches the "g" suffix on chiffre.
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else

                                        ' A right-hand neighbour with the wrong code undoes the
                                        ' whole drop. The tile returns to triangle57_1 and is
                                        ' enabled again so it can be dragged. Exit Sub skips the
                                        ' form and the counter even though trg1 is already 1.
                                        triangle57_2.Top = triangle57_1.Top
                                        triangle57_2.Left = triangle57_1.Left
                                        triangle57_2.Enabled = True

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Top neighbour: a placed tile exactly 53 px higher at the same Left. Every code from 1 to
        ' 4 is accepted on its b side. Its number goes into chiffre4b, which is later paired with
        ' this tile's chiffre1h.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then ' EST CE QUE LE TRIANGLE DE DEPART 
                                'N'EST PAS DEPLACE


                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b" ' ON PRELEVE LA COULEUR DU TRIANGLE SUR LEQUEL ON EST POSITIONNE

                                couleur_triangle()

                                ' 53 px is the vertical step between rows, used the same way in
                                ' every placement below.
                                If (triangle57_2.Top - 53) = ctrl3.Top And triangle57_2.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then ' SI CE TRIANGLE N'EST PAS BLEU OU BLANC

                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b" ' ON PRELEVE LE CHIFFRE DE L'AUTRE CARTE PLACEE

                                        chiffrage()

                                        chiffre4b = chiffreb

                                        ' trh1 marks that row 3 of the form is used.
                                        trh1 = 1

                                    Else

                                        ' Same rollback as for a rejected right-hand neighbour.
                                        triangle57_2.Top = triangle57_1.Top
                                        triangle57_2.Left = triangle57_1.Left
                                        triangle57_2.Enabled = True

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check over suffixes 2, 4 and 6: any other placed tile at exactly this tile's Top
        ' and Left rejects the drop. The name test excludes triangle57_2, which falls in this
        ' range and may itself be disabled after a snap. This check runs even when trg1 is 0, and
        ' then compares the raw drop position.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then ' EST CE QUE LE TRIANGLE DE DEPART 
                            'N'EST PAS DEPLACE

                            If triangle57_2.Top = ctrl4.Top And triangle57_2.Left = ctrl4.Left _
                            And ctrl4.Name <> "triangle57_2" Then

                                ' The tile is re-enabled and sent back to triangle57_1. Exit Sub
                                ' also skips the form and the counter, while the tr* flags keep
                                ' the values set above until the next release clears them.
                                triangle57_2.Enabled = True

                                triangle57_2.Top = triangle57_1.Top
                                triangle57_2.Left = triangle57_1.Left
                                triangle57_2.Enabled = True


                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The question form is built only after every scan has passed. Each row pairs a
        ' neighbour's number with this tile's matching side: row 1 is chiffre2d with chiffre1g,
        ' row 2 is chiffre3g with chiffre1d, and row 3 is chiffre4b with chiffre1h.
        If trg1 = 1 Then

            ' A new calculseul instance is created on every successful drop.
            Dim total32 As New calculseul

            ' The form is shown first and filled afterwards, so its fields are set on a visible
            ' form.
            total32.Show()

            ' operation selects the sign: 1 is +, 2 is -, 3 is x, 4 is :. Any other value leaves
            ' row 1's numbers and sign unset, while the "/" and m handling below still runs.
            If operation = 1 Then

                total32.chiffre1.Text = CStr(chiffre2d)
                total32.chiffre2.Text = CStr(chiffre1g)
                total32.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' The larger number goes first, so the subtraction shown never has a negative
                ' result. Equal values take the Else branch, which shows the same pair. Example:
                ' chiffre2d = 2 and chiffre1g = 3 gives 3 - 2.
                If chiffre2d > chiffre1g Then
                    total32.chiffre1.Text = CStr(chiffre2d)
                    total32.chiffre2.Text = CStr(chiffre1g)
                Else
                    total32.chiffre1.Text = CStr(chiffre1g)
                    total32.chiffre2.Text = CStr(chiffre2d)
                End If
                total32.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Int(2 * Rnd() + 1) then yields 1 or 2,
                ' because Rnd is in [0, 1) and so 2 * Rnd() + 1 is in [1, 3). Example: Rnd = 0.73
                ' gives Int(2.46) = 2, which puts this tile's number first. The order only changes
                ' how the product is written.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    total32.chiffre1.Text = CStr(chiffre2d)
                    total32.chiffre2.Text = CStr(chiffre1g)
                Else
                    total32.chiffre1.Text = CStr(chiffre1g)
                    total32.chiffre2.Text = CStr(chiffre2d)
                End If
                total32.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division also puts the larger number first. Whether it divides evenly is not
                ' checked here.
                If chiffre2d > chiffre1g Then
                    total32.chiffre1.Text = CStr(chiffre2d)
                    total32.chiffre2.Text = CStr(chiffre1g)
                Else
                    total32.chiffre1.Text = CStr(chiffre1g)
                    total32.chiffre2.Text = CStr(chiffre2d)
                End If
                total32.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour was found. It follows the same
            ' per-operation rules as row 1.
            If trd1 = 1 Then


                If operation = 1 Then

                    total32.chiffre3.Text = CStr(chiffre3g)
                    total32.chiffre4.Text = CStr(chiffre1d)
                    total32.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        total32.chiffre3.Text = CStr(chiffre3g)
                        total32.chiffre4.Text = CStr(chiffre1d)
                    Else
                        total32.chiffre3.Text = CStr(chiffre1d)
                        total32.chiffre4.Text = CStr(chiffre3g)
                    End If
                    total32.signe2.Text = "-"

                ElseIf operation = 3 Then
                    ' Each row reseeds and draws its own order, so rows of one form can differ in
                    ' which number comes first.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        total32.chiffre3.Text = CStr(chiffre3g)
                        total32.chiffre4.Text = CStr(chiffre1d)
                    Else
                        total32.chiffre3.Text = CStr(chiffre1d)
                        total32.chiffre4.Text = CStr(chiffre3g)
                    End If
                    total32.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        total32.chiffre3.Text = CStr(chiffre3g)
                        total32.chiffre4.Text = CStr(chiffre1d)
                    Else
                        total32.chiffre3.Text = CStr(chiffre1d)
                        total32.chiffre4.Text = CStr(chiffre3g)
                    End If
                    total32.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when the top neighbour was found.
            If trh1 = 1 Then

                If operation = 1 Then

                    total32.chiffre5.Text = CStr(chiffre4b)
                    total32.chiffre6.Text = CStr(chiffre1h)
                    total32.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then
                        total32.chiffre5.Text = CStr(chiffre4b)
                        total32.chiffre6.Text = CStr(chiffre1h)
                    Else
                        total32.chiffre5.Text = CStr(chiffre1h)
                        total32.chiffre6.Text = CStr(chiffre4b)
                    End If
                    total32.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        total32.chiffre5.Text = CStr(chiffre4b)
                        total32.chiffre6.Text = CStr(chiffre1h)
                    Else
                        total32.chiffre5.Text = CStr(chiffre1h)
                        total32.chiffre6.Text = CStr(chiffre4b)
                    End If
                    total32.signe3.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then
                        total32.chiffre5.Text = CStr(chiffre4b)
                        total32.chiffre6.Text = CStr(chiffre1h)
                    Else
                        total32.chiffre5.Text = CStr(chiffre1h)
                        total32.chiffre6.Text = CStr(chiffre4b)
                    End If
                    total32.signe3.Text = ":"
                End If
            End If

            ' Unused rows get "/" in both numbers and in their resultat field, and that field is
            ' disabled.
            If trd1 = 0 Then
                total32.chiffre3.Text = "/"
                total32.chiffre4.Text = "/"
                total32.resultat2.Text = "/"
                total32.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                total32.chiffre5.Text = "/"
                total32.chiffre6.Text = "/"
                total32.resultat3.Text = "/"
                total32.resultat3.Enabled = False
            End If
            ' If only row 1 is used, the total field is also set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                total32.total.Text = "/"
                total32.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of each used row show nombrechiffre followed
            ' by " x"; nombrechiffre = 10 gives "10 x". m1 and m2 are always set, since row 1 is
            ' always used once this block runs.
            If chiffremultiple = 1 Then

                total32.m1.Text = CStr(nombrechiffre) + " x"
                total32.m2.Text = CStr(nombrechiffre) + " x"
                If trd1 = 1 Then
                    total32.m3.Text = CStr(nombrechiffre) + " x"
                    total32.m4.Text = CStr(nombrechiffre) + " x"
                End If

                If trh1 = 1 Then
                    total32.m5.Text = CStr(nombrechiffre) + " x"
                    total32.m6.Text = CStr(nombrechiffre) + " x"
                End If
            End If
        End If

        '-------------------------------------------------------------------------------------------------------------------------------------------------------

        If trg1 = 0 Then

            ' Second placement, tried only when the first did not snap: the tile goes to the left
            ' of a placed tile, at its Left - 30, with the same ±10 px window and socle1 limit.
            ' Here the placed tile's g side is read, so codes 3 or 4 are required, and gauche is
            ' set to 1 on success.
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle57_2.Top < (socle1.Top - triangle1_1.Height) Then ' EST CE QUE LE TRIANGLE DE DEPART 
                                'N'EST PAS DEPLACE

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g" ' ON PRELEVE LA COULEUR DU TRIANGLE SUR LEQUEL ON EST POSITIONNE

                                couleur_triangle()

                                ' Example: a placed tile at Left 100 gives a target Left of 70, so
                                ' any drop Left from 60 to 80 on a Top within ±10 snaps.
                                If (triangle57_2.Top - ctrl.Top <= 10) And (triangle57_2.Top - ctrl.Top >= -10) And _
                                (triangle57_2.Left - (ctrl.Left - 30) <= 10) And (triangle57_2.Left - (ctrl.Left - 30) >= -10) Then

                                    If couleur = 3 Or couleur = 4 Then ' SI CE TRIANGLE N'EST PAS BLEU OU BLANC

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g" ' ON PRELEVE LE CHIFFRE DE L'AUTRE CARTE PLACEE

                                        chiffrage()

                                        ' chiffreg is copied into chiffre2g, the number that row 1
                                        ' pairs with this tile's chiffre1d.
                                        chiffre2g = chiffreg

                                        ' Exact snap to ctrl.Left - 30, so the exact-offset
                                        ' neighbour scans below line up.
                                        triangle57_2.Top = ctrl.Top
                                        triangle57_2.Left = ctrl.Left - 30

                                        triangle57_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1

                                    Else
                                        triangle57_2.Top = triangle57_1.Top
                                        triangle57_2.Left = triangle57_1.Left

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left neighbour of the new position: a placed tile exactly 30 px further left on the
            ' same Top, whose d side must carry code 2 or 4. Its number goes into chiffre3d,
            ' paired with chiffre1g.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then ' EST CE QUE LE TRIANGLE DE DEPART 
                                    'N'EST PAS DEPLACE


                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d" ' ON PRELEVE LA COULEUR DU TRIANGLE SUR LEQUEL ON EST POSITIONNE

                                    couleur_triangle()

                                    If (triangle57_2.Left - 30) = ctrl2.Left And triangle57_2.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then ' SI CE TRIANGLE N'EST PAS BLEU OU BLANC

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d" ' ON PRELEVE LE CHIFFRE DE L'AUTRE CARTE PLACEE

                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else

                                            ' A left neighbour with the wrong code rolls the drop
                                            ' back, the same way as in the first placement.
                                            triangle57_2.Top = triangle57_1.Top
                                            triangle57_2.Left = triangle57_1.Left
                                            triangle57_2.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Top neighbour again, 53 px up at the same Left. It reuses chiffre4b and sets trh2.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then ' EST CE QUE LE TRIANGLE DE DEPART 
                                    'N'EST PAS DEPLACE


                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b" ' ON PRELEVE LA COULEUR DU TRIANGLE SUR LEQUEL ON EST POSITIONNE

                                    couleur_triangle()

                                    If (triangle57_2.Top - 53) = ctrl3.Top And triangle57_2.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then ' SI CE TRIANGLE N'EST PAS BLEU OU BLANC

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b" ' ON PRELEVE LE CHIFFRE DE L'AUTRE CARTE PLACEE

                                            chiffrage()

                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else

                                            triangle57_2.Top = triangle57_1.Top
                                            triangle57_2.Left = triangle57_1.Left
                                            triangle57_2.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap check as after the first placement, run even if trg2 stayed 0.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then ' EST CE QUE LE TRIANGLE DE DEPART 
                                'N'EST PAS DEPLACE

                                If triangle57_2.Top = ctrl4.Top And triangle57_2.Left = ctrl4.Left _
                                And ctrl4.Name <> "triangle57_2" Then

                                    triangle57_2.Enabled = True

                                    triangle57_2.Top = triangle57_1.Top
                                    triangle57_2.Left = triangle57_1.Left
                                    triangle57_2.Enabled = True

                                    Exit Sub


                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the second placement: row 1 is chiffre2g with chiffre1d, row 2 is chiffre3d
            ' with chiffre1g, and row 3 is chiffre4b with chiffre1h. Signs, ordering, randomness
            ' and "/" handling follow the first form.
            If trg2 = 1 Then

                Dim total33 As New calculseul

                total33.Show()

                If operation = 1 Then

                    total33.chiffre1.Text = CStr(chiffre2g)
                    total33.chiffre2.Text = CStr(chiffre1d)
                    total33.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        total33.chiffre1.Text = CStr(chiffre2g)
                        total33.chiffre2.Text = CStr(chiffre1d)
                    Else
                        total33.chiffre1.Text = CStr(chiffre1d)
                        total33.chiffre2.Text = CStr(chiffre2g)
                    End If
                    total33.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        total33.chiffre1.Text = CStr(chiffre2g)
                        total33.chiffre2.Text = CStr(chiffre1d)
                    Else
                        total33.chiffre1.Text = CStr(chiffre1d)
                        total33.chiffre2.Text = CStr(chiffre2g)
                    End If
                    total33.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        total33.chiffre1.Text = CStr(chiffre2g)
                        total33.chiffre2.Text = CStr(chiffre1d)
                    Else
                        total33.chiffre1.Text = CStr(chiffre1d)
                        total33.chiffre2.Text = CStr(chiffre2g)
                    End If
                    total33.signe1.Text = ":"
                End If

                ' Row 2 here depends on trd2, the left neighbour found from the new position.
                If trd2 = 1 Then


                    If operation = 1 Then

                        total33.chiffre3.Text = CStr(chiffre3d)
                        total33.chiffre4.Text = CStr(chiffre1g)
                        total33.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            total33.chiffre3.Text = CStr(chiffre3d)
                            total33.chiffre4.Text = CStr(chiffre1g)
                        Else
                            total33.chiffre3.Text = CStr(chiffre1g)
                            total33.chiffre4.Text = CStr(chiffre3d)
                        End If
                        total33.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            total33.chiffre3.Text = CStr(chiffre3d)
                            total33.chiffre4.Text = CStr(chiffre1g)
                        Else
                            total33.chiffre3.Text = CStr(chiffre1g)
                            total33.chiffre4.Text = CStr(chiffre3d)
                        End If
                        total33.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            total33.chiffre3.Text = CStr(chiffre3d)
                            total33.chiffre4.Text = CStr(chiffre1g)
                        Else
                            total33.chiffre3.Text = CStr(chiffre1g)
                            total33.chiffre4.Text = CStr(chiffre3d)
                        End If
                        total33.signe2.Text = ":"
                    End If
                End If

                ' Row 3 depends on trh2, the top neighbour.
                If trh2 = 1 Then

                    If operation = 1 Then

                        total33.chiffre5.Text = CStr(chiffre4b)
                        total33.chiffre6.Text = CStr(chiffre1h)
                        total33.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            total33.chiffre5.Text = CStr(chiffre4b)
                            total33.chiffre6.Text = CStr(chiffre1h)
                        Else
                            total33.chiffre5.Text = CStr(chiffre1h)
                            total33.chiffre6.Text = CStr(chiffre4b)
                        End If
                        total33.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            total33.chiffre5.Text = CStr(chiffre4b)
                            total33.chiffre6.Text = CStr(chiffre1h)
                        Else
                            total33.chiffre5.Text = CStr(chiffre1h)
                            total33.chiffre6.Text = CStr(chiffre4b)
                        End If
                        total33.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            total33.chiffre5.Text = CStr(chiffre4b)
                            total33.chiffre6.Text = CStr(chiffre1h)
                        Else
                            total33.chiffre5.Text = CStr(chiffre1h)
                            total33.chiffre6.Text = CStr(chiffre4b)
                        End If
                        total33.signe3.Text = ":"
                    End If
                End If

                ' Unused rows are blanked the same way as in the first form.
                If trd2 = 0 Then
                    total33.chiffre3.Text = "/"
                    total33.chiffre4.Text = "/"
                    total33.resultat2.Text = "/"
                    total33.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    total33.chiffre5.Text = "/"
                    total33.chiffre6.Text = "/"
                    total33.resultat3.Text = "/"
                    total33.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    total33.total.Text = "/"
                    total33.total.Enabled = False
                End If

                ' The m labels follow the same rule as in the first form, keyed to trd2 and trh2.
                If chiffremultiple = 1 Then

                    total33.m1.Text = CStr(nombrechiffre) + " x"
                    total33.m2.Text = CStr(nombrechiffre) + " x"
                    If trd2 = 1 Then
                        total33.m3.Text = CStr(nombrechiffre) + " x"
                        total33.m4.Text = CStr(nombrechiffre) + " x"
                    End If

                    If trh2 = 1 Then
                        total33.m5.Text = CStr(nombrechiffre) + " x"
                        total33.m6.Text = CStr(nombrechiffre) + " x"
                    End If
                End If
            End If
        End If

        '--------------------------------------------------------------------------------------------------------------------------------------------------

        If trg1 = 0 And trg2 = 0 Then

            ' Third placement, tried only when neither side placement snapped: the tile goes under
            ' a placed tile. The window compares this tile's Top with the placed tile's Top + 53,
            ' and its Left with the same Left, each within ±10 px. Any code from 1 to 4 on the
            ' placed tile's b side is accepted.
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle57_2.Top < (socle1.Top - triangle1_1.Height) Then ' EST CE QUE LE TRIANGLE DE DEPART 
                                'N'EST PAS DEPLACE

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b" ' ON PRELEVE LA COULEUR DU TRIANGLE SUR LEQUEL ON EST POSITIONNE

                                couleur_triangle()

                                ' Example: a placed tile at Top 100, Left 60 and a drop at Top
                                ' 158, Left 55 give 158 - 100 - 53 = 5 and 55 - 60 = -5, so the
                                ' tile snaps to Top 153, Left 60.
                                If (triangle57_2.Top - ctrl.Top - 53 <= 10) And (triangle57_2.Top - ctrl.Top - 53 >= -10) And _
                                (triangle57_2.Left - ctrl.Left <= 10) And (triangle57_2.Left - ctrl.Left >= -10) Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then ' SI CE TRIANGLE N'EST PAS BLEU OU BLANC

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b" ' ON PRELEVE LE CHIFFRE DE L'AUTRE CARTE PLACEE

                                        chiffrage()

                                        ' chiffreb is copied into chiffre2b, which row 1 pairs
                                        ' with this tile's chiffre1h.
                                        chiffre2b = chiffreb

                                        triangle57_2.Top = ctrl.Top + 53
                                        triangle57_2.Left = ctrl.Left

                                        triangle57_2.Enabled = False

                                        ' trg3 = 1 enables the neighbour scans and the third form.
                                        ' The final checks also treat it as a successful
                                        ' placement.
                                        trg3 = 1
                                    Else
                                        triangle57_2.Top = triangle57_1.Top
                                        triangle57_2.Left = triangle57_1.Left

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left neighbour on the new row: a placed tile exactly 30 px to the left whose d side
            ' carries code 2 or 4. Its number goes into chiffre3d, and trd3 is set.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then ' EST CE QUE LE TRIANGLE DE DEPART 
                                    'N'EST PAS DEPLACE


                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d" ' ON PRELEVE LA COULEUR DU TRIANGLE SUR LEQUEL ON EST POSITIONNE

                                    couleur_triangle()

                                    If (triangle57_2.Left - 30) = ctrl2.Left And triangle57_2.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then ' SI CE TRIANGLE N'EST PAS BLEU OU BLANC

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d" ' ON PRELEVE LE CHIFFRE DE L'AUTRE CARTE PLACEE

                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else

                                            triangle57_2.Top = triangle57_1.Top
                                            triangle57_2.Left = triangle57_1.Left
                                            triangle57_2.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Right neighbour on the new row: a placed tile exactly 30 px to the right whose g
            ' side carries code 3 or 4. Its number goes into chiffre4g, and trh3 is set. No
            ' top-neighbour scan runs here, because the tile snapped under already sits exactly 53
            ' px above and supplies row 1.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then ' EST CE QUE LE TRIANGLE DE DEPART 
                                    'N'EST PAS DEPLACE


                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g" ' ON PRELEVE LA COULEUR DU TRIANGLE SUR LEQUEL ON EST POSITIONNE

                                    couleur_triangle()

                                    If (triangle57_2.Left + 30) = ctrl3.Left And triangle57_2.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then ' SI CE TRIANGLE N'EST PAS BLEU OU BLANC

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g" ' ON PRELEVE LE CHIFFRE DE L'AUTRE CARTE PLACEE

                                            chiffrage()

                                            chiffre4g = chiffreg

                                            trh3 = 1

                                        Else

                                            triangle57_2.Top = triangle57_1.Top
                                            triangle57_2.Left = triangle57_1.Left
                                            triangle57_2.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Same overlap check as in the other placements.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then ' EST CE QUE LE TRIANGLE DE DEPART 
                                'N'EST PAS DEPLACE

                                If triangle57_2.Top = ctrl4.Top And triangle57_2.Left = ctrl4.Left _
                                And ctrl4.Name <> "triangle57_2" Then

                                    triangle57_2.Enabled = True

                                    triangle57_2.Top = triangle57_1.Top
                                    triangle57_2.Left = triangle57_1.Left
                                    triangle57_2.Enabled = True

                                    Exit Sub


                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the third placement: row 1 is chiffre2b with chiffre1h, row 2 is chiffre3d
            ' with chiffre1g, and row 3 is chiffre4g with chiffre1d.
            If trg3 = 1 Then

                Dim total34 As New calculseul

                total34.Show()

                If operation = 1 Then

                    total34.chiffre1.Text = CStr(chiffre2b)
                    total34.chiffre2.Text = CStr(chiffre1h)
                    total34.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2b > chiffre1h Then
                        total34.chiffre1.Text = CStr(chiffre2b)
                        total34.chiffre2.Text = CStr(chiffre1h)
                    Else
                        total34.chiffre1.Text = CStr(chiffre1h)
                        total34.chiffre2.Text = CStr(chiffre2b)
                    End If
                    total34.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        total34.chiffre1.Text = CStr(chiffre2b)
                        total34.chiffre2.Text = CStr(chiffre1h)
                    Else
                        total34.chiffre1.Text = CStr(chiffre1h)
                        total34.chiffre2.Text = CStr(chiffre2b)
                    End If
                    total34.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        total34.chiffre1.Text = CStr(chiffre2b)
                        total34.chiffre2.Text = CStr(chiffre1h)
                    Else
                        total34.chiffre1.Text = CStr(chiffre1h)
                        total34.chiffre2.Text = CStr(chiffre2b)
                    End If
                    total34.signe1.Text = ":"
                End If

                ' Row 2 depends on trd3, the left neighbour.
                If trd3 = 1 Then


                    If operation = 1 Then

                        total34.chiffre3.Text = CStr(chiffre3d)
                        total34.chiffre4.Text = CStr(chiffre1g)
                        total34.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            total34.chiffre3.Text = CStr(chiffre3d)
                            total34.chiffre4.Text = CStr(chiffre1g)
                        Else
                            total34.chiffre3.Text = CStr(chiffre1g)
                            total34.chiffre4.Text = CStr(chiffre3d)
                        End If
                        total34.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            total34.chiffre3.Text = CStr(chiffre3d)
                            total34.chiffre4.Text = CStr(chiffre1g)
                        Else
                            total34.chiffre3.Text = CStr(chiffre1g)
                            total34.chiffre4.Text = CStr(chiffre3d)
                        End If
                        total34.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            total34.chiffre3.Text = CStr(chiffre3d)
                            total34.chiffre4.Text = CStr(chiffre1g)
                        Else
                            total34.chiffre3.Text = CStr(chiffre1g)
                            total34.chiffre4.Text = CStr(chiffre3d)
                        End If
                        total34.signe2.Text = ":"
                    End If
                End If

                ' Row 3 depends on trh3, the right neighbour.
                If trh3 = 1 Then


                    If operation = 1 Then

                        total34.chiffre5.Text = CStr(chiffre4g)
                        total34.chiffre6.Text = CStr(chiffre1d)
                        total34.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then
                            total34.chiffre5.Text = CStr(chiffre4g)
                            total34.chiffre6.Text = CStr(chiffre1d)
                        Else
                            total34.chiffre5.Text = CStr(chiffre1d)
                            total34.chiffre6.Text = CStr(chiffre4g)
                        End If
                        total34.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            total34.chiffre5.Text = CStr(chiffre4g)
                            total34.chiffre6.Text = CStr(chiffre1d)
                        Else
                            total34.chiffre5.Text = CStr(chiffre1d)
                            total34.chiffre6.Text = CStr(chiffre4g)
                        End If
                        total34.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            total34.chiffre5.Text = CStr(chiffre4g)
                            total34.chiffre6.Text = CStr(chiffre1d)
                        Else
                            total34.chiffre5.Text = CStr(chiffre1d)
                            total34.chiffre6.Text = CStr(chiffre4g)
                        End If
                        total34.signe3.Text = ":"
                    End If
                End If

                ' The "/" blanking and the m labels follow the same rules as in the other two
                ' forms, keyed to trd3 and trh3.
                If trd3 = 0 Then
                    total34.chiffre3.Text = "/"
                    total34.chiffre4.Text = "/"
                    total34.resultat2.Text = "/"
                    total34.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    total34.chiffre5.Text = "/"
                    total34.chiffre6.Text = "/"
                    total34.resultat3.Text = "/"
                    total34.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    total34.total.Text = "/"
                    total34.total.Enabled = False
                End If

                If chiffremultiple = 1 Then

                    total34.m1.Text = CStr(nombrechiffre) + " x"
                    total34.m2.Text = CStr(nombrechiffre) + " x"
                    If trd3 = 1 Then
                        total34.m3.Text = CStr(nombrechiffre) + " x"
                        total34.m4.Text = CStr(nombrechiffre) + " x"
                    End If

                    If trh3 = 1 Then
                        total34.m5.Text = CStr(nombrechiffre) + " x"
                        total34.m6.Text = CStr(nombrechiffre) + " x"
                    End If
                End If
            End If
        End If

        '-----------------------------------------------------------------------------------------------------------------------------------------

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No placement snapped, for example after a drop below the socle1 limit or away from
            ' every placed tile, so the tile returns to triangle57_1's position.
            triangle57_2.Top = triangle57_1.Top
            triangle57_2.Left = triangle57_1.Left
        End If

        ' compteurtriangle counts successful drops and is shown in the compteur label. Rejected
        ' drops leave earlier through Exit Sub and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = CStr(compteurtriangle)
        End If

    End Sub

End Class
