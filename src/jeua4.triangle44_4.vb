' Handles the mouse release of the triangle44_4 tile: it tries to snap the tile beside a tile
' already placed in Panel1 and, when it fits, opens a calculseul window whose rows are arithmetic
' exercises built from the numbers on the touching sides. Placed tiles are recognised by Enabled =
' False and are found by scanning control names from triangle1_1 to triangle61_6. Side colours and
' numbers come through shared fields: couleur1 is set before couleur_triangle and couleur is read
' after it, and chiffre is set before chiffrage and chiffred, chiffreg or chiffreb are read after
' it. Three placements are tried in a fixed order: 30 px right of a tile's d side, 30 px left of
' its g side, then 53 px below its b side. Only the first placement that snaps is used, and the
' other neighbours of the new position are checked after it. A colour mismatch or an overlap sends
' the tile back to triangle44_1's position and ends the handler, while a successful placement adds
' 1 to compteurtriangle.
Partial Public Class jeua4
    Inherits Form


    ''' <summary>
    ''' Runs on every mouse release over the tile. The placement state for this drop lives in
    ''' form-level flags and chiffre fields, so it is rebuilt from scratch each time. Every
    ''' rejection returns early through Exit Sub, so the handler reaches the counter update at the
    ''' end only when no check failed.
    ''' </summary>
    Private Sub triangle44_4_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle44_4.MouseUpEvent
        ' There is one calculseul window per placement mode (right, left, below). At most one of
        ' them is created in a given release, because each later mode runs only when the earlier
        ' ones did not snap.
        Dim calculseul1 As calculseul
        Dim calculseul2 As calculseul
        Dim calculseul3 As calculseul

        ' Right button swaps this tile for triangle44_5 and brings that one to the front. The
        ' placement logic below does not run for triangle44_4.
        If e.button = 2 Then
            triangle44_4.Visible = False
            triangle44_5.Visible = True
            triangle44_5.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown. A release with any button other than 1 or 2
        ' still goes through the placement checks below without touching it.
        If e.button = 1 Then

            _mouseDown = False

        End If

        ' All nine flags start at 0 on each release. trg1, trg2 and trg3 record which placement
        ' mode snapped, and the matching trd and trh flags record whether a second and third
        ' touching side were found for that mode; the window filling and the final counter read
        ' them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers this tile carries on its g, d and h sides. Each is paired
        ' with the number read from a neighbour's touching side: for example, chiffre1g pairs with
        ' chiffre2d when the tile sits right of a placed tile, and chiffre1h pairs with chiffre4b
        ' for the tile above.
        chiffre1g = 3
        chiffre1d = 2
        chiffre1h = 6

        ' First mode: find a placed tile whose d side the tile can join, with the tile 30 px to
        ' its right. Only the odd second indices 1, 3 and 5 are scanned, so triangle12_1,
        ' triangle12_3 and triangle12_5 are candidates, and likewise for every first index from 1
        ' to 61.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b
                ' Each name is looked up by walking all of Panel1.Controls, so one scan makes 61 x
                ' 3 full passes over the panel.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a placed tile. The tile is considered only
                        ' if it was released higher than socle1.Top minus the height of
                        ' triangle1_1; a lower drop never snaps in any mode and ends up back at
                        ' triangle44_1's position.
                        If ctrl.Enabled = False And triangle44_4.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid(triangle, 9, 12) drops the 8-character prefix "triangle". For
                            ' triangle12_3 it gives "12_3", so couleur1 becomes "coul12_3d", which
                            ' names the d side of that tile.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called after couleur1 is set, and the couleur it
                            ' leaves is the value tested below. The order matters because both are
                            ' shared fields.
                            couleur_triangle()
                            ' This is a snap window of plus or minus 10 px around the point 30 px
                            ' right of the candidate. Example: a candidate at Left 200, Top 100
                            ' and a release at Left 235, Top 95 give 235 − 230 = 5 and 95 − 100 =
                            ' −5, both inside the window, so the tile snaps.
                            If (triangle44_4.Top - ctrl.Top) <= 10 And (triangle44_4.Top - ctrl.Top) >= -10 And (triangle44_4.Left - (ctrl.Left + 30)) <= 10 And (triangle44_4.Left - (ctrl.Left + 30)) >= -10 Then
                                ' Only colours 2 and 4 on a neighbour's d side accept this tile;
                                ' the g-side checks further down accept any colour from 1 to 4.
                                If couleur = 2 Or couleur = 4 Then
                                    ' This follows the same shared-field pattern: chiffre names
                                    ' the side, chiffrage is called, and its chiffred result is
                                    ' copied into chiffre2d before a later call can overwrite it.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The tile now sits exactly at the snap point. The scan does
                                    ' not stop here, so later candidates are compared against this
                                    ' snapped position, and the exact-equality tests in the
                                    ' following scans rely on it.
                                    triangle44_4.Top = ctrl.Top
                                    triangle44_4.Left = ctrl.Left + 30
                                    ' Enabled = 0 converts to False, which is the same marker the
                                    ' scans use for placed tiles.
                                    triangle44_4.Enabled = 0
                                    trg1 = 1
                                Else
                                    ' A colour mismatch inside the snap window sends the tile back
                                    ' to triangle44_1's position and stops the handler. No window
                                    ' opens and the counter is unchanged.
                                    triangle44_4.Top = triangle44_1.Top
                                    triangle44_4.Left = triangle44_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second side for the first mode: a placed tile exactly 30 px further right, joined
        ' through its g side. Exact equality works here because the tile was just snapped onto a
        ' candidate's coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a tile snapped at Left 230, Top 100 matches a placed
                                ' tile at Left 260, Top 100.
                                If (triangle44_4.Left + 30) = ctrl2.Left And triangle44_4.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' Rejection here also sets Enabled back to 1 (True), which
                                        ' undoes the placed marker set by the snap.
                                        triangle44_4.Top = triangle44_1.Top
                                        triangle44_4.Left = triangle44_1.Left
                                        triangle44_4.Enabled = 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third side for the first mode: a placed tile directly above, 53 px higher at the same
        ' Left, joined through its b side. Only colours 1 and 4 accept.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: a tile at Top 100, Left 230 matches a placed tile at
                                ' Top 47, Left 230.
                                If (triangle44_4.Top - 53) = ctrl3.Top And triangle44_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb

                                        trh1 = 1
                                    Else
                                        triangle44_4.Top = triangle44_1.Top
                                        triangle44_4.Left = triangle44_1.Left
                                        triangle44_4.Enabled = 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap check: a disabled tile with an even second index (2, 4 or 6) at exactly the same
        ' Top and Left means the spot is taken. In that case the tile is sent back, re-enabled,
        ' and the handler ends before any window opens. This check runs whether or not the first
        ' mode snapped.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes the tile itself, because triangle44_4 matches
                            ' the scanned pattern (h = 44, i = 4). After snapping it is also
                            ' disabled at exactly its own position, so without the test it would
                            ' always match itself.
                            If triangle44_4.Top = ctrl4.Top And triangle44_4.Left = ctrl4.Left And ctrl4.Name <> "triangle44_4" Then
                                triangle44_4.Enabled = 1
                                triangle44_4.Top = triangle44_1.Top
                                triangle44_4.Left = triangle44_1.Left
                                triangle44_4.Enabled = 1
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' lancement calcul si triangle juste

        If trg1 = 1 Then
            ' Opens the window for the first mode. Its first row always pairs the neighbour's
            ' d-side number chiffre2d with chiffre1g.
            calculseul1 = New calculseul
            calculseul1.Show()
            ' operation picks the sign for every row: 1 is addition, 2 subtraction, 3
            ' multiplication and 4 division. With any other value, the operand and sign boxes of
            ' the found rows are not filled here.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger operand first, as judged by the > comparison.
                ' chiffre2d 5 and chiffre1g 3 give 5 − 3, and chiffre2d 2 gives 3 − 2. Equal
                ' values take the Else branch, which writes the same row either way.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2, which decides at random which operand is written first. Randomize reseeds
                ' from the system timer before each draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands the same way as subtraction, with the larger first.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' The second row is filled only when the right-hand neighbour was found. It pairs that
            ' neighbour's g-side number chiffre3g with this tile's chiffre1d.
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
                    mul = Int((2 * Rnd()) + 1)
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
            ' The third row pairs the number from the tile above (chiffre4b) with chiffre1h, and
            ' is filled only when that neighbour was found.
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
                    mul = Int((2 * Rnd()) + 1)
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

            ' A row with no neighbour shows "/" in both operands and in its result, and the result
            ' box is disabled so nothing can be entered there.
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
            ' The total is blanked only when the first row is the sole exercise; with at least one
            ' extra row it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled operand gets a label of nombrechiffre
            ' followed by " x". The m labels of missing rows are left as they were.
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


        ' Second mode, tried only when the first did not snap: the tile goes 30 px left of a
        ' placed tile and joins that tile's g side.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle44_4.Top < (socle1.Top - triangle1_1.Height) Then
                                ' This uses the same Mid naming as above, but the suffix "g"
                                ' selects the candidate's g side, and any colour from 1 to 4 is
                                ' accepted.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is centred 30 px left of the candidate. Example: a
                                ' candidate at Left 200, Top 100 and a release at Left 165, Top
                                ' 108 give 165 − 170 = −5 and 8, so the tile snaps to Left 170,
                                ' Top 100.
                                If (triangle44_4.Top - ctrl.Top) <= 10 And (triangle44_4.Top - ctrl.Top) >= -10 And (triangle44_4.Left - (ctrl.Left - 30)) <= 10 And (triangle44_4.Left - (ctrl.Left - 30)) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle44_4.Top = ctrl.Top
                                        triangle44_4.Left = ctrl.Left - 30
                                        triangle44_4.Enabled = 0
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, and this handler
                                        ' neither reads nor clears it.
                                        gauche = 1
                                    Else
                                        triangle44_4.Top = triangle44_1.Top
                                        triangle44_4.Left = triangle44_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second side for this mode: a placed tile exactly 30 px further left, joined through
            ' its d side with colour 2 or 4. Its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Example: a tile at Left 170, Top 100 matches a placed tile
                                    ' at Left 140, Top 100.
                                    If (triangle44_4.Left - 30) = ctrl2.Left And triangle44_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle44_4.Top = triangle44_1.Top
                                            triangle44_4.Left = triangle44_1.Left
                                            triangle44_4.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The third side is the tile above, checked exactly as in the first mode and written
            ' to the same chiffre4b field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If (triangle44_4.Top - 53) = ctrl3.Top And triangle44_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else
                                            triangle44_4.Top = triangle44_1.Top
                                            triangle44_4.Left = triangle44_1.Left
                                            triangle44_4.Enabled = 1
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' This is the same overlap check as after the first mode, now run against the position
            ' this mode may have snapped to.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle44_4.Top = ctrl4.Top And triangle44_4.Left = ctrl4.Left And ctrl4.Name <> "triangle44_4" Then
                                    triangle44_4.Enabled = 1
                                    triangle44_4.Top = triangle44_1.Top
                                    triangle44_4.Left = triangle44_1.Left
                                    triangle44_4.Enabled = 1
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' Window for the second mode: row one pairs chiffre2g with chiffre1d, row two pairs
            ' chiffre3d with chiffre1g, and row three pairs chiffre4b with chiffre1h. Each row
            ' follows the same sign and ordering rules as the first window.
            If trg2 = 1 Then
                calculseul2 = New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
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
                    mul = Int((2 * Rnd()) + 1)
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

                ' The left-hand neighbour row is filled only when trd2 was set by the
                ' exact-position scan above.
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
                        mul = Int((2 * Rnd()) + 1)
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Missing rows are blanked and disabled here so the window shows only the sides
                ' that actually touch.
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

                ' The m labels follow the same rule as in the first window: rows two and three get
                ' them only if their neighbour exists.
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

        ' Third mode, tried only when neither horizontal placement snapped: the tile goes directly
        ' below a placed tile, 53 px lower at the same Left, and joins that tile's b side.
        If trg1 = 0 And trg2 = 0 Then


            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle44_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is centred 53 px below the candidate. Example: a
                                ' candidate at Top 47, Left 200 and a release at Top 104, Left 196
                                ' give 104 − 47 − 53 = 4 and −4, so the tile snaps to Top 100,
                                ' Left 200.
                                If (triangle44_4.Top - ctrl.Top - 53) <= 10 And (triangle44_4.Top - ctrl.Top - 53) >= -10 And (triangle44_4.Left - ctrl.Left) <= 10 And (triangle44_4.Left - ctrl.Left) >= -10 Then
                                    ' Only colours 1 and 4 accept on a b side, as in the checks
                                    ' for the tile above in the other modes.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb

                                        triangle44_4.Top = ctrl.Top + 53
                                        triangle44_4.Left = ctrl.Left
                                        triangle44_4.Enabled = 0
                                        trg3 = 1

                                    Else
                                        triangle44_4.Top = triangle44_1.Top
                                        triangle44_4.Left = triangle44_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Once the tile is below, its left neighbour is looked for at Left − 30 on that
            ' neighbour's d side (colour 2 or 4). Its number is stored in chiffre3d and flagged by
            ' trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle44_4.Left - 30) = ctrl2.Left And triangle44_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle44_4.Top = triangle44_1.Top
                                            triangle44_4.Left = triangle44_1.Left
                                            triangle44_4.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The right neighbour is looked for at Left + 30 on its g side. In this mode trh3
            ' marks that right neighbour rather than a tile above, and its number goes to
            ' chiffre4g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle44_4.Left + 30) = ctrl3.Left And triangle44_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg

                                            trh3 = 1

                                        Else
                                            triangle44_4.Top = triangle44_1.Top
                                            triangle44_4.Left = triangle44_1.Left
                                            triangle44_4.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap check for the third mode, run before its window opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle44_4.Top = ctrl4.Top And triangle44_4.Left = ctrl4.Left And ctrl4.Name <> "triangle44_4" Then
                                    triangle44_4.Enabled = 1

                                    triangle44_4.Top = triangle44_1.Top
                                    triangle44_4.Left = triangle44_1.Left
                                    triangle44_4.Enabled = 1
                                    Exit Sub
                                End If

                            End If
                        End If

                    Next
                Next
            Next
            'calcul
            'calcul suite

            If trg3 = 1 Then
                ' Window for the third mode: row one pairs chiffre2b (from the tile above) with
                ' chiffre1h, row two pairs chiffre3d with chiffre1g, and row three pairs chiffre4g
                ' with chiffre1d.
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
                    mul = Int((2 * Rnd()) + 1)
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
                        ' Each row draws its own mul, so in multiplication the operand order can
                        ' differ from row to row within one window.
                        mul = Int((2 * Rnd()) + 1)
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' As in the other windows, the total is disabled only when both side rows are
                ' missing.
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


        ' When no mode snapped, for example after a drop below the socle line or away from every
        ' placed tile, the tile goes back to triangle44_1's position. Its Enabled state is not
        ' changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle44_4.Top = triangle44_1.Top
            triangle44_4.Left = triangle44_1.Left
        End If
        ' The modes exclude each other, so a successful release adds exactly 1 to
        ' compteurtriangle, and the new value is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
