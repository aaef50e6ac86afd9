' Handles the release of a drag on the puzzle tile triangle41_6 inside Panel1 by trying to snap it
' beside an already placed (disabled) triangle whose touching edge carries an accepted code. Three
' placements are tried in turn: to the right of a triangle, to the left of one, then under one;
' each later one runs only if the earlier ones did not attach. After a placement, exact-position
' searches collect further neighbours, an overlap check can undo the move, and a new calculseul
' form gets one arithmetic row per touching edge, driven by the shared operation, chiffremultiple
' and nombrechiffre settings. Values pass through shared fields of the partial class
' (couleur1/couleur, chiffre/chiffred/chiffreg/chiffreb, the chiffre* edge values and the tr*
' flags), so couleur_triangle() and chiffrage() are each called right after their input field is
' set.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle41_6. The tile ends up either snapped and disabled
    ''' next to placed triangles, with a calculseul form opened and the counter raised, or moved
    ''' back to triangle41_1's position. Every Exit Sub in the handler comes before any form is
    ''' shown in that call and before compteurtriangle changes.
    ''' </summary>
    Private Sub triangle41_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle41_6.MouseUpEvent

        ' The control reports 1 for the left button and 2 for the right. A right click swaps this
        ' tile for triangle41_1, brought to the front. The placement logic below does not run after
        ' a right release.
        If e.button = 2 Then
            triangle41_6.Visible = False
            triangle41_1.Visible = True
            triangle41_1.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' _mouseDown is cleared only for a left release; any button code other than 1 or 2
            ' still reaches the placement logic with the flag untouched.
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
        ' Fixed edge values of this tile: chiffre1g is paired with a neighbour's right-edge (d)
        ' value, chiffre1d with a left-edge (g) value and chiffre1h with a bottom-edge (b) value
        ' when the calculseul rows are built.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1h = 5
        ' First attempt. Names triangle1_1 to triangle61_5 with odd suffixes 1, 3 and 5 are built
        ' and looked up in Panel1.Controls by exact name; names with no control are skipped. A hit
        ' means this tile was dropped just to the right of that triangle.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' Each pass compares 183 names against every control in Panel1, and each search
                ' below repeats the same nested scan.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed (disabled) triangles count, and only while this tile's Top
                        ' is above socle1.Top minus the height of triangle1_1; for example with
                        ' socle1.Top at 500 and a height of 50, Top must be under 450.
                        If ctrl.Enabled = False And triangle41_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives coul12_3d, naming that triangle's right edge (d).
                            ' couleur is read right after couleur_triangle() runs on this name,
                            ' and this happens for every disabled match even when the tile is
                            ' nowhere near it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap tolerance of 10 pixels around the slot 30 pixels right of the
                            ' neighbour at the same height. Example: neighbour at Top 195, Left
                            ' 300 and tile at Top 200, Left 335 give differences 5 and 5, so the
                            ' tile is accepted and moved to Top 195, Left 330.
                            If triangle41_6.Top - ctrl.Top <= 10 And triangle41_6.Top - ctrl.Top >= -10 And triangle41_6.Left - (ctrl.Left + 30) <= 10 And triangle41_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Right edges accept codes 1 to 4; any other code sends the tile
                                ' back to triangle41_1's position and ends the handler without
                                ' opening a form.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                    ' chiffred is read right after chiffrage() has run with
                                    ' chiffre set to the same edge name, and is kept in chiffre2d
                                    ' as the neighbour's value for the form's first row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    triangle41_6.Top = ctrl.Top
                                    triangle41_6.Left = ctrl.Left + 30

                                    ' Disabling marks the tile as placed, the same state these
                                    ' searches demand of neighbours. The loops keep scanning after
                                    ' a hit, so a later matching triangle can overwrite the snap
                                    ' position and chiffre2d.
                                    triangle41_6.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle41_6.Top = triangle41_1.Top
                                    triangle41_6.Left = triangle41_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' Once attached, look for a placed triangle exactly 30 pixels to the right at the same
        ' Top. Exact equality is used because the tile has just been moved to an exact offset from
        ' its first neighbour.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d


                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Here the neighbour's left edge (g) faces this tile, and only
                                ' codes 1 or 4 are accepted.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a tile snapped at Left 330 matches a triangle at Left
                                ' 360 with the same Top; one at Left 361 does not match.
                                If triangle41_6.Left + 30 = ctrl2.Left And triangle41_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' A mismatch undoes the whole placement: the tile returns
                                        ' to triangle41_1's position and is enabled again, so the
                                        ' first neighbour already found is dropped too and no form
                                        ' opens.
                                        triangle41_6.Top = triangle41_1.Top
                                        triangle41_6.Left = triangle41_1.Left
                                        triangle41_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If

        ' Same exact search for a placed triangle 53 pixels above at the same Left, using its
        ' bottom edge (b), which accepts only codes 2 or 4. Example: a tile at Top 248 matches a
        ' triangle at Top 195.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g


                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle41_6.Top - 53 = ctrl3.Top And triangle41_6.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb

                                        trh1 = 1
                                    Else
                                        triangle41_6.Top = triangle41_1.Top
                                        triangle41_6.Left = triangle41_1.Left
                                        triangle41_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

        End If
        ' If any placed even-numbered triangle (suffix 2, 4 or 6) other than this one sits at
        ' exactly this tile's position, the tile is re-enabled, sent back to triangle41_1's
        ' position and the handler ends. This check runs even when nothing attached, so an
        ' unattached tile lying exactly on such a triangle ends the handler before the other two
        ' placements are tried.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle41_6.Top = ctrl4.Top And triangle41_6.Left = ctrl4.Left And ctrl4.Name <> "triangle41_6" Then
                                triangle41_6.Enabled = True
                                triangle41_6.Top = triangle41_1.Top
                                triangle41_6.Left = triangle41_1.Left
                                triangle41_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Builds a calculseul form for a placement to the right of a neighbour. Row 1 pairs
        ' chiffre2d with chiffre1g, and rows 2 and 3 are filled only for the extra neighbours
        ' found. The form is shown before its fields are set, and a new instance opens on every
        ' successful placement.
        If trg1 = 1 Then
            Dim redresserg As New calculseul
            redresserg.Show()
            ' operation picks the sign: 1 adds in fixed order, 2 and 4 put the larger value first
            ' (chiffre1g first when they are equal), and 3 orders the pair at random. Any other
            ' value leaves the row's texts as they are.
            If operation = 1 Then
                redresserg.chiffre1.Text = chiffre2d
                redresserg.chiffre2.Text = chiffre1g
                redresserg.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example: chiffre2d = 7 and chiffre1g = 1 give the row 7 - 1; with both at 1 the
                ' else branch puts chiffre1g first, which reads the same.
                If chiffre2d > chiffre1g Then
                    redresserg.chiffre1.Text = chiffre2d
                    redresserg.chiffre2.Text = chiffre1g
                Else
                    redresserg.chiffre1.Text = chiffre1g
                    redresserg.chiffre2.Text = chiffre2d
                End If
                redresserg.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Int(2 * Rnd() + 1) is 1 or 2 because Rnd returns a value from 0 up to but not
                ' including 1, so each order has an equal chance; Randomize reseeds from the
                ' system timer on each call.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    redresserg.chiffre1.Text = chiffre2d
                    redresserg.chiffre2.Text = chiffre1g
                Else
                    redresserg.chiffre1.Text = chiffre1g
                    redresserg.chiffre2.Text = chiffre2d
                End If

                redresserg.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order, so chiffre2d = 6 with chiffre1g = 1
                ' reads 6 : 1.
                If chiffre2d > chiffre1g Then
                    redresserg.chiffre1.Text = chiffre2d
                    redresserg.chiffre2.Text = chiffre1g
                Else
                    redresserg.chiffre1.Text = chiffre1g
                    redresserg.chiffre2.Text = chiffre2d
                End If
                redresserg.signe1.Text = ":"
            End If

            ' Row 2 pairs the right-hand neighbour's left-edge value chiffre3g with this tile's
            ' chiffre1d, using the same ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    redresserg.chiffre3.Text = chiffre3g
                    redresserg.chiffre4.Text = chiffre1d
                    redresserg.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        redresserg.chiffre3.Text = chiffre3g
                        redresserg.chiffre4.Text = chiffre1d
                    Else
                        redresserg.chiffre3.Text = chiffre1d
                        redresserg.chiffre4.Text = chiffre3g
                    End If
                    redresserg.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        redresserg.chiffre3.Text = chiffre3g
                        redresserg.chiffre4.Text = chiffre1d
                    Else
                        redresserg.chiffre3.Text = chiffre1d
                        redresserg.chiffre4.Text = chiffre3g
                    End If
                    redresserg.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        redresserg.chiffre3.Text = chiffre3g
                        redresserg.chiffre4.Text = chiffre1d
                    Else
                        redresserg.chiffre3.Text = chiffre1d
                        redresserg.chiffre4.Text = chiffre3g
                    End If
                    redresserg.signe2.Text = ":"
                End If

            End If
            ' Row 3 pairs the value taken from the triangle above, chiffre4b, with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    redresserg.chiffre5.Text = chiffre4b
                    redresserg.chiffre6.Text = chiffre1h
                    redresserg.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        redresserg.chiffre5.Text = chiffre4b
                        redresserg.chiffre6.Text = chiffre1h
                    Else
                        redresserg.chiffre5.Text = chiffre1h
                        redresserg.chiffre6.Text = chiffre4b
                    End If
                    redresserg.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        redresserg.chiffre5.Text = chiffre4b
                        redresserg.chiffre6.Text = chiffre1h
                    Else
                        redresserg.chiffre5.Text = chiffre1h
                        redresserg.chiffre6.Text = chiffre4b
                    End If
                    redresserg.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        redresserg.chiffre5.Text = chiffre4b
                        redresserg.chiffre6.Text = chiffre1h
                    Else
                        redresserg.chiffre5.Text = chiffre1h
                        redresserg.chiffre6.Text = chiffre4b
                    End If
                    redresserg.signe3.Text = ":"
                End If
            End If

            ' Rows with no matching neighbour show "/" and their result box is disabled; when both
            ' extra rows are missing the total box is disabled as well.
            If trd1 = 0 Then
                redresserg.chiffre3.Text = "/"
                redresserg.chiffre4.Text = "/"
                redresserg.resultat2.Text = "/"
                redresserg.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                redresserg.chiffre5.Text = "/"
                redresserg.chiffre6.Text = "/"
                redresserg.resultat3.Text = "/"
                redresserg.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                redresserg.total.Text = "/"
                redresserg.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row's operand labels show nombrechiffre
            ' followed by " x"; labels of rows without a neighbour keep their current text.
            If chiffremultiple = 1 Then
                redresserg.m1.Text = nombrechiffre & " x"
                redresserg.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    redresserg.m3.Text = nombrechiffre & " x"
                    redresserg.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    redresserg.m5.Text = nombrechiffre & " x"
                    redresserg.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second attempt, tried only when the first found nothing: the tile may sit 30 pixels left
        ' of a placed triangle whose left edge (g) carries code 1 or 4. It mirrors the first
        ' attempt with the same bounds and 10-pixel tolerance, stores the value in chiffre2g and
        ' also sets gauche.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle41_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a neighbour at Left 300 gives the slot Left 270; a tile
                                ' at Left 262 differs by -8 and snaps, one at Left 258 differs by
                                ' -12 and is ignored.
                                If triangle41_6.Top - ctrl.Top <= 10 And triangle41_6.Top - ctrl.Top >= -10 And triangle41_6.Left - (ctrl.Left - 30) <= 10 And triangle41_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle41_6.Top = ctrl.Top
                                        triangle41_6.Left = ctrl.Left - 30
                                        triangle41_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path; this handler never
                                        ' clears it.
                                        gauche = 1
                                    Else
                                        triangle41_6.Top = triangle41_1.Top
                                        triangle41_6.Left = triangle41_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Extra neighbour on the far side: a placed triangle exactly 30 pixels to the left,
            ' read from its right edge (d) with codes 1 to 4, stored in chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle41_6.Left - 30 = ctrl2.Left And triangle41_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle41_6.Top = triangle41_1.Top
                                            triangle41_6.Left = triangle41_1.Left
                                            triangle41_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Triangle exactly 53 pixels above, bottom edge (b), codes 2 or 4, stored in chiffre4b
            ' as in the first attempt.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle41_6.Top - 53 = ctrl3.Top And triangle41_6.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else
                                            triangle41_6.Top = triangle41_1.Top
                                            triangle41_6.Left = triangle41_1.Left
                                            triangle41_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check repeats here because the second attempt may have just moved the
            ' tile onto another slot.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle41_6.Top = ctrl4.Top And triangle41_6.Left = ctrl4.Left And ctrl4.Name <> "triangle41_6" Then
                                    triangle41_6.Enabled = True
                                    triangle41_6.Top = triangle41_1.Top
                                    triangle41_6.Left = triangle41_1.Left
                                    triangle41_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for a placement to the left of a neighbour: row 1 pairs chiffre2g with
            ' chiffre1d, row 2 pairs chiffre3d with chiffre1g and row 3 pairs chiffre4b with
            ' chiffre1h, with the same sign and ordering rules as the first form.
            If trg2 = 1 Then
                Dim redresserd As New calculseul
                redresserd.Show()
                If operation = 1 Then
                    redresserd.chiffre1.Text = chiffre2g
                    redresserd.chiffre2.Text = chiffre1d
                    redresserd.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        redresserd.chiffre1.Text = chiffre2g
                        redresserd.chiffre2.Text = chiffre1d
                    Else
                        redresserd.chiffre1.Text = chiffre1d
                        redresserd.chiffre2.Text = chiffre2g
                    End If
                    redresserd.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        redresserd.chiffre1.Text = chiffre2g
                        redresserd.chiffre2.Text = chiffre1d
                    Else
                        redresserd.chiffre1.Text = chiffre1d
                        redresserd.chiffre2.Text = chiffre2g
                    End If
                    redresserd.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        redresserd.chiffre1.Text = chiffre2g
                        redresserd.chiffre2.Text = chiffre1d
                    Else
                        redresserd.chiffre1.Text = chiffre1d
                        redresserd.chiffre2.Text = chiffre2g
                    End If
                    redresserd.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        redresserd.chiffre3.Text = chiffre3d
                        redresserd.chiffre4.Text = chiffre1g
                        redresserd.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            redresserd.chiffre3.Text = chiffre3d
                            redresserd.chiffre4.Text = chiffre1g
                        Else
                            redresserd.chiffre3.Text = chiffre1g
                            redresserd.chiffre4.Text = chiffre3d
                        End If
                        redresserd.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            redresserd.chiffre3.Text = chiffre3d
                            redresserd.chiffre4.Text = chiffre1g
                        Else
                            redresserd.chiffre3.Text = chiffre1g
                            redresserd.chiffre4.Text = chiffre3d
                        End If
                        redresserd.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            redresserd.chiffre3.Text = chiffre3d
                            redresserd.chiffre4.Text = chiffre1g
                        Else
                            redresserd.chiffre3.Text = chiffre1g
                            redresserd.chiffre4.Text = chiffre3d
                        End If
                        redresserd.signe2.Text = ":"
                    End If

                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        redresserd.chiffre5.Text = chiffre4b
                        redresserd.chiffre6.Text = chiffre1h
                        redresserd.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            redresserd.chiffre5.Text = chiffre4b
                            redresserd.chiffre6.Text = chiffre1h
                        Else
                            redresserd.chiffre5.Text = chiffre1h
                            redresserd.chiffre6.Text = chiffre4b
                        End If
                        redresserd.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            redresserd.chiffre5.Text = chiffre4b
                            redresserd.chiffre6.Text = chiffre1h
                        Else
                            redresserd.chiffre5.Text = chiffre1h
                            redresserd.chiffre6.Text = chiffre4b
                        End If
                        redresserd.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            redresserd.chiffre5.Text = chiffre4b
                            redresserd.chiffre6.Text = chiffre1h
                        Else
                            redresserd.chiffre5.Text = chiffre1h
                            redresserd.chiffre6.Text = chiffre4b
                        End If
                        redresserd.signe3.Text = ":"
                    End If


                End If

                If trd2 = 0 Then
                    redresserd.chiffre3.Text = "/"
                    redresserd.chiffre4.Text = "/"
                    redresserd.resultat2.Text = "/"
                    redresserd.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    redresserd.chiffre5.Text = "/"
                    redresserd.chiffre6.Text = "/"
                    redresserd.resultat3.Text = "/"
                    redresserd.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    redresserd.total.Text = "/"
                    redresserd.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    redresserd.m1.Text = nombrechiffre & " x"
                    redresserd.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        redresserd.m3.Text = nombrechiffre & " x"
                        redresserd.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        redresserd.m5.Text = nombrechiffre & " x"
                        redresserd.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If

        ' Third attempt, tried only when neither side matched: the tile may hang about 53 pixels
        ' under a placed triangle, aligned on Left, whose bottom edge (b) needs code 2 or 4.
        ' Example: neighbour at Top 195, Left 300 and tile at Top 250, Left 305 give differences 2
        ' and 5, so the tile snaps to Top 248, Left 300.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle41_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                If triangle41_6.Top - ctrl.Top - 53 <= 10 And triangle41_6.Top - ctrl.Top - 53 >= -10 And triangle41_6.Left - ctrl.Left <= 10 And triangle41_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle41_6.Top = ctrl.Top + 53
                                        triangle41_6.Left = ctrl.Left
                                        triangle41_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle41_6.Top = triangle41_1.Top
                                        triangle41_6.Left = triangle41_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Extras for a placement under a triangle: a placed triangle exactly 30 pixels to the
            ' left gives its right edge (d) into chiffre3d, and one exactly 30 pixels to the right
            ' gives its left edge (g) into chiffre4g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle41_6.Left - 30 = ctrl2.Left And triangle41_6.Top = ctrl2.Top Then
                                        ' As in every attempt, right edges accept codes 1 to 4,
                                        ' left edges only 1 or 4, and bottom edges only 2 or 4.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle41_6.Top = triangle41_1.Top
                                            triangle41_6.Left = triangle41_1.Left
                                            triangle41_6.Enabled = True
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
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle41_6.Left + 30 = ctrl3.Left And triangle41_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg

                                            trh3 = 1
                                        Else
                                            triangle41_6.Top = triangle41_1.Top
                                            triangle41_6.Left = triangle41_1.Left
                                            triangle41_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Overlap check once more, now after the placement under a triangle.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle41_6.Top = ctrl4.Top And triangle41_6.Left = ctrl4.Left And ctrl4.Name <> "triangle41_6" Then
                                    triangle41_6.Enabled = True
                                    triangle41_6.Top = triangle41_1.Top
                                    triangle41_6.Left = triangle41_1.Left
                                    triangle41_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for a placement under a triangle: row 1 pairs chiffre2b with chiffre1h, row 2
            ' chiffre3d with chiffre1g and row 3 chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim redresserh As New calculseul
                redresserh.Show()
                If operation = 1 Then
                    redresserh.chiffre1.Text = chiffre2b
                    redresserh.chiffre2.Text = chiffre1h
                    redresserh.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        redresserh.chiffre1.Text = chiffre2b
                        redresserh.chiffre2.Text = chiffre1h
                    Else
                        redresserh.chiffre1.Text = chiffre1h
                        redresserh.chiffre2.Text = chiffre2b
                    End If
                    redresserh.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        redresserh.chiffre1.Text = chiffre2b
                        redresserh.chiffre2.Text = chiffre1h
                    Else
                        redresserh.chiffre1.Text = chiffre1h
                        redresserh.chiffre2.Text = chiffre2b
                    End If
                    redresserh.signe1.Text = "x"
                ElseIf operation = 4 Then
                    ' Example: chiffre2b = 3 with chiffre1h = 5 makes the row read 5 : 3.
                    If chiffre2b > chiffre1h Then
                        redresserh.chiffre1.Text = chiffre2b
                        redresserh.chiffre2.Text = chiffre1h
                    Else
                        redresserh.chiffre1.Text = chiffre1h
                        redresserh.chiffre2.Text = chiffre2b
                    End If
                    redresserh.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        redresserh.chiffre3.Text = chiffre3d
                        redresserh.chiffre4.Text = chiffre1g
                        redresserh.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            redresserh.chiffre3.Text = chiffre3d
                            redresserh.chiffre4.Text = chiffre1g
                        Else
                            redresserh.chiffre3.Text = chiffre1g
                            redresserh.chiffre4.Text = chiffre3d
                        End If
                        redresserh.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            redresserh.chiffre3.Text = chiffre3d
                            redresserh.chiffre4.Text = chiffre1g
                        Else
                            redresserh.chiffre3.Text = chiffre1g
                            redresserh.chiffre4.Text = chiffre3d
                        End If
                        redresserh.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            redresserh.chiffre3.Text = chiffre3d
                            redresserh.chiffre4.Text = chiffre1g
                        Else
                            redresserh.chiffre3.Text = chiffre1g
                            redresserh.chiffre4.Text = chiffre3d
                        End If
                        redresserh.signe2.Text = ":"
                    End If
                End If
                ' Here row 3 comes from the right-hand neighbour's left edge paired with
                ' chiffre1d, whereas the side placements take row 3 from the triangle above.
                If trh3 = 1 Then
                    If operation = 1 Then
                        redresserh.chiffre5.Text = chiffre4g
                        redresserh.chiffre6.Text = chiffre1d
                        redresserh.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            redresserh.chiffre5.Text = chiffre4g
                            redresserh.chiffre6.Text = chiffre1d
                        Else
                            redresserh.chiffre5.Text = chiffre1d
                            redresserh.chiffre6.Text = chiffre4g
                        End If
                        redresserh.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            redresserh.chiffre5.Text = chiffre4g
                            redresserh.chiffre6.Text = chiffre1d
                        Else
                            redresserh.chiffre5.Text = chiffre1d
                            redresserh.chiffre6.Text = chiffre4g
                        End If
                        redresserh.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            redresserh.chiffre5.Text = chiffre4g
                            redresserh.chiffre6.Text = chiffre1d
                        Else
                            redresserh.chiffre5.Text = chiffre1d
                            redresserh.chiffre6.Text = chiffre4g
                        End If
                        redresserh.signe3.Text = ":"
                    End If
                End If
                ' As in the other forms, missing rows show "/" and lose their result box, and the
                ' total is disabled when both are missing.
                If trd3 = 0 Then
                    redresserh.chiffre3.Text = "/"
                    redresserh.chiffre4.Text = "/"
                    redresserh.resultat2.Text = "/"
                    redresserh.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    redresserh.chiffre5.Text = "/"
                    redresserh.chiffre6.Text = "/"
                    redresserh.resultat3.Text = "/"
                    redresserh.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    redresserh.total.Text = "/"
                    redresserh.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    redresserh.m1.Text = nombrechiffre & " x"
                    redresserh.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        redresserh.m3.Text = nombrechiffre & " x"
                        redresserh.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        redresserh.m5.Text = nombrechiffre & " x"
                        redresserh.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No placement matched, so the tile returns to triangle41_1's position; no step on this
        ' path disabled it, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle41_6.Top = triangle41_1.Top
            triangle41_6.Left = triangle41_1.Left
        End If

        ' Only one of the three flags can be 1, since each later attempt runs only when the
        ' earlier ones failed, so a successful release raises compteurtriangle by exactly one and
        ' shows it in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
