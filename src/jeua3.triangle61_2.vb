' Handles the release of the draggable tile triangle61_2 on Panel1. It tries to snap the tile next
' to an already disabled odd-suffixed tile and, on success, opens a new calculseul form with one
' to three arithmetic exercises built from paired edge numbers. Three placements are tried in
' order: 30 px right of a tile, 30 px left of one, then 53 px below one, and each later one runs
' only when the earlier ones matched nothing. After the first snap, exact-position scans look for
' up to two more neighbours. A rejected couleur or a disabled even-suffixed tile on the same spot
' sends the tile back to triangle61_1's position. Data moves through form-level fields: couleur1
' is set before each couleur_triangle call and couleur is read after it, chiffre is set before
' each chiffrage call and chiffreg, chiffred or chiffreb is read after it, and operation,
' chiffremultiple and nombrechiffre shape the text shown in the form.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over the tile. There are two outcomes: a snap that disables the
    ''' tile, shows a calculseul form and increments compteur, or a return to triangle61_1's
    ''' coordinates with the tile left enabled.
    ''' </summary>
    Private Sub triangle61_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle61_2.MouseUpEvent
        ' The right button swaps this tile for triangle61_3 and brings that one to the front. The
        ' rest of the handler does not run after a right release.
        If e.button = 2 Then
            triangle61_2.Visible = False
            triangle61_3.Visible = True
            triangle61_3.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. Buttons other than left and right fall through
        ' and still run all the placement logic, leaving the drag flag as it was.
        If e.button = 1 Then _mouseDown = False
        ' There are three placements (1 = right of a tile, 2 = left, 3 = below), and each has
        ' three flags: trg for the first neighbour that fixes the snap, trd for the second and trh
        ' for the third. All nine are zeroed so each release starts with no matches, because the
        ' branch tests and the row-filling code below read them.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this tile's own edge numbers. The 5 is always paired with a neighbour's 'd'
        ' value, the 6 with a 'g' value and the 1 with a 'b' value when the exercise rows are
        ' built.
        chiffre1g = 5
        chiffre1d = 6
        chiffre1h = 1
        ' First placement. The loops build every name triangle1_1 through triangle61_5 with the
        ' odd suffixes 1, 3 and 5 only, and look each one up by a full pass over Panel1.Controls.
        ' That makes 183 names times the panel's control count.
        For a = 1 To 61

            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                'recherche du numéro du triangle
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' Only disabled tiles are candidates, and only when triangle61_2 was
                        ' released above socle1's top minus one tile height. A lower drop matches
                        ' nothing in any placement, and the tile is sent home at the end.
                        If ctrl.Enabled = False And triangle61_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' triangle12_3 yields couleur1 = "coul12_3d". couleur_triangle runs
                            ' for every disabled candidate, even ones outside the snap window.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap window is ±10 px on both axes around the point 30 px to the
                            ' right of the candidate. For example, a candidate at Left 100, Top
                            ' 200 and a drop at Left 137, Top 195 give offsets 7 and −5, both
                            ' inside the window.
                            If triangle61_2.Top - ctrl.Top <= 10 And triangle61_2.Top - ctrl.Top >= -10 And triangle61_2.Left - (ctrl.Left + 30) <= 10 And triangle61_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 2 or 4 accepts this pairing. Any other value
                                ' rejects the drop at once, even if another candidate later in the
                                ' scan would have fitted.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffred is read right after chiffrage, with chiffre naming
                                    ' the candidate's 'd' entry. It becomes the partner of
                                    ' chiffre1g in the first exercise row.
                                    chiffre2d = chiffred

                                    ' The snap copies the candidate's Top and puts Left exactly 30
                                    ' px to its right. In the example above the tile lands at Left
                                    ' 130, Top 200. The later scans use exact equality, so they
                                    ' depend on these exact coordinates.
                                    triangle61_2.Top = ctrl.Top
                                    triangle61_2.Left = ctrl.Left + 30
                                    ' Disabling the tile keeps it where it landed after this
                                    ' handler. Only disabled controls are ever considered by the
                                    ' neighbour and overlap scans.
                                    triangle61_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejected pairing moves the tile onto triangle61_1's
                                    ' coordinates and stops the handler. No form opens and the
                                    ' counter is not changed.
                                    triangle61_2.Top = triangle61_1.Top
                                    triangle61_2.Left = triangle61_1.Left
                                    Exit Sub

                                End If
                            End If
                        End If


                    End If
                Next
            Next
        Next
        ' Second neighbour for the first placement. The tile is already snapped, so an exact match
        ' is required: a disabled tile whose Left equals this tile's Left + 30 on the same Top,
        ' checked through its 'g' entry.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    'recherche du numéro du triangle
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle61_2.Left + 30 = ctrl2.Left And triangle61_2.Top = ctrl2.Top Then
                                    ' couleur 3 or 4 accepts. Any other value undoes the whole
                                    ' snap, re-enabling the tile so it is no longer treated as
                                    ' placed, and exits before a form is built.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is later paired with chiffre1d in the second
                                        ' exercise row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle61_2.Top = triangle61_1.Top
                                        triangle61_2.Left = triangle61_1.Left
                                        triangle61_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


        End If
        ' Third neighbour: a disabled tile exactly 53 px higher (Top − 53) at the same Left,
        ' checked through its 'b' entry. For example, a tile snapped at Top 200, Left 130 matches
        ' one at Top 147, Left 130.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    'recherche du numéro du triangle
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle61_2.Top - 53 = ctrl3.Top And triangle61_2.Left = ctrl3.Left Then
                                    ' Every couleur from 1 to 4 accepts here. Only values outside
                                    ' that range undo the snap.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b feeds the third exercise row, opposite
                                        ' chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle61_2.Top = triangle61_1.Top
                                        triangle61_2.Left = triangle61_1.Left
                                        triangle61_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


        End If
        ' Overlap guard. If any disabled even-suffixed tile (suffixes 2, 4, 6) other than this one
        ' sits at exactly the same Top and Left, the drop is cancelled. This scan runs whether or
        ' not the first placement matched, and it runs before any form is created.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                'recherche du numéro du triangle
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle61_2.Top = ctrl4.Top And triangle61_2.Left = ctrl4.Left And ctrl4.Name <> "triangle61_2" Then
                                ' The tile is re-enabled and returned home so that a snap made
                                ' earlier in this release no longer counts.
                                triangle61_2.Enabled = True
                                triangle61_2.Top = triangle61_1.Top
                                triangle61_2.Left = triangle61_1.Left
                                triangle61_2.Enabled = True
                                ' Leaving here also skips the counter update at the end, so a drop
                                ' cancelled for overlap is never counted.
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next

        Next

        ' The form is built only after all checks above have passed. Each successful release
        ' creates and shows a new calculseul instance.
        If trg1 = 1 Then

            Dim podium As New calculseul
            podium.Show()
            ' operation picks the sign for every row. 1 gives "+" and keeps the neighbour's number
            ' first. 2 gives "-" and 4 gives ":", both putting the greater number first. 3 gives
            ' "x" in random order. Any value outside 1–4 leaves the row's operands and sign unset.
            If operation = 1 Then
                podium.chiffre1.Text = chiffre2d
                podium.chiffre2.Text = chiffre1g

                podium.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example: chiffre2d = 3 against chiffre1g = 5. The test 3 > 5 fails, so the row
                ' reads 5 - 3. On a tie the tile's own number goes first, giving a zero
                ' difference.
                If chiffre2d > chiffre1g Then
                    podium.chiffre1.Text = chiffre2d
                    podium.chiffre2.Text = chiffre1g

                Else
                    podium.chiffre1.Text = chiffre1g
                    podium.chiffre2.Text = chiffre2d
                End If

                podium.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd + 1) is 1 or 2 with equal odds. A 1 keeps the neighbour first and a 2
                ' swaps the operands.
                Randomize()
                mul = Int(2 * Rnd() + 1) 'on donne un chiffre de 1 à 2
                If mul = 1 Then
                    podium.chiffre1.Text = chiffre2d
                    podium.chiffre2.Text = chiffre1g
                Else
                    podium.chiffre1.Text = chiffre1g
                    podium.chiffre2.Text = chiffre2d
                End If

                podium.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division uses the same ordering as subtraction, so the greater of the two
                ' numbers is always the dividend.
                If chiffre2d > chiffre1g Then
                    podium.chiffre1.Text = chiffre2d
                    podium.chiffre2.Text = chiffre1g
                Else
                    podium.chiffre1.Text = chiffre1g
                    podium.chiffre2.Text = chiffre2d
                End If

                podium.signe1.Text = ":"
            End If
            ' The second row is filled only when the right-hand neighbour matched. It pairs
            ' chiffre3g with this tile's chiffre1d under the same sign rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    podium.chiffre3.Text = chiffre3g
                    podium.chiffre4.Text = chiffre1d

                    podium.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' As in row 1, a tie puts this tile's number chiffre1d first.
                    If chiffre3g > chiffre1d Then
                        podium.chiffre3.Text = chiffre3g
                        podium.chiffre4.Text = chiffre1d

                    Else
                        podium.chiffre3.Text = chiffre1d
                        podium.chiffre4.Text = chiffre3g
                    End If

                    podium.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row draws its own random order, so the three rows are not forced to
                    ' share one order.
                    Randomize()
                    mul = Int(2 * Rnd() + 1) 'on donne un chiffre de 1 à 2
                    If mul = 1 Then
                        podium.chiffre3.Text = chiffre3g
                        podium.chiffre4.Text = chiffre1d
                    Else
                        podium.chiffre3.Text = chiffre1d
                        podium.chiffre4.Text = chiffre3g
                    End If

                    podium.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        podium.chiffre3.Text = chiffre3g
                        podium.chiffre4.Text = chiffre1d
                    Else
                        podium.chiffre3.Text = chiffre1d
                        podium.chiffre4.Text = chiffre3g
                    End If

                    podium.signe2.Text = ":"
                End If


            End If
            ' The third row is filled only when the tile above matched, pairing chiffre4b with
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    podium.chiffre5.Text = chiffre4b
                    podium.chiffre6.Text = chiffre1h

                    podium.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        podium.chiffre5.Text = chiffre4b
                        podium.chiffre6.Text = chiffre1h

                    Else
                        podium.chiffre5.Text = chiffre1h
                        podium.chiffre6.Text = chiffre4b
                    End If

                    podium.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1) 'on donne un chiffre de 1 à 2
                    If mul = 1 Then
                        podium.chiffre5.Text = chiffre4b
                        podium.chiffre6.Text = chiffre1h
                    Else
                        podium.chiffre5.Text = chiffre1h
                        podium.chiffre6.Text = chiffre4b
                    End If

                    podium.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then
                        podium.chiffre5.Text = chiffre4b
                        podium.chiffre6.Text = chiffre1h
                    Else
                        podium.chiffre5.Text = chiffre1h
                        podium.chiffre6.Text = chiffre4b
                    End If

                    podium.signe3.Text = ":"
                End If


            End If
            ' Rows without a neighbour show "/" in both operands and in the result box. The result
            ' box is disabled so it cannot receive an answer.
            If trd1 = 0 Then
                podium.chiffre3.Text = "/"
                podium.chiffre4.Text = "/"
                podium.resultat2.Text = "/"
                podium.resultat2.Enabled = False

            End If
            If trh1 = 0 Then
                podium.chiffre5.Text = "/"
                podium.chiffre6.Text = "/"
                podium.resultat3.Text = "/"
                podium.resultat3.Enabled = False

            End If
            ' The total is disabled only when both optional rows are missing, because a single
            ' exercise has nothing to add up.
            If trd1 = 0 And trh1 = 0 Then
                podium.total.Text = "/"
                podium.total.Enabled = False
            End If
            ' With chiffremultiple = 1, each active operand label gets nombrechiffre & " x" as a
            ' prefix; for example nombrechiffre = 3 shows "3 x". The m labels of rows marked "/"
            ' are left untouched.
            If chiffremultiple = 1 Then
                podium.m1.Text = nombrechiffre & " x"
                podium.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    podium.m3.Text = nombrechiffre & " x"
                    podium.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    podium.m5.Text = nombrechiffre & " x"
                    podium.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second placement, tried only when nothing snapped to the right of a tile. The window is
        ' now centred 30 px to the left of the candidate, and the candidate's 'g' entry is
        ' checked.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    'recherche du numéro du triangle
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle61_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a candidate at Left 100, Top 200 and a drop at Left 64,
                                ' Top 208 give offsets 64 − 70 = −6 and 8. The tile snaps to Left
                                ' 70, Top 200.
                                If triangle61_2.Top - ctrl.Top <= 10 And triangle61_2.Top - ctrl.Top >= -10 And triangle61_2.Left - (ctrl.Left - 30) <= 10 And triangle61_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Only couleur 3 or 4 accepts the pairing here. Any other
                                    ' value sends the tile home, as in the first placement.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle61_2.Top = ctrl.Top
                                        triangle61_2.Left = ctrl.Left - 30
                                        triangle61_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is never cleared by
                                        ' this handler.
                                        gauche = 1
                                    Else
                                        triangle61_2.Top = triangle61_1.Top
                                        triangle61_2.Left = triangle61_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If


                        End If
                    Next
                Next
            Next
            ' Second neighbour for this placement: a disabled tile exactly 30 px to the left (Left
            ' − 30) on the same Top. It is checked through its 'd' entry and accepts couleur 2 or
            ' 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        'recherche du numéro du triangle
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle61_2.Left - 30 = ctrl2.Left And triangle61_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is paired with chiffre1g in row 2.
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle61_2.Top = triangle61_1.Top
                                            triangle61_2.Left = triangle61_1.Left
                                            triangle61_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next


            End If
            ' The tile above is checked exactly as in the first placement. Its value goes into the
            ' same chiffre4b field and the result goes into trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        'recherche du numéro du triangle
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle61_2.Top - 53 = ctrl3.Top And triangle61_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle61_2.Top = triangle61_1.Top
                                            triangle61_2.Left = triangle61_1.Left
                                            triangle61_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next


            End If
            ' This is the same overlap guard as before. It runs on every release where the first
            ' placement did not match, even if this placement did not match either.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    'recherche du numéro du triangle
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle61_2.Top = ctrl4.Top And triangle61_2.Left = ctrl4.Left And ctrl4.Name <> "triangle61_2" Then
                                    triangle61_2.Enabled = True
                                    triangle61_2.Top = triangle61_1.Top
                                    triangle61_2.Left = triangle61_1.Left
                                    triangle61_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' This form uses chiffre2g with chiffre1d in row 1, chiffre3d with chiffre1g in row 2
            ' and chiffre4b with chiffre1h in row 3.
            If trg2 = 1 Then

                Dim podium As New calculseul
                podium.Show()
                If operation = 1 Then
                    podium.chiffre1.Text = chiffre2g
                    podium.chiffre2.Text = chiffre1d

                    podium.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 7 against chiffre1d = 6 gives 7 - 6. A 'g' value of 4
                    ' would flip the row to 6 - 4.
                    If chiffre2g > chiffre1d Then
                        podium.chiffre1.Text = chiffre2g
                        podium.chiffre2.Text = chiffre1d

                    Else
                        podium.chiffre1.Text = chiffre1d
                        podium.chiffre2.Text = chiffre2g
                    End If

                    podium.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' This is the same coin flip as in the first placement. Here 1 keeps chiffre2g
                    ' first and 2 puts chiffre1d first.
                    Randomize()
                    mul = Int(2 * Rnd() + 1) 'on donne un chiffre de 1 à 2
                    If mul = 1 Then
                        podium.chiffre1.Text = chiffre2g
                        podium.chiffre2.Text = chiffre1d
                    Else
                        podium.chiffre1.Text = chiffre1d
                        podium.chiffre2.Text = chiffre2g
                    End If

                    podium.signe1.Text = "x"

                ElseIf operation = 4 Then

                    ' The greater number becomes the dividend, the same as in the subtraction
                    ' case.
                    If chiffre2g > chiffre1d Then
                        podium.chiffre1.Text = chiffre2g
                        podium.chiffre2.Text = chiffre1d
                    Else
                        podium.chiffre1.Text = chiffre1d
                        podium.chiffre2.Text = chiffre2g
                    End If

                    podium.signe1.Text = ":"
                End If
                ' Row 2 is filled only if the left-hand neighbour matched.
                If trd2 = 1 Then
                    If operation = 1 Then
                        podium.chiffre3.Text = chiffre3d
                        podium.chiffre4.Text = chiffre1g

                        podium.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            podium.chiffre3.Text = chiffre3d
                            podium.chiffre4.Text = chiffre1g

                        Else
                            podium.chiffre3.Text = chiffre1g
                            podium.chiffre4.Text = chiffre3d
                        End If

                        podium.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1) 'on donne un chiffre de 1 à 2
                        If mul = 1 Then
                            podium.chiffre3.Text = chiffre3d
                            podium.chiffre4.Text = chiffre1g
                        Else
                            podium.chiffre3.Text = chiffre1g
                            podium.chiffre4.Text = chiffre3d
                        End If

                        podium.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            podium.chiffre3.Text = chiffre3d
                            podium.chiffre4.Text = chiffre1g
                        Else
                            podium.chiffre3.Text = chiffre1g
                            podium.chiffre4.Text = chiffre3d
                        End If

                        podium.signe2.Text = ":"
                    End If


                End If
                ' Row 3 is filled only if the tile above matched.
                If trh2 = 1 Then
                    If operation = 1 Then
                        podium.chiffre5.Text = chiffre4b
                        podium.chiffre6.Text = chiffre1h

                        podium.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            podium.chiffre5.Text = chiffre4b
                            podium.chiffre6.Text = chiffre1h

                        Else
                            podium.chiffre5.Text = chiffre1h
                            podium.chiffre6.Text = chiffre4b
                        End If

                        podium.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1) 'on donne un chiffre de 1 à 2
                        If mul = 1 Then
                            podium.chiffre5.Text = chiffre4b
                            podium.chiffre6.Text = chiffre1h
                        Else
                            podium.chiffre5.Text = chiffre1h
                            podium.chiffre6.Text = chiffre4b
                        End If

                        podium.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            podium.chiffre5.Text = chiffre4b
                            podium.chiffre6.Text = chiffre1h
                        Else
                            podium.chiffre5.Text = chiffre1h
                            podium.chiffre6.Text = chiffre4b
                        End If

                        podium.signe3.Text = ":"
                    End If


                End If
                ' Missing rows are shown as "/" with their result boxes disabled.
                If trd2 = 0 Then
                    podium.chiffre3.Text = "/"
                    podium.chiffre4.Text = "/"
                    podium.resultat2.Text = "/"
                    podium.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    podium.chiffre5.Text = "/"
                    podium.chiffre6.Text = "/"
                    podium.resultat3.Text = "/"
                    podium.resultat3.Enabled = False

                End If
                ' Both optional rows missing means a single exercise, so the total box is disabled
                ' as well.
                If trd2 = 0 And trh2 = 0 Then
                    podium.total.Text = "/"
                    podium.total.Enabled = False
                End If
                ' The multiplier prefix follows the same rule as in the first placement: only rows
                ' that were filled get it.
                If chiffremultiple = 1 Then
                    podium.m1.Text = nombrechiffre & " x"
                    podium.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        podium.m3.Text = nombrechiffre & " x"
                        podium.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        podium.m5.Text = nombrechiffre & " x"
                        podium.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third placement, only when neither side placement matched. The tile must land within ±10
        ' px of the point 53 px below the candidate, whose 'b' entry accepts any couleur from 1 to
        ' 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    'recherche du numéro du triangle
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle61_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: a candidate at Top 147, Left 130 and a drop at Top 205,
                                ' Left 126 give 205 − 147 − 53 = 5 and −4. The tile snaps to Top
                                ' 200, Left 130.
                                If triangle61_2.Top - ctrl.Top - 53 <= 10 And triangle61_2.Top - ctrl.Top - 53 >= -10 And triangle61_2.Left - ctrl.Left <= 10 And triangle61_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b is paired with chiffre1h in row 1 of this
                                        ' form.
                                        chiffre2b = chiffreb

                                        ' The snap places the tile exactly 53 px below the
                                        ' candidate at the same Left, so the exact side checks
                                        ' that follow can match.
                                        triangle61_2.Top = ctrl.Top + 53
                                        triangle61_2.Left = ctrl.Left
                                        triangle61_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle61_2.Top = triangle61_1.Top
                                        triangle61_2.Left = triangle61_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If


                        End If
                    Next
                Next
            Next
            ' Second neighbour for the below placement: a disabled tile at exactly Left − 30 on
            ' the same Top. It is checked through its 'd' entry with couleur 2 or 4, and its value
            ' goes into chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        'recherche du numéro du triangle
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle61_2.Left - 30 = ctrl2.Left And triangle61_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle61_2.Top = triangle61_1.Top
                                            triangle61_2.Left = triangle61_1.Left
                                            triangle61_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next


            End If
            ' Unlike the side placements, the third neighbour here is to the right (Left + 30)
            ' rather than above. It is checked through its 'g' entry with couleur 3 or 4, and its
            ' value goes into chiffre4g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        'recherche du numéro du triangle
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle61_2.Left + 30 = ctrl3.Left And triangle61_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle61_2.Top = triangle61_1.Top
                                            triangle61_2.Left = triangle61_1.Left
                                            triangle61_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next


            End If
            ' The overlap guard runs again, here whenever neither side placement matched.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    'recherche du numéro du triangle
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle61_2.Top = ctrl4.Top And triangle61_2.Left = ctrl4.Left And ctrl4.Name <> "triangle61_2" Then
                                    triangle61_2.Enabled = True
                                    triangle61_2.Top = triangle61_1.Top
                                    triangle61_2.Left = triangle61_1.Left
                                    triangle61_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' This form pairs chiffre2b with chiffre1h, chiffre3d with chiffre1g and chiffre4g
            ' with chiffre1d.
            If trg3 = 1 Then

                Dim podium As New calculseul
                podium.Show()
                If operation = 1 Then
                    podium.chiffre1.Text = chiffre2b
                    podium.chiffre2.Text = chiffre1h

                    podium.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2b = 4 against chiffre1h = 1 gives 4 - 1. A 'b' value of 1
                    ' ties and puts chiffre1h first.
                    If chiffre2b > chiffre1h Then
                        podium.chiffre1.Text = chiffre2b
                        podium.chiffre2.Text = chiffre1h

                    Else
                        podium.chiffre1.Text = chiffre1h
                        podium.chiffre2.Text = chiffre2b
                    End If

                    podium.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The coin flip picks whether chiffre2b or chiffre1h is written first.
                    Randomize()
                    mul = Int(2 * Rnd() + 1) 'on donne un chiffre de 1 à 2
                    If mul = 1 Then
                        podium.chiffre1.Text = chiffre2b
                        podium.chiffre2.Text = chiffre1h
                    Else
                        podium.chiffre1.Text = chiffre1h
                        podium.chiffre2.Text = chiffre2b
                    End If

                    podium.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        podium.chiffre1.Text = chiffre2b
                        podium.chiffre2.Text = chiffre1h
                    Else
                        podium.chiffre1.Text = chiffre1h
                        podium.chiffre2.Text = chiffre2b
                    End If

                    podium.signe1.Text = ":"
                End If
                ' Row 2 is filled only when the left-hand neighbour matched.
                If trd3 = 1 Then
                    If operation = 1 Then
                        podium.chiffre3.Text = chiffre3d
                        podium.chiffre4.Text = chiffre1g

                        podium.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            podium.chiffre3.Text = chiffre3d
                            podium.chiffre4.Text = chiffre1g

                        Else
                            podium.chiffre3.Text = chiffre1g
                            podium.chiffre4.Text = chiffre3d
                        End If

                        podium.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1) 'on donne un chiffre de 1 à 2
                        If mul = 1 Then
                            podium.chiffre3.Text = chiffre3d
                            podium.chiffre4.Text = chiffre1g
                        Else
                            podium.chiffre3.Text = chiffre1g
                            podium.chiffre4.Text = chiffre3d
                        End If

                        podium.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            podium.chiffre3.Text = chiffre3d
                            podium.chiffre4.Text = chiffre1g
                        Else
                            podium.chiffre3.Text = chiffre1g
                            podium.chiffre4.Text = chiffre3d
                        End If

                        podium.signe2.Text = ":"
                    End If


                End If
                ' Row 3 uses the right-hand neighbour's chiffre4g against this tile's chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        podium.chiffre5.Text = chiffre4g
                        podium.chiffre6.Text = chiffre1d

                        podium.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        ' As in the other rows, ties put this tile's chiffre1d first.
                        If chiffre4g > chiffre1d Then
                            podium.chiffre5.Text = chiffre4g
                            podium.chiffre6.Text = chiffre1d

                        Else
                            podium.chiffre5.Text = chiffre1d
                            podium.chiffre6.Text = chiffre4g
                        End If

                        podium.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1) 'on donne un chiffre de 1 à 2
                        If mul = 1 Then
                            podium.chiffre5.Text = chiffre4g
                            podium.chiffre6.Text = chiffre1d
                        Else
                            podium.chiffre5.Text = chiffre1d
                            podium.chiffre6.Text = chiffre4g
                        End If

                        podium.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            podium.chiffre5.Text = chiffre4g
                            podium.chiffre6.Text = chiffre1d
                        Else
                            podium.chiffre5.Text = chiffre1d
                            podium.chiffre6.Text = chiffre4g
                        End If

                        podium.signe3.Text = ":"
                    End If


                End If
                ' Rows without a neighbour get "/" and their result boxes are disabled.
                If trd3 = 0 Then
                    podium.chiffre3.Text = "/"
                    podium.chiffre4.Text = "/"
                    podium.resultat2.Text = "/"
                    podium.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    podium.chiffre5.Text = "/"
                    podium.chiffre6.Text = "/"
                    podium.resultat3.Text = "/"
                    podium.resultat3.Enabled = False

                End If
                ' The total is disabled only when neither side neighbour matched.
                If trd3 = 0 And trh3 = 0 Then
                    podium.total.Text = "/"
                    podium.total.Enabled = False
                End If
                ' The multiplier prefix is added only to rows that were filled.
                If chiffremultiple = 1 Then
                    podium.m1.Text = nombrechiffre & " x"
                    podium.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        podium.m3.Text = nombrechiffre & " x"
                        podium.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        podium.m5.Text = nombrechiffre & " x"
                        podium.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No placement matched, either because the drop was too low or no candidate was within
        ' range. The tile goes back to triangle61_1's coordinates and stays enabled, since only a
        ' snap disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle61_2.Top = triangle61_1.Top
            triangle61_2.Left = triangle61_1.Left
        End If
        ' compteurtriangle counts successful placements and is written into compteur. Every
        ' rejection or overlap exits before this point, so those drops never count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
