' Handles the release of the draggable piece triangle40_2 on jeua3's Panel1. It tries to snap the
' piece against a triangle already placed on the board, checks each touching edge with
' couleur_triangle, reads the facing numbers with chiffrage, and opens a calculseul form with one
' to three sums built from those pairs. Three placements are tried in turn: 30 px right of a
' placed triangle, 30 px left of one, then 53 px below one, and each is followed by scans for the
' piece's other two neighbours. A placed piece is marked by Enabled = False, which every scan
' tests. couleur_triangle and chiffrage exchange data only through shared fields (couleur1 to
' couleur, chiffre to chiffred, chiffreg or chiffreb), so each call must come right after its
' input field is set.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' e.button is 1 for the left button and 2 for the right one. Any other button skips the swap
    ''' below and still runs the drop tests, but leaves _mouseDown as it was.
    ''' </summary>
    Private Sub triangle40_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle40_2.MouseUpEvent


        ' The right button swaps this piece for triangle40_3 and brings that one to the front. The
        ' drop tests below do not run for triangle40_2.
        If e.button = 2 Then
            triangle40_2.Visible = False
            triangle40_3.Visible = True
            triangle40_3.BringToFront()
            Exit Sub

        End If


        If e.button = 1 Then
            ' Only a left-button release ends the drag state kept in _mouseDown.
            _mouseDown = False
        End If
        ' The nine flags are fields, not locals, so they are cleared on every release and a match
        ' from an earlier drop never carries over. trg1..trg3 record which of the three placements
        ' succeeded, trd* and trh* record which extra neighbours were found for that placement.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' These are this piece's own three edge numbers. The pairings below read chiffre1g,
        ' chiffre1d and chiffre1h as the values that face a neighbour's edge.
        chiffre1g = 8
        chiffre1d = 7
        chiffre1h = 8

        'chiffre 1 triangle gauche

        For a = 1 To 61
            ' Only names ending in _1, _3 or _5 are searched as neighbours: 61 × 3 = 183 names.
            ' Each name is found by walking all of Panel1.Controls, so a triangle outside Panel1
            ' is never matched.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a placed triangle. The height guard only
                        ' lets a drop match when the piece's top is at least one triangle1_1
                        ' height above socle1's top. Lower drops match nothing and end up sent
                        ' back at the bottom of the handler.
                        If ctrl.Enabled = False And triangle40_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid$ from position 9 drops the 8 letters of "triangle", and the
                            ' length 12 just takes the rest. For "triangle12_3" this gives "12_3",
                            ' so couleur1 becomes "coul12_3d".
                            couleur1 = "coul" & Mid$(triangle, 9, 12) & "d"
                            ' couleur_triangle works from couleur1 and the code then reads its
                            ' answer from couleur, so couleur1 has to be set first.
                            couleur_triangle()
                            ' The drop only needs to land within 10 px of the slot 30 px right of
                            ' ctrl. With ctrl at Left 100, Top 200, a drop at Left 137, Top 195
                            ' gives 137 − 130 = 7 and 195 − 200 = −5, so it matches.
                            If triangle40_2.Top - ctrl.Top <= 10 And triangle40_2.Top - ctrl.Top >= -10 And triangle40_2.Left - (ctrl.Left + 30) <= 10 And triangle40_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' For the placed triangle's "d" edge only couleur 2 or 4 are
                                ' accepted. Any other value rejects the drop outright.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid$(triangle, 9, 12) & "d"
                                    ' chiffrage reads chiffre, and its result is taken from
                                    ' chiffred, copied at once into chiffre2d for the first
                                    ' exercise row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is snapped to the exact slot. The neighbour scans
                                    ' below can therefore compare positions with plain equality
                                    ' instead of a tolerance.
                                    triangle40_2.Top = ctrl.Top
                                    triangle40_2.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed for later scans. The
                                    ' loops go on without Exit For, so any later control in this
                                    ' scan that also matches can snap it again.
                                    triangle40_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour sends the piece back to triangle40_1's
                                    ' position. Exit Sub then skips the exercise form and the
                                    ' counter.
                                    triangle40_2.Top = triangle40_1.Top
                                    triangle40_2.Left = triangle40_1.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        '2

        If trg1 = 1 Then
            ' The other side is searched only once the piece has snapped. The wanted triangle sits
            ' exactly 30 px to its right, touching the piece's "d" side with its own "g" edge.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid$(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle40_2.Left + 30 = ctrl2.Left And triangle40_2.Top = ctrl2.Top Then
                                    ' A "g" edge is accepted for couleur 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is later paired with chiffre1d in the second
                                        ' exercise row.
                                        chiffre3g = chiffreg

                                        ' trd1 tells the form code below to fill row two instead
                                        ' of blanking it.
                                        trd1 = 1
                                    Else
                                        ' The piece was disabled when it snapped, so a rejection
                                        ' here must enable it again as well as move it back.
                                        ' Otherwise it would stay marked as placed.
                                        triangle40_2.Top = triangle40_1.Top
                                        triangle40_2.Left = triangle40_1.Left
                                        triangle40_2.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '3
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid$(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' The third neighbour sits exactly 53 px above at the same Left.
                                ' Its "b" edge is checked against colours 1 or 4.
                                If triangle40_2.Top - 53 = ctrl3.Top And triangle40_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is later paired with chiffre1h in the third
                                        ' exercise row.
                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else
                                        triangle40_2.Top = triangle40_1.Top
                                        triangle40_2.Left = triangle40_1.Left
                                        triangle40_2.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'destination
        '1

        For h = 1 To 61
            ' Here the even-suffixed names (_2, _4, _6) are checked, and triangle40_2 is one of
            ' them. This test rejects a snap onto a spot already held by another placed even
            ' triangle.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle40_2 is disabled after
                            ' snapping and always has its own Top and Left. Without it every
                            ' successful snap would bounce back.
                            If triangle40_2.Top = ctrl4.Top And triangle40_2.Left = ctrl4.Left And ctrl4.Name <> "triangle40_2" Then
                                triangle40_2.Enabled = True
                                triangle40_2.Top = triangle40_1.Top
                                triangle40_2.Left = triangle40_1.Left
                                triangle40_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'trg1
        If trg1 = 1 Then
            ' calculseul is opened with Show, which does not block. Its fields are filled right
            ' after it appears, and this handler then carries on to the counter.
            Dim tirage As New calculseul()
            tirage.Show()
            ' operation picks the sum type for every row. 1 keeps this piece's number second, 2
            ' and 4 put the larger value first, and 3 orders the pair at random. Any other value
            ' leaves row one untouched here.
            If operation = 1 Then
                tirage.chiffre1.Text = chiffre2d
                tirage.chiffre2.Text = chiffre1g
                tirage.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Putting the larger value first keeps the difference from going negative. For
                ' example, chiffre2d 5 against chiffre1g 8 fails the > test, so the form shows 8 −
                ' 5.
                If chiffre2d > chiffre1g Then
                    tirage.chiffre1.Text = chiffre2d
                    tirage.chiffre2.Text = chiffre1g
                Else
                    tirage.chiffre1.Text = chiffre1g
                    tirage.chiffre2.Text = chiffre2d
                End If

                tirage.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' Rnd is in [0, 1), so 2 * Rnd() + 1 is in [1, 3) and Int gives 1 or 2. A Rnd of
                ' 0.7 gives 2.4, which becomes 2, so the two values swap.
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then
                    tirage.chiffre1.Text = chiffre2d
                    tirage.chiffre2.Text = chiffre1g
                Else
                    tirage.chiffre1.Text = chiffre1g
                    tirage.chiffre2.Text = chiffre2d
                End If

                tirage.signe1.Text = "x"

            ElseIf operation = 4 Then


                ' Division puts the larger value first too. Equal values take the Else branch,
                ' which shows the same number twice either way.
                If chiffre2d > chiffre1g Then
                    tirage.chiffre1.Text = chiffre2d
                    tirage.chiffre2.Text = chiffre1g
                Else
                    tirage.chiffre1.Text = chiffre1g
                    tirage.chiffre2.Text = chiffre2d
                End If

                tirage.signe1.Text = ":"
            End If
            ' Row two pairs the right-hand neighbour's chiffre3g with this piece's chiffre1d,
            ' using the same four operation rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then

                    tirage.chiffre3.Text = chiffre3g
                    tirage.chiffre4.Text = chiffre1d
                    tirage.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        tirage.chiffre3.Text = chiffre3g
                        tirage.chiffre4.Text = chiffre1d
                    Else
                        tirage.chiffre3.Text = chiffre1d
                        tirage.chiffre4.Text = chiffre3g
                    End If

                    tirage.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        tirage.chiffre3.Text = chiffre3g
                        tirage.chiffre4.Text = chiffre1d
                    Else
                        tirage.chiffre3.Text = chiffre1d
                        tirage.chiffre4.Text = chiffre3g
                    End If

                    tirage.signe2.Text = "x"

                ElseIf operation = 4 Then


                    If chiffre3g > chiffre1d Then
                        tirage.chiffre3.Text = chiffre3g
                        tirage.chiffre4.Text = chiffre1d
                    Else
                        tirage.chiffre3.Text = chiffre1d
                        tirage.chiffre4.Text = chiffre3g
                    End If

                    tirage.signe2.Text = ":"

                End If
            End If
            ' Row three pairs the upper neighbour's chiffre4b with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then

                    tirage.chiffre5.Text = chiffre4b
                    tirage.chiffre6.Text = chiffre1h
                    tirage.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        tirage.chiffre5.Text = chiffre4b
                        tirage.chiffre6.Text = chiffre1h
                    Else
                        tirage.chiffre5.Text = chiffre1h
                        tirage.chiffre6.Text = chiffre4b
                    End If

                    tirage.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        tirage.chiffre5.Text = chiffre4b
                        tirage.chiffre6.Text = chiffre1h

                    Else
                        tirage.chiffre5.Text = chiffre1h
                        tirage.chiffre6.Text = chiffre4b

                    End If

                    tirage.signe3.Text = "x"

                ElseIf operation = 4 Then


                    If chiffre4b > chiffre1h Then

                        tirage.chiffre5.Text = chiffre4b
                        tirage.chiffre6.Text = chiffre1h
                    Else
                        tirage.chiffre5.Text = chiffre1h
                        tirage.chiffre6.Text = chiffre4b
                    End If

                    tirage.signe3.Text = ":"

                End If
            End If

            ' A row with no neighbour shows "/" and its answer box is disabled, so only rows with
            ' real pairs can be answered.
            If trd1 = 0 Then
                tirage.chiffre3.Text = "/"
                tirage.chiffre4.Text = "/"
                tirage.resultat2.Text = "/"
                tirage.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                tirage.chiffre5.Text = "/"
                tirage.chiffre6.Text = "/"
                tirage.resultat3.Text = "/"
                tirage.resultat3.Enabled = False
            End If

            ' The total is disabled only when row one is the sole exercise.
            If trd1 = 0 And trh1 = 0 Then
                tirage.total.Text = "/"
                tirage.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each filled row gets labels made of nombrechiffre and "
            ' x". For example, nombrechiffre 3 gives "3 x". Blanked rows keep their labels.
            If chiffremultiple = 1 Then
                tirage.m1.Text = nombrechiffre & " x"
                tirage.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    tirage.m3.Text = nombrechiffre & " x"
                    tirage.m4.Text = nombrechiffre & " x"

                End If

                If trh1 = 1 Then
                    tirage.m5.Text = nombrechiffre & " x"
                    tirage.m6.Text = nombrechiffre & " x"

                End If

            End If

        End If


        ' The second placement runs only when the first found no slot. Here the piece goes 30 px
        ' to the left of a placed triangle, so that triangle's "g" edge faces this piece's "d"
        ' side.
        If trg1 = 0 Then


            'chiffre 1 triangle gauche

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle40_2.Top < socle1.Top - triangle1_1.Height Then
                                ' This uses the same Mid$ name building as the first placement,
                                ' but with the "g" suffix. For "triangle5_1" the name is
                                ' "coul5_1g".
                                couleur1 = "coul" & Mid$(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The tolerance box is now centred on ctrl.Left − 30. With ctrl at
                                ' Left 100, a drop anywhere from Left 60 to 80 within 10 px of
                                ' ctrl.Top matches.
                                If triangle40_2.Top - ctrl.Top <= 10 And triangle40_2.Top - ctrl.Top >= -10 And triangle40_2.Left - (ctrl.Left - 30) <= 10 And triangle40_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle40_2.Top = ctrl.Top
                                        triangle40_2.Left = ctrl.Left - 30
                                        triangle40_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path. The other
                                        ' placements leave it untouched.
                                        gauche = 1
                                    Else
                                        triangle40_2.Top = triangle40_1.Top
                                        triangle40_2.Left = triangle40_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '2

            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The second neighbour is searched exactly 30 px to the left
                                    ' of the snapped piece, on the side away from the first match.
                                    ' Its "d" edge needs couleur 2 or 4.
                                    If triangle40_2.Left - 30 = ctrl2.Left And triangle40_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle40_2.Top = triangle40_1.Top
                                            triangle40_2.Left = triangle40_1.Left
                                            triangle40_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '3
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' The upper neighbour test is the same as in the first
                                    ' placement: 53 px above, same Left, "b" edge coloured 1 or 4.
                                    If triangle40_2.Top - 53 = ctrl3.Top And triangle40_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else
                                            triangle40_2.Top = triangle40_1.Top
                                            triangle40_2.Left = triangle40_1.Left
                                            triangle40_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'destination
            '1

            For h = 1 To 61
                ' This is the same occupancy check as before, repeated because this placement
                ' snapped the piece to a new spot.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle40_2.Top = ctrl4.Top And triangle40_2.Left = ctrl4.Left And ctrl4.Name <> "triangle40_2" Then
                                    triangle40_2.Enabled = True
                                    triangle40_2.Top = triangle40_1.Top
                                    triangle40_2.Left = triangle40_1.Left
                                    triangle40_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The rows here pair chiffre2g with chiffre1d, chiffre3d with chiffre1g, and chiffre4b
            ' with chiffre1h. Each uses the same operation rules and blanking as the first form.
            If trg2 = 1 Then
                Dim tirage As New calculseul()
                tirage.Show()
                If operation = 1 Then
                    tirage.chiffre1.Text = chiffre2g
                    tirage.chiffre2.Text = chiffre1d
                    tirage.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        tirage.chiffre1.Text = chiffre2g
                        tirage.chiffre2.Text = chiffre1d
                    Else
                        tirage.chiffre1.Text = chiffre1d
                        tirage.chiffre2.Text = chiffre2g
                    End If

                    tirage.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        tirage.chiffre1.Text = chiffre2g
                        tirage.chiffre2.Text = chiffre1d
                    Else
                        tirage.chiffre1.Text = chiffre1d
                        tirage.chiffre2.Text = chiffre2g
                    End If

                    tirage.signe1.Text = "x"

                ElseIf operation = 4 Then


                    If chiffre2g > chiffre1d Then
                        tirage.chiffre1.Text = chiffre2g
                        tirage.chiffre2.Text = chiffre1d
                    Else
                        tirage.chiffre1.Text = chiffre1d
                        tirage.chiffre2.Text = chiffre2g
                    End If

                    tirage.signe1.Text = ":"
                End If
                ' Row two appears only if a left-hand neighbour was found in the scan above.
                If trd2 = 1 Then
                    If operation = 1 Then

                        tirage.chiffre3.Text = chiffre3d
                        tirage.chiffre4.Text = chiffre1g
                        tirage.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            tirage.chiffre3.Text = chiffre3d
                            tirage.chiffre4.Text = chiffre1g
                        Else
                            tirage.chiffre3.Text = chiffre1g
                            tirage.chiffre4.Text = chiffre3d
                        End If

                        tirage.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            tirage.chiffre3.Text = chiffre3d
                            tirage.chiffre4.Text = chiffre1g
                        Else
                            tirage.chiffre3.Text = chiffre1g
                            tirage.chiffre4.Text = chiffre3d
                        End If

                        tirage.signe2.Text = "x"

                    ElseIf operation = 4 Then


                        If chiffre3d > chiffre1g Then
                            tirage.chiffre3.Text = chiffre3d
                            tirage.chiffre4.Text = chiffre1g
                        Else
                            tirage.chiffre3.Text = chiffre1g
                            tirage.chiffre4.Text = chiffre3d
                        End If

                        tirage.signe2.Text = ":"

                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then

                        tirage.chiffre5.Text = chiffre4b
                        tirage.chiffre6.Text = chiffre1h
                        tirage.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            tirage.chiffre5.Text = chiffre4b
                            tirage.chiffre6.Text = chiffre1h
                        Else
                            tirage.chiffre5.Text = chiffre1h
                            tirage.chiffre6.Text = chiffre4b
                        End If

                        tirage.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            tirage.chiffre5.Text = chiffre4b
                            tirage.chiffre6.Text = chiffre1h

                        Else
                            tirage.chiffre5.Text = chiffre1h
                            tirage.chiffre6.Text = chiffre4b

                        End If

                        tirage.signe3.Text = "x"

                    ElseIf operation = 4 Then


                        If chiffre4b > chiffre1h Then

                            tirage.chiffre5.Text = chiffre4b
                            tirage.chiffre6.Text = chiffre1h
                        Else
                            tirage.chiffre5.Text = chiffre1h
                            tirage.chiffre6.Text = chiffre4b
                        End If

                        tirage.signe3.Text = ":"

                    End If
                End If

                ' As before, an absent second or third neighbour blanks its row and disables its
                ' answer box.
                If trd2 = 0 Then
                    tirage.chiffre3.Text = "/"
                    tirage.chiffre4.Text = "/"
                    tirage.resultat2.Text = "/"
                    tirage.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    tirage.chiffre5.Text = "/"
                    tirage.chiffre6.Text = "/"
                    tirage.resultat3.Text = "/"
                    tirage.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    tirage.total.Text = "/"
                    tirage.total.Enabled = False
                End If


                If chiffremultiple = 1 Then
                    tirage.m1.Text = nombrechiffre & " x"
                    tirage.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        tirage.m3.Text = nombrechiffre & " x"
                        tirage.m4.Text = nombrechiffre & " x"

                    End If

                    If trh2 = 1 Then
                        tirage.m5.Text = nombrechiffre & " x"
                        tirage.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If
        End If

        ' The third placement runs only if both side placements failed. Here the piece goes 53 px
        ' below a placed triangle whose "b" edge faces this piece's "h" number.
        If trg1 = 0 And trg2 = 0 Then


            'chiffre 1 triangle gauche

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle40_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid$(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The 53 px offset is taken out before the ±10 test. With ctrl at
                                ' Top 200, a drop whose Top is between 243 and 263 and whose Left
                                ' is within 10 px of ctrl.Left matches.
                                If triangle40_2.Top - ctrl.Top - 53 <= 10 And triangle40_2.Top - ctrl.Top - 53 >= -10 And (triangle40_2.Left - ctrl.Left <= 10 And triangle40_2.Left - ctrl.Left >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snap puts the piece exactly 53 px below ctrl, so the
                                        ' side scans can again use exact equality.
                                        triangle40_2.Top = ctrl.Top + 53
                                        triangle40_2.Left = ctrl.Left
                                        triangle40_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle40_2.Top = triangle40_1.Top
                                        triangle40_2.Left = triangle40_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '2

            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The left neighbour must sit exactly 30 px to the left at the
                                    ' same Top, with its "d" edge coloured 2 or 4. It feeds row
                                    ' two.
                                    If triangle40_2.Left - 30 = ctrl2.Left And triangle40_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle40_2.Top = triangle40_1.Top
                                            triangle40_2.Left = triangle40_1.Left
                                            triangle40_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '3
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The right neighbour must sit exactly 30 px to the right,
                                    ' with its "g" edge coloured 3 or 4. It fills trh3, so it
                                    ' supplies row three, not row two.
                                    If triangle40_2.Left + 30 = ctrl3.Left And triangle40_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg

                                            trh3 = 1
                                        Else
                                            triangle40_2.Top = triangle40_1.Top
                                            triangle40_2.Left = triangle40_1.Left
                                            triangle40_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'destination
            '1

            For h = 1 To 61
                ' This occupancy check guards the below-placement in the same way, exiting before
                ' any form opens.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle40_2.Top = ctrl4.Top And triangle40_2.Left = ctrl4.Left And ctrl4.Name <> "triangle40_2" Then
                                    triangle40_2.Enabled = True
                                    triangle40_2.Top = triangle40_1.Top
                                    triangle40_2.Left = triangle40_1.Left
                                    triangle40_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The rows here pair chiffre2b with chiffre1h, chiffre3d with chiffre1g, and chiffre4g
            ' with chiffre1d.
            If trg3 = 1 Then
                Dim tirage As New calculseul()
                tirage.Show()
                If operation = 1 Then
                    tirage.chiffre1.Text = chiffre2b
                    tirage.chiffre2.Text = chiffre1h
                    tirage.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        tirage.chiffre1.Text = chiffre2b
                        tirage.chiffre2.Text = chiffre1h
                    Else
                        tirage.chiffre1.Text = chiffre1h
                        tirage.chiffre2.Text = chiffre2b
                    End If

                    tirage.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        tirage.chiffre1.Text = chiffre2b
                        tirage.chiffre2.Text = chiffre1h
                    Else
                        tirage.chiffre1.Text = chiffre1h
                        tirage.chiffre2.Text = chiffre2b
                    End If

                    tirage.signe1.Text = "x"

                ElseIf operation = 4 Then


                    If chiffre2b > chiffre1h Then
                        tirage.chiffre1.Text = chiffre2b
                        tirage.chiffre2.Text = chiffre1h
                    Else
                        tirage.chiffre1.Text = chiffre1h
                        tirage.chiffre2.Text = chiffre2b
                    End If

                    tirage.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then

                        tirage.chiffre3.Text = chiffre3d
                        tirage.chiffre4.Text = chiffre1g
                        tirage.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            tirage.chiffre3.Text = chiffre3d
                            tirage.chiffre4.Text = chiffre1g
                        Else
                            tirage.chiffre3.Text = chiffre1g
                            tirage.chiffre4.Text = chiffre3d
                        End If

                        tirage.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            tirage.chiffre3.Text = chiffre3d
                            tirage.chiffre4.Text = chiffre1g
                        Else
                            tirage.chiffre3.Text = chiffre1g
                            tirage.chiffre4.Text = chiffre3d
                        End If

                        tirage.signe2.Text = "x"

                    ElseIf operation = 4 Then


                        If chiffre3d > chiffre1g Then
                            tirage.chiffre3.Text = chiffre3d
                            tirage.chiffre4.Text = chiffre1g
                        Else
                            tirage.chiffre3.Text = chiffre1g
                            tirage.chiffre4.Text = chiffre3d
                        End If

                        tirage.signe2.Text = ":"

                    End If
                End If
                ' Row three holds the right-hand neighbour's chiffre4g, filled by the same four
                ' operation rules.
                If trh3 = 1 Then
                    If operation = 1 Then

                        tirage.chiffre5.Text = chiffre4g
                        tirage.chiffre6.Text = chiffre1d
                        tirage.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            tirage.chiffre5.Text = chiffre4g
                            tirage.chiffre6.Text = chiffre1d
                        Else
                            tirage.chiffre5.Text = chiffre1d
                            tirage.chiffre6.Text = chiffre4g
                        End If

                        tirage.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            tirage.chiffre5.Text = chiffre4g
                            tirage.chiffre6.Text = chiffre1d

                        Else
                            tirage.chiffre5.Text = chiffre1d
                            tirage.chiffre6.Text = chiffre4g

                        End If

                        tirage.signe3.Text = "x"

                    ElseIf operation = 4 Then


                        If chiffre4g > chiffre1d Then

                            tirage.chiffre5.Text = chiffre4g
                            tirage.chiffre6.Text = chiffre1d
                        Else
                            tirage.chiffre5.Text = chiffre1d
                            tirage.chiffre6.Text = chiffre4g
                        End If

                        tirage.signe3.Text = ":"

                    End If
                End If

                ' Rows without a neighbour are blanked, and the total is disabled when only row
                ' one remains.
                If trd3 = 0 Then
                    tirage.chiffre3.Text = "/"
                    tirage.chiffre4.Text = "/"
                    tirage.resultat2.Text = "/"
                    tirage.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    tirage.chiffre5.Text = "/"
                    tirage.chiffre6.Text = "/"
                    tirage.resultat3.Text = "/"
                    tirage.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    tirage.total.Text = "/"
                    tirage.total.Enabled = False
                End If


                ' The multiplier labels follow the same rule: rows one and two of the labels
                ' always, the rest only for rows that were filled.
                If chiffremultiple = 1 Then
                    tirage.m1.Text = nombrechiffre & " x"
                    tirage.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        tirage.m3.Text = nombrechiffre & " x"
                        tirage.m4.Text = nombrechiffre & " x"

                    End If

                    If trh3 = 1 Then
                        tirage.m5.Text = nombrechiffre & " x"
                        tirage.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If
        End If

        ' If no placement matched, including drops stopped by the height guard, the piece goes
        ' back to triangle40_1's position. Its Enabled state is not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle40_2.Top = triangle40_1.Top
            triangle40_2.Left = triangle40_1.Left
        End If

        ' The placed-piece count goes up by one only when the handler gets this far. Any rejection
        ' or occupied spot has already left through Exit Sub, so failed drops are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
