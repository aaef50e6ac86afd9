' Handles the release of one draggable triangle tile in Panel1. It tries to snap the tile beside
' or under an already placed tile and checks that each edge it touches carries an accepted colour
' code. On success it opens a calculseul form with one arithmetic row per touching edge. Three
' placements are tried in a fixed order: to the right of a placed tile, to its left, then below
' it, and each later one runs only when the earlier ones did not snap. The helpers
' couleur_triangle and chiffrage take no arguments and work through couleur1/couleur and
' chiffre/chiffred, chiffreg, chiffreb. A rejected or unmatched drop sends the tile back to
' triangle55_1's position, and every accepted drop increases the counter shown in compteur.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over triangle55_6. The tile's own edge values are fixed below,
    ''' and each neighbouring edge that is found supplies the other operand of one exercise row. The
    ''' tr flags record which rows exist. Any branch that rejects the drop ends the handler at once,
    ''' so the later attempts, the exercise form and the counter update are all skipped.
    ''' </summary>
    Private Sub triangle55_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle55_6.MouseUpEvent
        ' One exercise form per placement attempt. At most one is created in a call, because
        ' attempts 2 and 3 run only when the earlier attempts left their trg flags at 0.
        Dim calculseul1 As calculseul
        Dim calculseul2 As calculseul
        Dim calculseul3 As calculseul
        ' A right click hides this tile and shows triangle55_1 in front of it. The drop below is not
        ' evaluated for triangle55_6.
        If e.button = 2 Then
            triangle55_6.Visible = False
            triangle55_1.Visible = True
            triangle55_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears the drag state. Any other button that is not the right
        ' button still falls through to the drop checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags restart at 0 on each release. trg1, trg2 and trg3 mark that attempt 1, 2
        ' or 3 snapped the tile. The matching trd and trh flags mark the second and third edges
        ' found for that attempt, and later code reads them to choose which rows to fill and
        ' whether to count the drop.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Edge values of this tile, each paired with the value of the neighbouring edge it
        ' touches: g (1) with a neighbour's d, d (5) with a neighbour's g, and h (8) with a
        ' neighbour's b.
        chiffre1g = 1
        chiffre1d = 5
        chiffre1h = 8
        ' Attempt 1: look for a placed tile whose right side this tile was dropped against. Only
        ' odd-numbered tiles (suffix 1, 3 or 5) in 61 rows are candidates. Each of the 183 names
        ' is matched by scanning every control in Panel1, so the cost grows with the panel's
        ' control count.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled candidate counts as already placed. The drop is considered
                        ' only while this tile's Top is above socle1.Top minus one tile height, so
                        ' a release lower down never snaps here.
                        If ctrl.Enabled = False And triangle55_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from character 9 strips the eight-letter prefix "triangle", so
                            ' triangle12_3 gives the key coul12_3d. couleur_triangle takes no
                            ' arguments and couleur is read right after it, so the key has to be
                            ' set before the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' Tolerance window of 10 pixels each way around the slot 30 pixels to
                            ' the right of the candidate. Example: a candidate at Left 100, Top
                            ' 200 and a drop at Left 135, Top 195 give differences of 5 and -5, so
                            ' the tile snaps to Left 130, Top 200. A drop at Left 145 gives a
                            ' difference of 15 and is ignored.
                            If triangle55_6.Top - ctrl.Top <= 10 And triangle55_6.Top - ctrl.Top >= -10 And triangle55_6.Left - (ctrl.Left + 30) <= 10 And triangle55_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' A candidate's d edge accepts colour codes 1 to 4. Any other code
                                ' rejects the drop and ends the handler, even if a later candidate
                                ' would have matched.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage also reads its key from chiffre and leaves the
                                    ' value in chiffred. That value is copied into chiffre2d
                                    ' before the next chiffrage call overwrites it.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping aligns the tile exactly, which the neighbour checks
                                    ' below need because they compare positions with = and no
                                    ' tolerance. Disabling the tile marks it as placed for the
                                    ' checks run by other tiles.
                                    triangle55_6.Top = ctrl.Top
                                    triangle55_6.Left = ctrl.Left + 30
                                    triangle55_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejected drop: the tile returns to triangle55_1's position
                                    ' and the handler stops, so no exercise is shown and the
                                    ' counter is unchanged.
                                    triangle55_6.Top = triangle55_1.Top
                                    triangle55_6.Left = triangle55_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second edge for attempt 1: an odd tile exactly 30 pixels to the right at the same Top
        ' touches this tile's d edge with its own g edge. This runs after the snap because it
        ' compares against the snapped position.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle55_6.Left + 30 = ctrl2.Left And triangle55_6.Top = ctrl2.Top Then
                                    ' A g edge accepts only codes 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The snap disabled the tile, so a rejection here also
                                        ' enables it again before sending it back. Otherwise it
                                        ' would stay marked as placed while sitting at its home
                                        ' position.
                                        triangle55_6.Top = triangle55_1.Top
                                        triangle55_6.Left = triangle55_1.Left
                                        triangle55_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third edge for attempt 1: an odd tile exactly 53 pixels higher at the same Left. Its b
        ' edge meets this tile's h edge, and only codes 3 or 4 are accepted.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                If triangle55_6.Top - 53 = ctrl3.Top And triangle55_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' Same rejection as for the second edge: the tile is moved
                                        ' back and enabled again because the snap had disabled it.
                                        triangle55_6.Top = triangle55_1.Top
                                        triangle55_6.Left = triangle55_1.Left
                                        triangle55_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Collision check against even-numbered tiles (suffix 2, 4 or 6). If a placed one already
        ' sits at exactly this position, the drop is refused. The name test skips triangle55_6
        ' itself, which is disabled after a snap and would otherwise always match. This check also
        ' runs when attempt 1 did not snap, and then it compares the raw drop position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle55_6.Top = ctrl4.Top And triangle55_6.Left = ctrl4.Left And ctrl4.Name <> "triangle55_6" Then
                                ' Enabled is restored because the snap above may have disabled the
                                ' tile.
                                triangle55_6.Enabled = True
                                triangle55_6.Top = triangle55_1.Top
                                triangle55_6.Left = triangle55_1.Left
                                triangle55_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Attempt 1 succeeded: open a new calculseul form and fill up to three rows, one for each
        ' edge found. Show is called first, and the fields are then set on the open form.
        If trg1 = 1 Then
            calculseul1 = New calculseul
            calculseul1.Show()
            ' operation selects the sign. With 1 (+), the neighbour's value is written first. With
            ' 2 (-) and 4 (:), the value that compares larger is written first. With 3 (x), the
            ' order is random. Example with chiffre2d = 3 and chiffre1g = 1: operation 2 writes 3
            ' - 1.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' When the two values are equal, the else branch writes this tile's own value
                ' first.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator from the system timer before each draw.
                Randomize()
                ' Int(2 * Rnd() + 1) yields 1 or 2, because Rnd returns values from 0 up to but
                ' not including 1. Example: Rnd = 0.7 gives Int(2.4) = 2, so this tile's value is
                ' written first.
                mul = Int((2 - 1 + 1) * Rnd() + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same ordering as subtraction. Example: chiffre2d = 4 and
                ' chiffre1g = 1 write 4 : 1.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' Second row: the right neighbour's g value paired with this tile's d value (5), under
            ' the same rules for each operation.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)

                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"
                End If
            End If
            ' Third row: the upper neighbour's b value paired with this tile's h value (8).
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If
            ' A row whose edge was not found is filled with / and its result box is disabled, so
            ' only touching edges need an answer. When neither extra row exists, the total box is
            ' disabled as well.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of an active row is set to
            ' nombrechiffre followed by x. The first row is always active, and the others only
            ' when their edge exists.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Attempt 2, reached only when attempt 1 did not snap: look for a placed odd tile whose
        ' left side this tile was dropped against, using that tile's g edge.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same rules as in attempt 1: only disabled candidates count, and only
                            ' drops above socle1.Top minus one tile height are considered.
                            If ctrl.Enabled = False And triangle55_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Same 10-pixel window, now around the slot 30 pixels to the left
                                ' of the candidate. Example: a candidate at Left 100 and a drop at
                                ' Left 75 give 75 - 70 = 5, so the tile snaps to Left 70.
                                If triangle55_6.Top - ctrl.Top <= 10 And triangle55_6.Top - ctrl.Top >= -10 And triangle55_6.Left - (ctrl.Left - 30) <= 10 And triangle55_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The candidate's g edge must carry code 2 or 4. Otherwise the
                                    ' tile goes home and the handler ends.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle55_6.Top = ctrl.Top
                                        triangle55_6.Left = ctrl.Left - 30
                                        triangle55_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set here only; this handler never reads or
                                        ' clears it.
                                        gauche = 1
                                    Else
                                        triangle55_6.Top = triangle55_1.Top
                                        triangle55_6.Left = triangle55_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second edge for attempt 2: an odd tile exactly 30 pixels to the left at the same
            ' Top. Its d edge, which accepts codes 1 to 4, meets this tile's g edge.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle55_6.Left - 30 = ctrl2.Left And triangle55_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' The snap disabled the tile, so a rejection enables
                                            ' it again before sending it home.
                                            triangle55_6.Top = triangle55_1.Top
                                            triangle55_6.Left = triangle55_1.Left
                                            triangle55_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Third edge for attempt 2 uses the same test as attempt 1: a tile exactly 53 pixels
            ' above whose b edge carries code 3 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle55_6.Top - 53 = ctrl3.Top And triangle55_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle55_6.Top = triangle55_1.Top
                                            triangle55_6.Left = triangle55_1.Left
                                            triangle55_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same even-tile collision check, now at the position left by attempt 2.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle55_6.Top = ctrl4.Top And triangle55_6.Left = ctrl4.Left And ctrl4.Name <> "triangle55_6" Then
                                    triangle55_6.Enabled = True
                                    triangle55_6.Top = triangle55_1.Top
                                    triangle55_6.Left = triangle55_1.Left
                                    triangle55_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Exercise for attempt 2. The rows pair chiffre2g with chiffre1d (5), chiffre3d with
            ' chiffre1g (1), and chiffre4b with chiffre1h (8), under the same rules for each
            ' operation.
            If trg2 = 1 Then
                calculseul2 = New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 2 and chiffre1d = 5 fail this test, so the row is
                    ' written as 5 - 2.
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)

                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If
                ' Second row of attempt 2: the left neighbour's d value against this tile's g
                ' value 1.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)

                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"
                    End If
                End If
                ' Third row of attempt 2: the upper neighbour's b value against this tile's h
                ' value 8.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If

                ' Rows with no matching edge get / placeholders and disabled result boxes, as for
                ' attempt 1.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                ' Operand labels get nombrechiffre followed by x only for the rows in use.
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Attempt 3, only when neither side placement snapped: look for a placed odd tile directly
        ' above, using its b edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle55_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' Window of 10 pixels around the slot 53 pixels below the
                                ' candidate, at the same Left. Example: a candidate at Top 200 and
                                ' a drop at Top 250 give 250 - 200 - 53 = -3, so the tile snaps to
                                ' Top 253.
                                If triangle55_6.Top - ctrl.Top - 53 <= 10 And triangle55_6.Top - ctrl.Top - 53 >= -10 And triangle55_6.Left - ctrl.Left <= 10 And triangle55_6.Left - ctrl.Left >= -10 Then
                                    ' A b edge accepts only codes 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle55_6.Top = ctrl.Top + 53
                                        triangle55_6.Left = ctrl.Left
                                        triangle55_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle55_6.Top = triangle55_1.Top
                                        triangle55_6.Left = triangle55_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second edge for attempt 3: a tile exactly 30 pixels to the left whose d edge, with
            ' codes 1 to 4, meets this tile's g edge.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle55_6.Left - 30 = ctrl2.Left And triangle55_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle55_6.Top = triangle55_1.Top
                                            triangle55_6.Left = triangle55_1.Left
                                            triangle55_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Third edge for attempt 3: a tile exactly 30 pixels to the right whose g edge, with
            ' codes 2 or 4, meets this tile's d edge. Here the flag is trh3 even though the edge
            ' is horizontal.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle55_6.Left + 30 = ctrl3.Left And triangle55_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            ' The snap disabled the tile, so a rejection enables
                                            ' it again before returning it home.
                                            triangle55_6.Top = triangle55_1.Top
                                            triangle55_6.Left = triangle55_1.Left
                                            triangle55_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same even-tile collision check, at the position left by attempt 3.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle55_6.Top = ctrl4.Top And triangle55_6.Left = ctrl4.Left And ctrl4.Name <> "triangle55_6" Then
                                    triangle55_6.Enabled = True
                                    triangle55_6.Top = triangle55_1.Top
                                    triangle55_6.Left = triangle55_1.Left
                                    triangle55_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Exercise for attempt 3. The rows pair chiffre2b with chiffre1h (8), chiffre3d with
            ' chiffre1g (1), and chiffre4g with chiffre1d (5).
            If trg3 = 1 Then
                calculseul3 = New calculseul
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)

                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = ":"
                End If
                ' Second row of attempt 3: the left neighbour's d value against this tile's g
                ' value 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)

                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = ":"
                    End If
                End If
                ' Third row of attempt 3: the right neighbour's g value against this tile's d
                ' value 5.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are filled with / and their result boxes disabled; the total is
                ' disabled when both extra rows are missing.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                ' Operand labels get nombrechiffre followed by x only for the rows in use.
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' No attempt snapped, so the tile returns to triangle55_1's position. It was never
        ' disabled in this case, so it can still be dragged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle55_6.Top = triangle55_1.Top
            triangle55_6.Left = triangle55_1.Left
        End If


        ' At most one attempt can succeed, so each accepted drop adds exactly 1 to
        ' compteurtriangle, which is then shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
