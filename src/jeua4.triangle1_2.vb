' Handles releasing the mouse over the movable piece triangle1_2: a right click swaps it for
' triangle1_3, while any other button tries to snap it against a piece already fixed on Panel1.
' Fixed pieces are found by building names of the form triangleN_M and scanning Panel1.Controls,
' and a disabled control counts as placed. Each touching edge is checked through the shared fields
' couleur1/couleur around couleur_triangle, and its value is read through chiffre and
' chiffreg/chiffred/chiffreb around chiffrage. Three placements are tried in a fixed order (right
' of a piece, left of it, then under it), each only if no earlier one snapped. A clash or colour
' mismatch sends the piece back to triangle1_1's position, and a successful drop opens a
' calculseul window with one to three operations and bumps the counter.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Any button value other than 2 runs the placement logic below, but only button 1 clears
    ''' _mouseDown. Every early Exit Sub skips the window and the counter, so a rejected drop leaves
    ''' compteurtriangle unchanged.
    ''' </summary>
    Private Sub triangle1_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle1_2.MouseUpEvent

        ' The right button hides this piece and shows triangle1_3 on top. The rest of the handler
        ' does not run for triangle1_2.
        If e.button = 2 Then
            triangle1_2.Visible = False
            triangle1_3.Visible = True
            triangle1_3.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then _mouseDown = False
        ' Each placement path N has its own flags: trgN means the piece snapped on that path, and
        ' trdN/trhN mean its second and third edge found a matching neighbour. They are cleared on
        ' every release so a previous drop cannot decide which rows this window shows.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are triangle1_2's own edge values, and each is the second operand of a row. For
        ' example, on the first path row 1 pairs the touched piece's value with 3, row 2 with 6
        ' and row 3 with 5.
        chiffre1g = 3
        chiffre1d = 6
        chiffre1h = 5
        ' First placement, to the right of a fixed piece. Only odd suffixes _1, _3 and _5 are
        ' built, so the name triangle1_2 is never produced here, and each of the 61 × 3 names
        ' costs a full pass over Panel1.Controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' For example, a = 12 and b = 3 build "triangle12_3".
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is a placed piece. The height test only allows
                        ' snapping while the piece's Top is above the base minus one piece height:
                        ' with socle1.Top = 500 and a height of 53, Top must be below 447.
                        If Not (ctrl.Enabled) And triangle1_2.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle", and a
                            ' length past the end just returns the rest, so "triangle12_3" gives
                            ' "12_3" and couleur1 becomes "coul12_3d".
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur is read right after this call, so couleur1 must be set
                            ' first.
                            Call couleur_triangle()
                            ' The target spot is 30 pixels right of the fixed piece, with ±10
                            ' pixels of slack on both axes. For example, with ctrl at Left 100,
                            ' Top 200, a drop at Left 137, Top 195 gives 137 − 130 = 7 and 195 −
                            ' 200 = −5, so it matches.
                            If triangle1_2.Top - ctrl.Top <= 10 And triangle1_2.Top - ctrl.Top >= -10 And triangle1_2.Left - (ctrl.Left + 30) <= 10 And triangle1_2.Left - (ctrl.Left + 30) >= -10 Then

                                ' The fixed piece's "d" edge faces this piece, so codes 1 and 4
                                ' are accepted. Code 4 passes every edge test in this handler.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage reads the key in chiffre, and its chiffred result
                                    ' is copied at once into chiffre2d, the field that row 1 of
                                    ' this path uses.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap makes the position exact, because the neighbour and
                                    ' overlap checks further down compare with strict equality and
                                    ' would miss a position that is a few pixels off.
                                    triangle1_2.Top = ctrl.Top
                                    triangle1_2.Left = ctrl.Left + 30
                                    ' Being disabled is the marker that every scan here uses for a
                                    ' placed piece.
                                    triangle1_2.Enabled = False
                                    ' The scan keeps going after a match: if another fixed piece
                                    ' also lies within range of the new position, it re-snaps the
                                    ' piece and overwrites chiffre2d.
                                    trg1 = 1

                                Else
                                    ' On a colour mismatch the piece returns to triangle1_1's
                                    ' position and the handler quits before any window or counter
                                    ' update.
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

        ' Second edge, checked only after a snap: it looks for a fixed piece exactly 30 pixels to
        ' the right on the same row.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the snap scan, this neighbour scan has no height gate and no
                            ' slack.
                            If Not (ctrl2.Enabled) Then
                                ' The neighbour's "g" edge faces triangle1_2's right side. For
                                ' example, after a snap to Left 130, a piece at Left 160 with the
                                ' same Top is the neighbour.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                Call couleur_triangle()

                                If triangle1_2.Left + 30 = ctrl2.Left And triangle1_2.Top = ctrl2.Top Then

                                    ' Codes 2 and 4 accept a "g" edge, and the value read goes to
                                    ' chiffre3g, which row 2 pairs with chiffre1d.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The snap already disabled the piece, so a mismatch here
                                        ' also re-enables it before sending it back.
                                        triangle1_2.Top = triangle1_1.Top
                                        triangle1_2.Left = triangle1_1.Left
                                        triangle1_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next ctrl2
                Next d
            Next c

        End If

        ' Third edge, again only after a snap: it looks for a fixed piece directly above.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If Not (ctrl3.Enabled) Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                Call couleur_triangle()
                                ' A piece exactly 53 pixels higher at the same Left touches with
                                ' its "b" edge. Its value goes to row 3 against chiffre1h.
                                If triangle1_2.Top - 53 = ctrl3.Top And triangle1_2.Left = ctrl3.Left Then

                                    ' Codes 3 and 4 accept a "b" edge, and the value read goes to
                                    ' chiffre4b for row 3.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' As with the right neighbour, a mismatch re-enables the
                                        ' piece and sends it back.
                                        triangle1_2.Top = triangle1_1.Top
                                        triangle1_2.Left = triangle1_1.Left
                                        triangle1_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If

        ' The overlap check covers fixed pieces with even suffixes _2, _4 and _6 that sit at
        ' exactly the same Top and Left. The name test excludes triangle1_2 itself, which is
        ' even-suffixed and disabled after a snap. This check runs even when the first path did
        ' not snap.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not (ctrl4.Enabled) Then

                            If triangle1_2.Top = ctrl4.Top And triangle1_2.Left = ctrl4.Left And ctrl4.Name <> "triangle1_2" Then
                                ' Enabled is restored so the piece can be dragged again from
                                ' triangle1_1's position.
                                triangle1_2.Enabled = True
                                triangle1_2.Top = triangle1_1.Top
                                triangle1_2.Left = triangle1_1.Left
                                triangle1_2.Enabled = True
                                Exit Sub

                            End If

                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        ' Each successful drop on this path opens a fresh calculseul window and fills it right
        ' after Show.
        If trg1 = 1 Then

            Dim fenetrecalcul As New calculseul
            fenetrecalcul.Show()

            ' Codes 1 to 4 choose +, -, x and :. For any other value, no branch writes row 1's
            ' boxes or sign.
            If operation = 1 Then
                ' For addition, the touched piece's value goes first, followed by this piece's own
                ' g value of 3.
                fenetrecalcul.chiffre1.Text = chiffre2d
                fenetrecalcul.chiffre2.Text = chiffre1g
                fenetrecalcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the value that compares greater goes first, and a tie falls to
                ' Else. For example, chiffre2d = 2 gives "3 - 2".
                If chiffre2d > chiffre1g Then
                    fenetrecalcul.chiffre1.Text = chiffre2d
                    fenetrecalcul.chiffre2.Text = chiffre1g
                Else
                    fenetrecalcul.chiffre1.Text = chiffre1g
                    fenetrecalcul.chiffre2.Text = chiffre2d
                End If
                fenetrecalcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer, and since Rnd lies in [0, 1), Int(2 * Rnd() +
                ' 1) is 1 or 2. For example, Rnd = 0.7 gives Int(2.4) = 2, which puts chiffre1g
                ' first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    fenetrecalcul.chiffre1.Text = chiffre2d
                    fenetrecalcul.chiffre2.Text = chiffre1g
                Else
                    fenetrecalcul.chiffre1.Text = chiffre1g
                    fenetrecalcul.chiffre2.Text = chiffre2d
                End If
                fenetrecalcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same greater-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    fenetrecalcul.chiffre1.Text = chiffre2d
                    fenetrecalcul.chiffre2.Text = chiffre1g
                Else
                    fenetrecalcul.chiffre1.Text = chiffre1g
                    fenetrecalcul.chiffre2.Text = chiffre2d
                End If
                fenetrecalcul.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right neighbour matched, pairing chiffre3g with the
            ' piece's own value 6, using the same per-operation ordering as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    fenetrecalcul.chiffre3.Text = chiffre3g
                    fenetrecalcul.chiffre4.Text = chiffre1d
                    fenetrecalcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        fenetrecalcul.chiffre3.Text = chiffre3g
                        fenetrecalcul.chiffre4.Text = chiffre1d
                    Else
                        fenetrecalcul.chiffre3.Text = chiffre1d
                        fenetrecalcul.chiffre4.Text = chiffre3g
                    End If
                    fenetrecalcul.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetrecalcul.chiffre3.Text = chiffre3g
                        fenetrecalcul.chiffre4.Text = chiffre1d
                    Else
                        fenetrecalcul.chiffre3.Text = chiffre1d
                        fenetrecalcul.chiffre4.Text = chiffre3g
                    End If
                    fenetrecalcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        fenetrecalcul.chiffre3.Text = chiffre3g
                        fenetrecalcul.chiffre4.Text = chiffre1d
                    Else
                        fenetrecalcul.chiffre3.Text = chiffre1d
                        fenetrecalcul.chiffre4.Text = chiffre3g
                    End If
                    fenetrecalcul.signe2.Text = ":"


                End If
            End If
            ' Row 3 is filled only when the piece above matched, pairing chiffre4b with the
            ' piece's own value 5.
            If trh1 = 1 Then
                If operation = 1 Then
                    fenetrecalcul.chiffre5.Text = chiffre4b
                    fenetrecalcul.chiffre6.Text = chiffre1h
                    fenetrecalcul.signe3.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then
                        fenetrecalcul.chiffre5.Text = chiffre4b
                        fenetrecalcul.chiffre6.Text = chiffre1h
                    Else
                        fenetrecalcul.chiffre5.Text = chiffre1h
                        fenetrecalcul.chiffre6.Text = chiffre4b
                    End If
                    fenetrecalcul.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetrecalcul.chiffre5.Text = chiffre4b
                        fenetrecalcul.chiffre6.Text = chiffre1h
                    Else
                        fenetrecalcul.chiffre5.Text = chiffre1h
                        fenetrecalcul.chiffre6.Text = chiffre4b
                    End If
                    fenetrecalcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        fenetrecalcul.chiffre5.Text = chiffre4b
                        fenetrecalcul.chiffre6.Text = chiffre1h
                    Else
                        fenetrecalcul.chiffre5.Text = chiffre1h
                        fenetrecalcul.chiffre6.Text = chiffre4b
                    End If
                    fenetrecalcul.signe3.Text = ":"

                End If
            End If

            ' Rows without a neighbour show "/" and their result box is disabled, so only real
            ' operations take an answer.
            If trd1 = 0 Then
                fenetrecalcul.chiffre3.Text = "/"
                fenetrecalcul.chiffre4.Text = "/"
                fenetrecalcul.resultat2.Text = "/"
                fenetrecalcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                fenetrecalcul.chiffre5.Text = "/"
                fenetrecalcul.chiffre6.Text = "/"
                fenetrecalcul.resultat3.Text = "/"
                fenetrecalcul.resultat3.Enabled = False
            End If
            ' The total is disabled only when row 1 stands alone.
            If trd1 = 0 And trh1 = 0 Then
                fenetrecalcul.total.Text = "/"
                fenetrecalcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the prefix labels show nombrechiffre. Row 1 always gets
            ' them, and rows 2 and 3 only when present.
            If chiffremultiple = 1 Then
                fenetrecalcul.m1.Text = nombrechiffre & " x"
                fenetrecalcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    fenetrecalcul.m3.Text = nombrechiffre & " x"
                    fenetrecalcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    fenetrecalcul.m5.Text = nombrechiffre & " x"
                    fenetrecalcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' Second placement, to the left of a fixed piece. It runs only when the first path found
        ' no piece in range.
        If trg1 = 0 Then


            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not (ctrl.Enabled) And triangle1_2.Top < socle1.Top - triangle1_1.Height Then

                                ' The piece will sit to the left of the fixed one, so the fixed
                                ' piece's "g" edge is tested.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                Call couleur_triangle()
                                ' The target spot is 30 pixels left of the fixed piece, with ±10
                                ' pixels of slack. For example, with ctrl at Left 100, a drop at
                                ' Left 65 gives 65 − 70 = −5, which matches.
                                If triangle1_2.Top - ctrl.Top <= 10 And triangle1_2.Top - ctrl.Top >= -10 And triangle1_2.Left - (ctrl.Left - 30) <= 10 And triangle1_2.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Codes 2 and 4 accept a "g" edge, and the value read goes to
                                    ' chiffre2g, which row 1 pairs with chiffre1d.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle1_2.Top = ctrl.Top
                                        triangle1_2.Left = ctrl.Left - 30
                                        triangle1_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path, and nothing in this
                                        ' handler reads it.
                                        gauche = 1
                                    Else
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

            ' Second edge for this path: a fixed piece exactly 30 pixels further left, whose "d"
            ' edge faces this piece.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not (ctrl2.Enabled) Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()

                                    If triangle1_2.Left - 30 = ctrl2.Left And triangle1_2.Top = ctrl2.Top Then

                                        ' Codes 1 and 4 accept a "d" edge, and the value read goes
                                        ' to chiffre3d, which row 2 pairs with chiffre1g.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A mismatch re-enables the piece, which was disabled
                                            ' by the snap, and sends it back.
                                            triangle1_2.Top = triangle1_1.Top
                                            triangle1_2.Left = triangle1_1.Left
                                            triangle1_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c

            End If

            ' Third edge: the same above-check as the first path, but its match is recorded in
            ' trh2.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If Not (ctrl3.Enabled) Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    Call couleur_triangle()
                                    If triangle1_2.Top - 53 = ctrl3.Top And triangle1_2.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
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
                        Next ctrl3
                    Next g
                Next f
            End If

            ' The overlap check is repeated for the position chosen by this second path.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not (ctrl4.Enabled) Then
                                If triangle1_2.Top = ctrl4.Top And triangle1_2.Left = ctrl4.Left And ctrl4.Name <> "triangle1_2" Then
                                    triangle1_2.Enabled = True
                                    triangle1_2.Top = triangle1_1.Top
                                    triangle1_2.Left = triangle1_1.Left
                                    triangle1_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' This window is built like the first path's, but row 1 uses chiffre2g against 6 and
            ' row 2 uses chiffre3d against 3.
            If trg2 = 1 Then

                Dim fenetrecalcul As New calculseul
                fenetrecalcul.Show()
                ' As on the first path, addition keeps the touched value first and the other
                ' operations order or shuffle the two values.
                If operation = 1 Then
                    fenetrecalcul.chiffre1.Text = chiffre2g
                    fenetrecalcul.chiffre2.Text = chiffre1d
                    fenetrecalcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        fenetrecalcul.chiffre1.Text = chiffre2g
                        fenetrecalcul.chiffre2.Text = chiffre1d
                    Else
                        fenetrecalcul.chiffre1.Text = chiffre1d
                        fenetrecalcul.chiffre2.Text = chiffre2g
                    End If
                    fenetrecalcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetrecalcul.chiffre1.Text = chiffre2g
                        fenetrecalcul.chiffre2.Text = chiffre1d
                    Else
                        fenetrecalcul.chiffre1.Text = chiffre1d
                        fenetrecalcul.chiffre2.Text = chiffre2g
                    End If
                    fenetrecalcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        fenetrecalcul.chiffre1.Text = chiffre2g
                        fenetrecalcul.chiffre2.Text = chiffre1d
                    Else
                        fenetrecalcul.chiffre1.Text = chiffre1d
                        fenetrecalcul.chiffre2.Text = chiffre2g
                    End If
                    fenetrecalcul.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        fenetrecalcul.chiffre3.Text = chiffre3d
                        fenetrecalcul.chiffre4.Text = chiffre1g
                        fenetrecalcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetrecalcul.chiffre3.Text = chiffre3d
                            fenetrecalcul.chiffre4.Text = chiffre1g
                        Else
                            fenetrecalcul.chiffre3.Text = chiffre1g
                            fenetrecalcul.chiffre4.Text = chiffre3d
                        End If
                        fenetrecalcul.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetrecalcul.chiffre3.Text = chiffre3d
                            fenetrecalcul.chiffre4.Text = chiffre1g
                        Else
                            fenetrecalcul.chiffre3.Text = chiffre1g
                            fenetrecalcul.chiffre4.Text = chiffre3d
                        End If
                        fenetrecalcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetrecalcul.chiffre3.Text = chiffre3d
                            fenetrecalcul.chiffre4.Text = chiffre1g
                        Else
                            fenetrecalcul.chiffre3.Text = chiffre1g
                            fenetrecalcul.chiffre4.Text = chiffre3d
                        End If
                        fenetrecalcul.signe2.Text = ":"

                    End If
                End If
                ' Row 3 is unchanged from the first path: chiffre4b against 5.
                If trh2 = 1 Then
                    If operation = 1 Then
                        fenetrecalcul.chiffre5.Text = chiffre4b
                        fenetrecalcul.chiffre6.Text = chiffre1h
                        fenetrecalcul.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            fenetrecalcul.chiffre5.Text = chiffre4b
                            fenetrecalcul.chiffre6.Text = chiffre1h
                        Else
                            fenetrecalcul.chiffre5.Text = chiffre1h
                            fenetrecalcul.chiffre6.Text = chiffre4b
                        End If
                        fenetrecalcul.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetrecalcul.chiffre5.Text = chiffre4b
                            fenetrecalcul.chiffre6.Text = chiffre1h
                        Else
                            fenetrecalcul.chiffre5.Text = chiffre1h
                            fenetrecalcul.chiffre6.Text = chiffre4b
                        End If
                        fenetrecalcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            fenetrecalcul.chiffre5.Text = chiffre4b
                            fenetrecalcul.chiffre6.Text = chiffre1h
                        Else
                            fenetrecalcul.chiffre5.Text = chiffre1h
                            fenetrecalcul.chiffre6.Text = chiffre4b
                        End If
                        fenetrecalcul.signe3.Text = ":"

                    End If
                End If

                ' Missing rows are blanked with "/" and their result boxes disabled, the same as
                ' on the first path.
                If trd2 = 0 Then
                    fenetrecalcul.chiffre3.Text = "/"
                    fenetrecalcul.chiffre4.Text = "/"
                    fenetrecalcul.resultat2.Text = "/"
                    fenetrecalcul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    fenetrecalcul.chiffre5.Text = "/"
                    fenetrecalcul.chiffre6.Text = "/"
                    fenetrecalcul.resultat3.Text = "/"
                    fenetrecalcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    fenetrecalcul.total.Text = "/"
                    fenetrecalcul.total.Enabled = False
                End If
                ' The prefix labels follow the same rule as on the first path, keyed on this
                ' path's flags.
                If chiffremultiple = 1 Then
                    fenetrecalcul.m1.Text = nombrechiffre & " x"
                    fenetrecalcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        fenetrecalcul.m3.Text = nombrechiffre & " x"
                        fenetrecalcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        fenetrecalcul.m5.Text = nombrechiffre & " x"
                        fenetrecalcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third placement, under a fixed piece. It runs only when neither side placement snapped.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not (ctrl.Enabled) And triangle1_2.Top < socle1.Top - triangle1_1.Height Then

                                ' The piece will hang under the fixed one, so that piece's "b"
                                ' edge is tested.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                Call couleur_triangle()
                                ' The two bounds use 52 and 53, so the vertical gap must lie
                                ' between 43 and 62 pixels, with Left within ±10. For example,
                                ' ctrl.Top 100 and Top 150 give −2 and −3, which matches, and the
                                ' piece snaps to Top 153.
                                If triangle1_2.Top - ctrl.Top - 52 <= 10 And triangle1_2.Top - ctrl.Top - 53 >= -10 And triangle1_2.Left - ctrl.Left <= 10 And triangle1_2.Left - ctrl.Left >= -10 Then

                                    ' Codes 3 and 4 accept a "b" edge, and the value read goes to
                                    ' chiffre2b, which row 1 pairs with chiffre1h.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle1_2.Top = ctrl.Top + 53
                                        triangle1_2.Left = ctrl.Left
                                        triangle1_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle1_2.Top = triangle1_1.Top
                                        triangle1_2.Left = triangle1_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next ctrl

                Next
            Next

            ' Second edge: a fixed piece exactly 30 pixels to the left, whose "d" edge gives
            ' chiffre3d for row 2.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not (ctrl2.Enabled) Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()
                                    If triangle1_2.Left - 30 = ctrl2.Left And triangle1_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            ' The piece is back on the drop position's snap, so a
                                            ' mismatch re-enables it and sends it back.
                                            triangle1_2.Top = triangle1_1.Top
                                            triangle1_2.Left = triangle1_1.Left
                                            triangle1_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c

            End If


            ' Third edge on this path is the right neighbour, not a piece above, so row 3 holds
            ' chiffre4g against chiffre1d.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If Not (ctrl3.Enabled) Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"

                                    Call couleur_triangle()

                                    If triangle1_2.Left + 30 = ctrl3.Left And triangle1_2.Top = ctrl3.Top Then

                                        ' Codes 2 and 4 accept a "g" edge.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            ' A mismatch re-enables the piece and sends it back.
                                            triangle1_2.Top = triangle1_1.Top
                                            triangle1_2.Left = triangle1_1.Left
                                            triangle1_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If
                        Next ctrl3

                    Next g
                Next f

            End If

            ' The overlap check is repeated for the position under the fixed piece.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not (ctrl4.Enabled) Then
                                If triangle1_2.Top = ctrl4.Top And triangle1_2.Left = ctrl4.Left And ctrl4.Name <> "triangle1_2" Then
                                    triangle1_2.Enabled = True
                                    triangle1_2.Top = triangle1_1.Top
                                    triangle1_2.Left = triangle1_1.Left
                                    triangle1_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' Row 1 pairs chiffre2b with the piece's own value 5.
            If trg3 = 1 Then

                Dim fenetrecalcul As New calculseul
                fenetrecalcul.Show()

                If operation = 1 Then
                    fenetrecalcul.chiffre1.Text = chiffre2b
                    fenetrecalcul.chiffre2.Text = chiffre1h
                    fenetrecalcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        fenetrecalcul.chiffre1.Text = chiffre2b
                        fenetrecalcul.chiffre2.Text = chiffre1h
                    Else
                        fenetrecalcul.chiffre1.Text = chiffre1h
                        fenetrecalcul.chiffre2.Text = chiffre2b
                    End If
                    fenetrecalcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetrecalcul.chiffre1.Text = chiffre2b
                        fenetrecalcul.chiffre2.Text = chiffre1h
                    Else
                        fenetrecalcul.chiffre1.Text = chiffre1h
                        fenetrecalcul.chiffre2.Text = chiffre2b
                    End If
                    fenetrecalcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        fenetrecalcul.chiffre1.Text = chiffre2b
                        fenetrecalcul.chiffre2.Text = chiffre1h
                    Else
                        fenetrecalcul.chiffre1.Text = chiffre1h
                        fenetrecalcul.chiffre2.Text = chiffre2b
                    End If
                    fenetrecalcul.signe1.Text = ":"
                End If

                ' Row 2 pairs chiffre3d with the piece's own value 3, using the same ordering
                ' rules.
                If trd3 = 1 Then
                    If operation = 1 Then
                        fenetrecalcul.chiffre3.Text = chiffre3d
                        fenetrecalcul.chiffre4.Text = chiffre1g
                        fenetrecalcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetrecalcul.chiffre3.Text = chiffre3d
                            fenetrecalcul.chiffre4.Text = chiffre1g
                        Else
                            fenetrecalcul.chiffre3.Text = chiffre1g
                            fenetrecalcul.chiffre4.Text = chiffre3d
                        End If
                        fenetrecalcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetrecalcul.chiffre3.Text = chiffre3d
                            fenetrecalcul.chiffre4.Text = chiffre1g
                        Else
                            fenetrecalcul.chiffre3.Text = chiffre1g
                            fenetrecalcul.chiffre4.Text = chiffre3d
                        End If
                        fenetrecalcul.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetrecalcul.chiffre3.Text = chiffre3d
                            fenetrecalcul.chiffre4.Text = chiffre1g
                        Else
                            fenetrecalcul.chiffre3.Text = chiffre1g
                            fenetrecalcul.chiffre4.Text = chiffre3d
                        End If
                        fenetrecalcul.signe2.Text = ":"
                    End If
                End If

                ' Row 3 pairs chiffre4g with the piece's own value 6.
                If trh3 = 1 Then
                    If operation = 1 Then
                        fenetrecalcul.chiffre5.Text = chiffre4g
                        fenetrecalcul.chiffre6.Text = chiffre1d
                        fenetrecalcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            fenetrecalcul.chiffre5.Text = chiffre4g
                            fenetrecalcul.chiffre6.Text = chiffre1d
                        Else
                            fenetrecalcul.chiffre5.Text = chiffre1d
                            fenetrecalcul.chiffre6.Text = chiffre4g
                        End If

                        fenetrecalcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetrecalcul.chiffre5.Text = chiffre4g
                            fenetrecalcul.chiffre6.Text = chiffre1d
                        Else
                            fenetrecalcul.chiffre5.Text = chiffre1d
                            fenetrecalcul.chiffre6.Text = chiffre4g
                        End If
                        fenetrecalcul.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            fenetrecalcul.chiffre5.Text = chiffre4g
                            fenetrecalcul.chiffre6.Text = chiffre1d
                        Else
                            fenetrecalcul.chiffre5.Text = chiffre1d
                            fenetrecalcul.chiffre6.Text = chiffre4g
                        End If
                        fenetrecalcul.signe3.Text = ":"
                    End If
                End If

                ' Empty rows are blanked and disabled, as on the other paths.
                If trd3 = 0 Then
                    fenetrecalcul.chiffre3.Text = "/"
                    fenetrecalcul.chiffre4.Text = "/"
                    fenetrecalcul.resultat2.Text = "/"
                    fenetrecalcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    fenetrecalcul.chiffre5.Text = "/"
                    fenetrecalcul.chiffre6.Text = "/"
                    fenetrecalcul.resultat3.Text = "/"
                    fenetrecalcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    fenetrecalcul.total.Text = "/"
                    fenetrecalcul.total.Enabled = False
                End If
                ' The prefix labels follow the same rule, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    fenetrecalcul.m1.Text = nombrechiffre & " x"
                    fenetrecalcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        fenetrecalcul.m3.Text = nombrechiffre & " x"
                        fenetrecalcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        fenetrecalcul.m5.Text = nombrechiffre & " x"
                        fenetrecalcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No path found a fixed piece in range, so the piece goes back to triangle1_1's position.
        ' Colour mismatches have already left through Exit Sub.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle1_2.Top = triangle1_1.Top
            triangle1_2.Left = triangle1_1.Left
        End If
        ' Only snapped drops reach this point, since rejected ones exit earlier, so
        ' compteurtriangle counts pieces placed.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
