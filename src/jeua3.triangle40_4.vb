' Handles the release of the draggable tile triangle40_4 on the jeua3 form by trying to snap it
' next to an already placed (disabled) triangle in Panel1, checking that the touching edge colours
' match, and opening a calculseul window that pairs this tile's edge numbers with its neighbours'.
' Placement is tried in a fixed order: first 30 pixels to the right of a placed tile, then 30
' pixels to its left, then 53 pixels beneath it, each later attempt running only when the earlier
' ones found nothing. Once the main neighbour is found and the tile snapped, the two other
' neighbours are looked up by exact offsets. The handler sets couleur1 or chiffre just before
' calling couleur_triangle or chiffrage and reads couleur or chiffreg, chiffred or chiffreb right
' after, so that call order must be kept. Any colour mismatch or overlap sends the tile back to
' triangle40_1's position and ends the handler.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Because trg1 and trg2 gate the later attempts, at most one calculseul window opens per
    ''' release; a successful placement leaves the tile disabled at its snapped spot and bumps the
    ''' placed-tile counter, while a failure moves it back to triangle40_1's position.
    ''' </summary>
    Private Sub triangle40_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle40_4.MouseUpEvent
        ' Right button shows triangle40_5 in place of this tile. The placement checks below do not
        ' run after a right release.
        If e.button = 2 Then
            triangle40_4.Visible = False
            triangle40_5.Visible = True
            triangle40_5.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; any other button except 2 still runs all the
        ' placement checks below without touching it.
        If e.button = 1 Then
            _mouseDown = False
        End If

        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This tile's own edge numbers: chiffre1g is always paired with the neighbour on its left,
        ' chiffre1d with the neighbour on its right and chiffre1h with the tile directly above it,
        ' in whichever row of the result window that pairing lands.
        chiffre1g = 7
        chiffre1d = 8
        chiffre1h = 8

        'verification triangle à gauche
        For a = 1 To 61
            ' Candidates are the names triangle1_1 to triangle61_5 with odd second numbers, 61 x 3
            ' = 183 names, and each name is found by scanning every control in Panel1; the scan
            ' carries on after a match, so a later candidate in range can still change the
            ' outcome.
            For b = 1 To 5 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled tiles count as placed. The dropped tile must also be
                        ' higher than socle1.Top minus triangle1_1.Height: with socle1.Top = 500
                        ' and a height of 50, its Top must be under 450, otherwise nothing
                        ' attaches here and it ends up back at the start.
                        If ctrl.Enabled = False And triangle40_4.Top < (socle1.Top - triangle1_1.Height) Then
                            ' "triangle" is 8 characters, so Mid from position 9 keeps the number
                            ' part of the name; for "triangle7_3" this gives "7_3" and couleur1
                            ' becomes "coul7_3d". The length 12 only needs to cover the longest
                            ' suffix.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur is refreshed for every placed candidate before the distance
                            ' test, so the value tested below belongs to the candidate that passed
                            ' that test.
                            couleur_triangle()
                            ' Snap window is 10 pixels each way around the spot 30 pixels right of
                            ' the candidate: a candidate at Left 200, Top 100 accepts this tile at
                            ' Left 220 to 240 and Top 90 to 110.
                            If triangle40_4.Top - ctrl.Top <= 10 And triangle40_4.Top - ctrl.Top >= -10 And triangle40_4.Left - (ctrl.Left + 30) <= 10 And triangle40_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Throughout this handler a "d" edge accepts colours 3 or 4, a "g"
                                ' edge 1 or 4 and a "b" edge 2 or 4, so colour 4 matches any edge.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre is built from the same name as couleur1; after
                                    ' chiffrage the right-edge value is read from chiffred and
                                    ' kept in chiffre2d, which becomes the first pair in the
                                    ' result window.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset is what lets the neighbour
                                    ' checks below use plain equality instead of a tolerance;
                                    ' disabling the tile marks it placed by the same Enabled =
                                    ' False test applied to candidates here.
                                    triangle40_4.Top = ctrl.Top
                                    triangle40_4.Left = (ctrl.Left + 30)
                                    triangle40_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch ends the handler right away: no result
                                    ' window, no counter change, and the tile returns to
                                    ' triangle40_1's position.
                                    triangle40_4.Top = triangle40_1.Top
                                    triangle40_4.Left = triangle40_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Only runs after a snap, so the neighbour on the right must sit exactly 30 pixels further
        ' right at the same Top; a tile one pixel off is ignored.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' That right-hand neighbour touches this tile with its "g" edge,
                                ' so the "g" colour name is built.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle40_4.Left + 30 = ctrl2.Left And triangle40_4.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' The value read from chiffreg is kept in chiffre3g for
                                        ' the second row of the result window.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle40_4.Top = triangle40_1.Top
                                        triangle40_4.Left = triangle40_1.Left
                                        triangle40_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'verification triangle en haut
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                ' A tile directly above sits exactly 53 pixels higher at the same
                                ' Left, and it touches this tile with its "b" edge.
                                If triangle40_4.Top - 53 = ctrl3.Top And triangle40_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        ' The value read from chiffreb goes to chiffre4b for the
                                        ' third row.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle40_4.Top = triangle40_1.Top
                                        triangle40_4.Left = triangle40_1.Left
                                        triangle40_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'verification petit triangle
        For h = 1 To 61
            ' Even second numbers (2, 4, 6) are checked only for overlap, not for colour. This
            ' runs whether or not trg1 was set and after the snap, so it catches a tile landing
            ' exactly on a placed even-numbered triangle.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle40_4 itself has an even number and is disabled after a snap,
                            ' so without excluding its own name it would always find itself at its
                            ' own position and reject every placement.
                            If triangle40_4.Top = ctrl4.Top And triangle40_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle40_4" Then
                                ' The trg/trd/trh flags set above are left as they are, but Exit
                                ' Sub means no window is opened and the counter is not bumped.
                                triangle40_4.Enabled = True
                                triangle40_4.Top = triangle40_1.Top
                                triangle40_4.Left = triangle40_1.Left
                                triangle40_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        If trg1 = 1 Then
            ' A new calculseul window is created and shown for each successful drop, then filled
            ' in; row 1 is always filled here because trg1 = 1.
            Dim d As New calculseul

            d.Show()

            'affichage dans la fenetre de resultats en fonction d'operations
            If operation = 1 Then
                ' Addition keeps a fixed order, the neighbour's value first and this tile's
                ' second.
                d.chiffre1.Text = chiffre2d
                d.chiffre2.Text = chiffre1g
                d.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first: chiffre2d = 5 with chiffre1g = 7 gives
                ' 7 - 5. Equal values take the Else branch, which yields the same pair either way.
                If chiffre2d > chiffre1g Then
                    d.chiffre1.Text = chiffre2d
                    d.chiffre2.Text = chiffre1g
                Else
                    d.chiffre1.Text = chiffre1g
                    d.chiffre2.Text = chiffre2d
                End If
                d.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd + 1 lies in [1,
                ' 3) and Int gives 1 or 2: Rnd = 0.7 gives 2.4, then 2, so this tile's number is
                ' shown first.
                mul = Int((3 - 1) * Rnd() + 1)
                If mul = 1 Then
                    d.chiffre1.Text = chiffre2d
                    d.chiffre2.Text = chiffre1g
                Else
                    d.chiffre1.Text = chiffre1g
                    d.chiffre2.Text = chiffre2d
                End If
                d.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first, the same rule as subtraction.
                If chiffre2d > chiffre1g Then
                    d.chiffre1.Text = chiffre2d
                    d.chiffre2.Text = chiffre1g
                Else
                    d.chiffre1.Text = chiffre1g
                    d.chiffre2.Text = chiffre2d
                End If
                d.signe1.Text = ":"
            End If

            ' Row 2 pairs the right-hand neighbour's "g" value chiffre3g with this tile's
            ' chiffre1d, using the same ordering rules per operation as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    d.chiffre3.Text = chiffre3g
                    d.chiffre4.Text = chiffre1d
                    d.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        d.chiffre3.Text = chiffre3g
                        d.chiffre4.Text = chiffre1d
                    Else
                        d.chiffre3.Text = chiffre1d
                        d.chiffre4.Text = chiffre3g
                    End If
                    d.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((3 - 1) * Rnd() + 1)
                    If mul = 1 Then
                        d.chiffre3.Text = chiffre3g
                        d.chiffre4.Text = chiffre1d
                    Else
                        d.chiffre3.Text = chiffre1d
                        d.chiffre4.Text = chiffre3g
                    End If
                    d.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        d.chiffre3.Text = chiffre3g
                        d.chiffre4.Text = chiffre1d
                    Else
                        d.chiffre3.Text = chiffre1d
                        d.chiffre4.Text = chiffre3g
                    End If
                    d.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the tile above's "b" value chiffre4b with this tile's chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    d.chiffre5.Text = chiffre4b
                    d.chiffre6.Text = chiffre1h
                    d.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        d.chiffre5.Text = chiffre4b
                        d.chiffre6.Text = chiffre1h
                    Else
                        d.chiffre5.Text = chiffre1h
                        d.chiffre6.Text = chiffre4b
                    End If
                    d.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((3 - 1) * Rnd() + 1)
                    If mul = 1 Then
                        d.chiffre5.Text = chiffre4b
                        d.chiffre6.Text = chiffre1h
                    Else
                        d.chiffre5.Text = chiffre1h
                        d.chiffre6.Text = chiffre4b
                    End If
                    d.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        d.chiffre5.Text = chiffre4b
                        d.chiffre6.Text = chiffre1h
                    Else
                        d.chiffre5.Text = chiffre1h
                        d.chiffre6.Text = chiffre4b
                    End If
                    d.signe3.Text = ":"
                End If
            End If

            ' Rows without a neighbour get "/" placeholders and a disabled result box. If
            ' operation holds none of 1 to 4, none of the rows above receive numbers.
            If trd1 = 0 Then
                d.chiffre3.Text = "/"
                d.chiffre4.Text = "/"
                d.resultat2.Text = "/"
                d.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                d.chiffre5.Text = "/"
                d.chiffre6.Text = "/"
                d.resultat3.Text = "/"
                d.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are empty, leaving a single
            ' operation to answer.
            If trd1 = 0 And trh1 = 0 Then
                d.total.Text = "/"
                d.total.Enabled = False
            End If

            ' When chiffremultiple = 1 each shown operand gets a multiplier label, e.g.
            ' nombrechiffre = 3 gives "3 x"; m3 to m6 stay untouched for rows that had no
            ' neighbour.
            If chiffremultiple = 1 Then
                d.m1.Text = nombrechiffre & " x"
                d.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    d.m3.Text = nombrechiffre & " x"
                    d.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    d.m5.Text = nombrechiffre & " x"
                    d.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, only when the tile did not attach on the right of any placed tile.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same height limit as the first attempt; here the candidate's "g"
                            ' colour is looked up because this tile would touch its left edge.
                            If ctrl.Enabled = False And triangle40_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The snap window is now centred 30 pixels left of the candidate:
                                ' a candidate at Left 200, Top 100 accepts Left 160 to 180 and Top
                                ' 90 to 110.
                                If triangle40_4.Top - ctrl.Top <= 10 And triangle40_4.Top - ctrl.Top >= -10 And triangle40_4.Left - (ctrl.Left - 30) <= 10 And triangle40_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' The "g" value goes to chiffre2g for row 1, where it is
                                        ' paired with this tile's chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle40_4.Top = ctrl.Top
                                        triangle40_4.Left = (ctrl.Left - 30)
                                        triangle40_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path in this handler;
                                        ' nothing here resets it.
                                        gauche = 1
                                    Else
                                        triangle40_4.Top = triangle40_1.Top
                                        triangle40_4.Left = triangle40_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After the snap, a neighbour exactly 30 pixels further left at the same Top is looked
            ' up, matched by its "d" edge.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle40_4.Left - 30 = ctrl2.Left And triangle40_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle40_4.Top = triangle40_1.Top
                                            triangle40_4.Left = triangle40_1.Left
                                            triangle40_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same exact test as the first attempt for a tile 53 pixels above, matched by its "b"
            ' edge.
            If trg2 = 1 Then
                'verification triangle en haut
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle40_4.Top - 53 = ctrl3.Top And triangle40_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle40_4.Top = triangle40_1.Top
                                            triangle40_4.Left = triangle40_1.Left
                                            triangle40_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap check for the second attempt; it runs only when trg1 = 0, so the first
            ' attempt's check above is never repeated.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle40_4.Top = ctrl4.Top And triangle40_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle40_4" Then
                                    triangle40_4.Enabled = True
                                    triangle40_4.Top = triangle40_1.Top
                                    triangle40_4.Left = triangle40_1.Left
                                    triangle40_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Opens the result window for the second attempt, which runs only when the first
            ' attempt did not.
            If trg2 = 1 Then

                Dim d As New calculseul

                d.Show()

                'affichage dans la fenetre de resultats en fonction d'operations
                If operation = 1 Then
                    ' Row 1 pairs the candidate's "g" value chiffre2g with this tile's right-edge
                    ' number chiffre1d.
                    d.chiffre1.Text = chiffre2g
                    d.chiffre2.Text = chiffre1d
                    d.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        d.chiffre1.Text = chiffre2g
                        d.chiffre2.Text = chiffre1d
                    Else
                        d.chiffre1.Text = chiffre1d
                        d.chiffre2.Text = chiffre2g
                    End If
                    d.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((3 - 1) * Rnd() + 1)
                    If mul = 1 Then
                        d.chiffre1.Text = chiffre2g
                        d.chiffre2.Text = chiffre1d
                    Else
                        d.chiffre1.Text = chiffre1d
                        d.chiffre2.Text = chiffre2g
                    End If
                    d.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        d.chiffre1.Text = chiffre2g
                        d.chiffre2.Text = chiffre1d
                    Else
                        d.chiffre1.Text = chiffre1d
                        d.chiffre2.Text = chiffre2g
                    End If
                    d.signe1.Text = ":"
                End If

                ' Row 2 pairs the left-hand neighbour's "d" value chiffre3d with this tile's
                ' chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        d.chiffre3.Text = chiffre3d
                        d.chiffre4.Text = chiffre1g
                        d.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            d.chiffre3.Text = chiffre3d
                            d.chiffre4.Text = chiffre1g
                        Else
                            d.chiffre3.Text = chiffre1g
                            d.chiffre4.Text = chiffre3d
                        End If
                        d.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((3 - 1) * Rnd() + 1)
                        If mul = 1 Then
                            d.chiffre3.Text = chiffre3d
                            d.chiffre4.Text = chiffre1g
                        Else
                            d.chiffre3.Text = chiffre1g
                            d.chiffre4.Text = chiffre3d
                        End If
                        d.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            d.chiffre3.Text = chiffre3d
                            d.chiffre4.Text = chiffre1g
                        Else
                            d.chiffre3.Text = chiffre1g
                            d.chiffre4.Text = chiffre3d
                        End If
                        d.signe2.Text = ":"
                    End If
                End If

                ' Row 3 uses the tile above exactly as in the first attempt.
                If trh2 = 1 Then
                    If operation = 1 Then
                        d.chiffre5.Text = chiffre4b
                        d.chiffre6.Text = chiffre1h
                        d.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            d.chiffre5.Text = chiffre4b
                            d.chiffre6.Text = chiffre1h
                        Else
                            d.chiffre5.Text = chiffre1h
                            d.chiffre6.Text = chiffre4b
                        End If
                        d.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((3 - 1) * Rnd() + 1)
                        If mul = 1 Then
                            d.chiffre5.Text = chiffre4b
                            d.chiffre6.Text = chiffre1h
                        Else
                            d.chiffre5.Text = chiffre1h
                            d.chiffre6.Text = chiffre4b
                        End If
                        d.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            d.chiffre5.Text = chiffre4b
                            d.chiffre6.Text = chiffre1h
                        Else
                            d.chiffre5.Text = chiffre1h
                            d.chiffre6.Text = chiffre4b
                        End If
                        d.signe3.Text = ":"
                    End If
                End If

                ' Same placeholder and disabling rules as the first window, driven by trd2 and
                ' trh2.
                If trd2 = 0 Then
                    d.chiffre3.Text = "/"
                    d.chiffre4.Text = "/"
                    d.resultat2.Text = "/"
                    d.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    d.chiffre5.Text = "/"
                    d.chiffre6.Text = "/"
                    d.resultat3.Text = "/"
                    d.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    d.total.Text = "/"
                    d.total.Enabled = False
                End If

                ' Multiplier labels for the second window, following the same rule as the first.
                If chiffremultiple = 1 Then
                    d.m1.Text = nombrechiffre & " x"
                    d.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        d.m3.Text = nombrechiffre & " x"
                        d.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        d.m5.Text = nombrechiffre & " x"
                        d.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        'verification triangle en dessous actif si pas de triangle à gauche et à droite
        If trg1 = 0 And trg2 = 0 Then
            ' Third attempt: place the tile under a placed triangle, tried only when neither side
            ' placement succeeded.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle40_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The window is centred 53 pixels below the candidate at the same
                                ' Left: a candidate at Left 200, Top 100 accepts Top 143 to 163
                                ' and Left 190 to 210.
                                If triangle40_4.Top - ctrl.Top - 53 <= 10 And triangle40_4.Top - ctrl.Top - 53 >= -10 And triangle40_4.Left - ctrl.Left <= 10 And triangle40_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        ' The candidate's "b" value goes to chiffre2b and is
                                        ' paired in row 1 with this tile's chiffre1h.
                                        chiffre2b = chiffreb
                                        ' Snapping to exactly 53 pixels below keeps the
                                        ' exact-offset neighbour checks that follow valid.
                                        triangle40_4.Top = ctrl.Top + 53
                                        triangle40_4.Left = ctrl.Left
                                        triangle40_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle40_4.Top = triangle40_1.Top
                                        triangle40_4.Left = triangle40_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then
                'verification triangle en bas à droite
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' The neighbour on the left must be exactly 30 pixels further
                                    ' left at the same Top and is matched by its "d" edge; its
                                    ' value goes to chiffre3d for row 2.
                                    If triangle40_4.Left - 30 = ctrl2.Left And triangle40_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle40_4.Top = triangle40_1.Top
                                            triangle40_4.Left = triangle40_1.Left
                                            triangle40_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '  verification triangle gauche
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    ' The neighbour on the right, matched by its "g" edge, fills
                                    ' row 3 here, whereas in the two side attempts row 3 holds the
                                    ' tile above.
                                    If triangle40_4.Left + 30 = ctrl3.Left And triangle40_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle40_4.Top = triangle40_1.Top
                                            triangle40_4.Left = triangle40_1.Left
                                            triangle40_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'verification petit triangle
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' Overlap rejection for the third attempt, using the same
                                ' self-exclusion as the earlier checks.
                                If triangle40_4.Top = ctrl4.Top And triangle40_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle40_4" Then
                                    triangle40_4.Enabled = True
                                    triangle40_4.Top = triangle40_1.Top
                                    triangle40_4.Left = triangle40_1.Left
                                    triangle40_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'affichage dans la fenetre de resultats en fonction d'operations
            If trg3 = 1 Then
                ' Opens the result window only when the tile attached beneath a placed triangle.
                Dim d As New calculseul

                d.Show()

                If operation = 1 Then
                    ' Row 1 pairs the tile above's "b" value chiffre2b with this tile's chiffre1h.
                    d.chiffre1.Text = chiffre2b
                    d.chiffre2.Text = chiffre1h
                    d.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        d.chiffre1.Text = chiffre2b
                        d.chiffre2.Text = chiffre1h
                    Else
                        d.chiffre1.Text = chiffre1h
                        d.chiffre2.Text = chiffre2b
                    End If
                    d.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((3 - 1) * Rnd() + 1)
                    If mul = 1 Then
                        d.chiffre1.Text = chiffre2b
                        d.chiffre2.Text = chiffre1h
                    Else
                        d.chiffre1.Text = chiffre1h
                        d.chiffre2.Text = chiffre2b
                    End If
                    d.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        d.chiffre1.Text = chiffre2b
                        d.chiffre2.Text = chiffre1h
                    Else
                        d.chiffre1.Text = chiffre1h
                        d.chiffre2.Text = chiffre2b
                    End If
                    d.signe1.Text = ":"
                End If

                ' Row 2 pairs the left-hand neighbour's chiffre3d with this tile's chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        d.chiffre3.Text = chiffre3d
                        d.chiffre4.Text = chiffre1g
                        d.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            d.chiffre3.Text = chiffre3d
                            d.chiffre4.Text = chiffre1g
                        Else
                            d.chiffre3.Text = chiffre1g
                            d.chiffre4.Text = chiffre3d
                        End If
                        d.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((3 - 1) * Rnd() + 1)
                        If mul = 1 Then
                            d.chiffre3.Text = chiffre3d
                            d.chiffre4.Text = chiffre1g
                        Else
                            d.chiffre3.Text = chiffre1g
                            d.chiffre4.Text = chiffre3d
                        End If
                        d.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            d.chiffre3.Text = chiffre3d
                            d.chiffre4.Text = chiffre1g
                        Else
                            d.chiffre3.Text = chiffre1g
                            d.chiffre4.Text = chiffre3d
                        End If
                        d.signe2.Text = ":"
                    End If
                End If

                ' Row 3 pairs the right-hand neighbour's chiffre4g with this tile's chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        d.chiffre5.Text = chiffre4g
                        d.chiffre6.Text = chiffre1d
                        d.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            d.chiffre5.Text = chiffre4g
                            d.chiffre6.Text = chiffre1d
                        Else
                            d.chiffre5.Text = chiffre1d
                            d.chiffre6.Text = chiffre4g
                        End If
                        d.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((3 - 1) * Rnd() + 1)
                        If mul = 1 Then
                            d.chiffre5.Text = chiffre4g
                            d.chiffre6.Text = chiffre1d
                        Else
                            d.chiffre5.Text = chiffre1d
                            d.chiffre6.Text = chiffre4g
                        End If
                        d.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            d.chiffre5.Text = chiffre4g
                            d.chiffre6.Text = chiffre1d
                        Else
                            d.chiffre5.Text = chiffre1d
                            d.chiffre6.Text = chiffre4g
                        End If
                        d.signe3.Text = ":"
                    End If
                End If

                ' Placeholder and disabling rules as before, driven by trd3 and trh3.
                If trd3 = 0 Then
                    d.chiffre3.Text = "/"
                    d.chiffre4.Text = "/"
                    d.resultat2.Text = "/"
                    d.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    d.chiffre5.Text = "/"
                    d.chiffre6.Text = "/"
                    d.resultat3.Text = "/"
                    d.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    d.total.Text = "/"
                    d.total.Enabled = False
                End If

                ' Multiplier labels for the third window, following the same rule.
                If chiffremultiple = 1 Then
                    d.m1.Text = nombrechiffre & " x"
                    d.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        d.m3.Text = nombrechiffre & " x"
                        d.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        d.m5.Text = nombrechiffre & " x"
                        d.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        'reposition au depart si pas de resultat
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No attempt found a placed neighbour in range, so the tile returns to triangle40_1's
            ' position; it was never disabled on this path, so it is not re-enabled.
            triangle40_4.Top = triangle40_1.Top
            triangle40_4.Left = triangle40_1.Left
        End If

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Every exit that rejected the tile ends the handler before this point, so the counter
            ' only grows when a placement was accepted and a result window opened.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
