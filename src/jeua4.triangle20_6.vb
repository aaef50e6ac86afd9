' Handles a mouse release over triangle20_6. A right click swaps it for triangle20_1, and any
' other release tries to dock it beside a placed tile on Panel1. Three exclusive placements are
' tried in turn: right of, left of or below a disabled odd-suffixed tile. Each one snaps within 10
' pixels, then checks exact neighbours and overlap with placed even-suffixed tiles. couleur1 is
' set before couleur_triangle and couleur is read after it; chiffre is set before chiffrage and
' chiffreg, chiffred or chiffreb is read after it. A dock opens one calculseul form with up to
' three operations and increments compteurtriangle, while a rejection returns the tile to
' triangle20_1's position.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Runs on every button release over the tile. The second placement runs only when trg1 stayed
    ''' 0, and the third only when trg1 and trg2 both stayed 0, so at most one calculseul form opens
    ''' per release. Every rejection path leaves through Exit Sub, which also skips the counter
    ''' update at the end.
    ''' </summary>
    Private Sub triangle20_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle20_6.MouseUpEvent
        ' A right click hides this tile and shows triangle20_1 in its place. The handler leaves
        ' here, so the snapping code below does not run for a right click.
        If e.button = 2 Then
            triangle20_6.Visible = False
            triangle20_1.Visible = True
            triangle20_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A release of any button other than 1 or 2 still
        ' runs the docking code below without touching that field.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags are class fields that are read at the end of the handler, so they are
        ' zeroed on each release. trg1, trg2 and trg3 record which placement docked the tile; the
        ' trd and trh flags record whether a second and a third neighbour were found for that
        ' placement.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers for this tile's own edges, as the operation rows below show: chiffre1g is
        ' paired with a neighbour on the tile's left, chiffre1d with a neighbour on its right, and
        ' chiffre1h with a neighbour 53 pixels above.
        chiffre1g = 1
        chiffre1d = 7
        chiffre1h = 7
        ' Builds each candidate name from triangle1_1 to triangle61_5 with suffix 1, 3 or 5 only,
        ' 183 names in all, and scans every Panel1 control for each name. Because the suffix is
        ' always odd here, the even-suffixed triangle20_6 can never be picked as its own anchor.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & CStr(a) & "_" & CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled tiles count as placed anchors, and the drop must be above
                        ' the line one tile height over socle1. For example, with socle1.Top at
                        ' 500 and triangle1_1.Height at 53, Top must be under 447. A drop lower
                        ' than that never docks in this placement.
                        If ctrl.Enabled = False And triangle20_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_3" gives "12_3" and the key "coul12_3d". A length of 12
                            ' is enough for the longest name, "triangle61_5".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called for every placed anchor above the line,
                            ' even before the distance test, and couleur is only read after the
                            ' call, so couleur1 has to be assigned first.
                            couleur_triangle()
                            ' Snap window of 10 pixels each way around the spot 30 pixels right of
                            ' the anchor. With the anchor at Left 100 and Top 200, a drop is
                            ' accepted for Top 190 to 210 and Left 120 to 140.
                            If triangle20_6.Top - ctrl.Top <= 10 And triangle20_6.Top - ctrl.Top >= -10 And triangle20_6.Left - (ctrl.Left + 30) <= 10 And triangle20_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's "d" edge must report colour 2 or 4. Any other
                                ' colour inside the window rejects the drop outright instead of
                                ' trying another anchor.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre gets the same key as couleur1, and chiffred is only
                                    ' read after chiffrage has run with that key.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact spot matters because the neighbour and
                                    ' overlap checks that follow compare coordinates with "=" and
                                    ' would miss a tile even one pixel off.
                                    triangle20_6.Top = ctrl.Top
                                    triangle20_6.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed. The later reject paths
                                    ' set Enabled back to True as well as moving the tile home.
                                    triangle20_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejection sends the tile to triangle20_1's position and
                                    ' leaves, so no form opens and compteurtriangle is left
                                    ' unchanged.
                                    triangle20_6.Top = triangle20_1.Top
                                    triangle20_6.Left = triangle20_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With the tile docked right of its anchor, looks for a placed odd tile exactly 30 pixels
        ' further right on the same row, whose "g" edge faces this tile's right side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Unlike the snap, this test is exact. With the tile at Left 130
                                ' and Top 200, only a placed tile at Left 160 and Top 200
                                ' qualifies.
                                If triangle20_6.Left + 30 = ctrl2.Left And triangle20_6.Top = ctrl2.Top Then
                                    ' Colour 1 or 4 on that edge accepts the neighbour and stores
                                    ' its number for row 2. Any other colour undoes the whole
                                    ' dock, including the Enabled = False set during the snap.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' trg1 is still 1 at this point, but the Exit Sub below
                                        ' means it is never read.
                                        triangle20_6.Top = triangle20_1.Top
                                        triangle20_6.Left = triangle20_1.Left
                                        triangle20_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Looks for a placed odd tile whose Top is exactly 53 pixels above this one in the same
        ' column. Its "b" edge must report colour 3 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' With the tile at Top 200 and Left 130, only a placed tile at Top
                                ' 147 and Left 130 qualifies.
                                If triangle20_6.Top - 53 = ctrl3.Top And triangle20_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle20_6.Top = triangle20_1.Top
                                        triangle20_6.Left = triangle20_1.Left
                                        triangle20_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check against placed even-suffixed tiles (_2, _4, _6) at exactly the same spot.
        ' It runs whether or not the tile docked. The name test is needed because a docked
        ' triangle20_6 is itself disabled and would otherwise match its own position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' A match here undoes any dock and leaves, so neither of the later
                            ' placements is tried.
                            If triangle20_6.Top = ctrl4.Top And triangle20_6.Left = ctrl4.Left And ctrl4.Name <> "triangle20_6" Then
                                triangle20_6.Enabled = True
                                triangle20_6.Top = triangle20_1.Top
                                triangle20_6.Left = triangle20_1.Left
                                triangle20_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        If trg1 = 1 Then
            ' One new calculseul form is created per successful dock. It is shown before its
            ' fields are filled, and row 1 always pairs the anchor's chiffre2d with chiffre1g.
            Dim test As New calculseul
            test.Show()
            ' operation selects the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":". A
            ' value outside 1 to 4 leaves row 1's operands and sign unset.
            If operation = 1 Then
                test.chiffre1.Text = chiffre2d
                test.chiffre2.Text = chiffre1g
                test.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, so the difference is not negative.
                ' chiffre2d = 5 against chiffre1g = 1 gives "5 - 1", while chiffre2d = 1 takes the
                ' Else branch and gives "1 - 1".
                If chiffre2d > chiffre1g Then
                    test.chiffre1.Text = chiffre2d
                    test.chiffre2.Text = chiffre1g
                Else
                    test.chiffre1.Text = chiffre1g
                    test.chiffre2.Text = chiffre2d
                End If
                test.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd lies in [0, 1), so 2 * Rnd() + 1
                ' lies in [1, 3) and Int yields 1 or 2, which makes the operand order of the
                ' product a coin toss.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    test.chiffre1.Text = chiffre2d
                    test.chiffre2.Text = chiffre1g
                Else
                    test.chiffre1.Text = chiffre1g
                    test.chiffre2.Text = chiffre2d
                End If

                test.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first. With equal numbers the Else branch
                ' puts chiffre1g first, which gives the same pair.
                If chiffre2d > chiffre1g Then
                    test.chiffre1.Text = chiffre2d
                    test.chiffre2.Text = chiffre1g
                Else
                    test.chiffre1.Text = chiffre1g
                    test.chiffre2.Text = chiffre2d
                End If
                test.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour was found. It pairs that
            ' neighbour's chiffre3g with this tile's chiffre1d under the same four rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    test.chiffre3.Text = chiffre3g
                    test.chiffre4.Text = chiffre1d
                    test.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        test.chiffre3.Text = chiffre3g
                        test.chiffre4.Text = chiffre1d
                    Else
                        test.chiffre3.Text = chiffre1d
                        test.chiffre4.Text = chiffre3g
                    End If
                    test.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row draws its own toss, so rows of one multiplication form can come out
                    ' in different orders.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        test.chiffre3.Text = chiffre3g
                        test.chiffre4.Text = chiffre1d
                    Else
                        test.chiffre3.Text = chiffre1d
                        test.chiffre4.Text = chiffre3g
                    End If

                    test.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        test.chiffre3.Text = chiffre3g
                        test.chiffre4.Text = chiffre1d
                    Else
                        test.chiffre3.Text = chiffre1d
                        test.chiffre4.Text = chiffre3g
                    End If
                    test.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbour's chiffre4b with chiffre1h under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    test.chiffre5.Text = chiffre4b
                    test.chiffre6.Text = chiffre1h
                    test.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        test.chiffre5.Text = chiffre4b
                        test.chiffre6.Text = chiffre1h
                    Else
                        test.chiffre5.Text = chiffre1h
                        test.chiffre6.Text = chiffre4b
                    End If
                    test.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        test.chiffre5.Text = chiffre4b
                        test.chiffre6.Text = chiffre1h
                    Else
                        test.chiffre5.Text = chiffre1h
                        test.chiffre6.Text = chiffre4b
                    End If

                    test.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        test.chiffre5.Text = chiffre4b
                        test.chiffre6.Text = chiffre1h
                    Else
                        test.chiffre5.Text = chiffre1h
                        test.chiffre6.Text = chiffre4b
                    End If
                    test.signe3.Text = ":"
                End If
            End If

            ' A row without a neighbour shows "/" in both operands and in its result box, and that
            ' result box is disabled.
            If trd1 = 0 Then
                test.chiffre3.Text = "/"
                test.chiffre4.Text = "/"
                test.resultat2.Text = "/"
                test.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                test.chiffre5.Text = "/"
                test.chiffre6.Text = "/"
                test.resultat3.Text = "/"
                test.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing, which leaves just
            ' row 1.
            If trd1 = 0 And trh1 = 0 Then
                test.total.Text = "/"
                test.total.Enabled = False
            End If

            ' When chiffremultiple is 1, m1 and m2 always get nombrechiffre followed by " x". m3
            ' and m4 get it only with a second row, and m5 and m6 only with a third row.
            If chiffremultiple = 1 Then
                test.m1.Text = nombrechiffre & " x"
                test.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    test.m3.Text = nombrechiffre & " x"
                    test.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    test.m5.Text = nombrechiffre & " x"
                    test.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second placement, tried only when the first found no anchor within its window. The tile
        ' docks left of a placed odd tile, so the roles of the "g" and "d" edges swap.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle20_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same 10-pixel window, now around the spot 30 pixels left of the
                                ' anchor. With the anchor at Left 100 and Top 200, a drop is
                                ' accepted for Left 60 to 80 and Top 190 to 210.
                                If triangle20_6.Top - ctrl.Top <= 10 And triangle20_6.Top - ctrl.Top >= -10 And triangle20_6.Left - (ctrl.Left - 30) <= 10 And triangle20_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle20_6.Top = ctrl.Top
                                        triangle20_6.Left = ctrl.Left - 30
                                        triangle20_6.Enabled = False
                                        ' gauche is set to 1 only in this placement and is neither
                                        ' read nor reset in this handler.
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle20_6.Top = triangle20_1.Top
                                        triangle20_6.Left = triangle20_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Looks for a neighbour exactly 30 pixels left of the docked tile. Its "d" edge must
            ' be colour 2 or 4, and its number goes to chiffre3d for row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' With the tile at Left 70, only a placed tile at Left 40 with
                                    ' the same Top qualifies.
                                    If triangle20_6.Left - 30 = ctrl2.Left And triangle20_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle20_6.Top = triangle20_1.Top
                                            triangle20_6.Left = triangle20_1.Left
                                            triangle20_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Upper neighbour check, identical to the first placement's: a placed tile exactly 53
            ' pixels above whose "b" edge has colour 3 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle20_6.Top - 53 = ctrl3.Top And triangle20_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle20_6.Top = triangle20_1.Top
                                            triangle20_6.Left = triangle20_1.Left
                                            triangle20_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap check against placed even tiles. Its exit also skips this placement's
            ' form and the counter.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle20_6.Top = ctrl4.Top And triangle20_6.Left = ctrl4.Left And ctrl4.Name <> "triangle20_6" Then
                                    triangle20_6.Enabled = True
                                    triangle20_6.Top = triangle20_1.Top
                                    triangle20_6.Left = triangle20_1.Left
                                    triangle20_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the second placement. Row 1 pairs the anchor's chiffre2g with chiffre1d.
            If trg2 = 1 Then
                Dim test As New calculseul
                test.Show()
                If operation = 1 Then
                    test.chiffre1.Text = chiffre2g
                    test.chiffre2.Text = chiffre1d
                    test.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger number goes first, as in the first placement. For example,
                    ' chiffre2g = 2 against chiffre1d = 7 gives "7 - 2".
                    If chiffre2g > chiffre1d Then
                        test.chiffre1.Text = chiffre2g
                        test.chiffre2.Text = chiffre1d
                    Else
                        test.chiffre1.Text = chiffre1d
                        test.chiffre2.Text = chiffre2g
                    End If
                    test.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        test.chiffre1.Text = chiffre2g
                        test.chiffre2.Text = chiffre1d
                    Else
                        test.chiffre1.Text = chiffre1d
                        test.chiffre2.Text = chiffre2g
                    End If

                    test.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        test.chiffre1.Text = chiffre2g
                        test.chiffre2.Text = chiffre1d
                    Else
                        test.chiffre1.Text = chiffre1d
                        test.chiffre2.Text = chiffre2g
                    End If
                    test.signe1.Text = ":"
                End If

                ' Row 2 pairs the left neighbour's chiffre3d with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        test.chiffre3.Text = chiffre3d
                        test.chiffre4.Text = chiffre1g
                        test.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            test.chiffre3.Text = chiffre3d
                            test.chiffre4.Text = chiffre1g
                        Else
                            test.chiffre3.Text = chiffre1g
                            test.chiffre4.Text = chiffre3d
                        End If
                        test.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            test.chiffre3.Text = chiffre3d
                            test.chiffre4.Text = chiffre1g
                        Else
                            test.chiffre3.Text = chiffre1g
                            test.chiffre4.Text = chiffre3d
                        End If

                        test.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            test.chiffre3.Text = chiffre3d
                            test.chiffre4.Text = chiffre1g
                        Else
                            test.chiffre3.Text = chiffre1g
                            test.chiffre4.Text = chiffre3d
                        End If
                        test.signe2.Text = ":"
                    End If
                End If

                ' Row 3 pairs chiffre4b with chiffre1h, the same pair as in the first placement.
                If trh2 = 1 Then
                    If operation = 1 Then
                        test.chiffre5.Text = chiffre4b
                        test.chiffre6.Text = chiffre1h
                        test.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            test.chiffre5.Text = chiffre4b
                            test.chiffre6.Text = chiffre1h
                        Else
                            test.chiffre5.Text = chiffre1h
                            test.chiffre6.Text = chiffre4b
                        End If
                        test.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            test.chiffre5.Text = chiffre4b
                            test.chiffre6.Text = chiffre1h
                        Else
                            test.chiffre5.Text = chiffre1h
                            test.chiffre6.Text = chiffre4b
                        End If

                        test.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            test.chiffre5.Text = chiffre4b
                            test.chiffre6.Text = chiffre1h
                        Else
                            test.chiffre5.Text = chiffre1h
                            test.chiffre6.Text = chiffre4b
                        End If
                        test.signe3.Text = ":"
                    End If
                End If

                ' Missing rows and the total are blanked and disabled by the same rules as in the
                ' first form.
                If trd2 = 0 Then
                    test.chiffre3.Text = "/"
                    test.chiffre4.Text = "/"
                    test.resultat2.Text = "/"
                    test.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    test.chiffre5.Text = "/"
                    test.chiffre6.Text = "/"
                    test.resultat3.Text = "/"
                    test.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    test.total.Text = "/"
                    test.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    test.m1.Text = nombrechiffre & " x"
                    test.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        test.m3.Text = nombrechiffre & " x"
                        test.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        test.m5.Text = nombrechiffre & " x"
                        test.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third placement, tried only when neither side placement found an anchor. The tile docks
        ' directly below a placed odd tile.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle20_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is centred on the spot 53 pixels under the anchor.
                                ' With the anchor at Top 200 and Left 100, a drop is accepted for
                                ' Top 243 to 263 and Left 90 to 110.
                                If triangle20_6.Top - ctrl.Top - 53 <= 10 And triangle20_6.Top - ctrl.Top - 53 >= -10 And triangle20_6.Left - ctrl.Left <= 10 And triangle20_6.Left - ctrl.Left >= -10 Then
                                    ' The anchor's "b" edge must be colour 3 or 4, and its number
                                    ' goes to chiffre2b.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle20_6.Top = ctrl.Top + 53
                                        triangle20_6.Left = ctrl.Left
                                        triangle20_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle20_6.Top = triangle20_1.Top
                                        triangle20_6.Left = triangle20_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the tile below its anchor, a side neighbour exactly 30 pixels to the left must
            ' show colour 2 or 4 on its "d" edge. Its number fills row 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle20_6.Left - 30 = ctrl2.Left And triangle20_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle20_6.Top = triangle20_1.Top
                                            triangle20_6.Left = triangle20_1.Left
                                            triangle20_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The other side neighbour, exactly 30 pixels to the right, needs colour 1 or 4 on its
            ' "g" edge. For this placement its number, chiffre4g, fills row 3 instead of an upper
            ' neighbour's number.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle20_6.Left + 30 = ctrl3.Left And triangle20_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle20_6.Top = triangle20_1.Top
                                            triangle20_6.Left = triangle20_1.Left
                                            triangle20_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap check, as in the other two placements.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle20_6.Top = ctrl4.Top And triangle20_6.Left = ctrl4.Left And ctrl4.Name <> "triangle20_6" Then
                                    triangle20_6.Enabled = True
                                    triangle20_6.Top = triangle20_1.Top
                                    triangle20_6.Left = triangle20_1.Left
                                    triangle20_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the upper anchor's chiffre2b with chiffre1h.
            If trg3 = 1 Then
                Dim test As New calculseul
                test.Show()
                If operation = 1 Then
                    test.chiffre1.Text = chiffre2b
                    test.chiffre2.Text = chiffre1h
                    test.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        test.chiffre1.Text = chiffre2b
                        test.chiffre2.Text = chiffre1h
                    Else
                        test.chiffre1.Text = chiffre1h
                        test.chiffre2.Text = chiffre2b
                    End If
                    test.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        test.chiffre1.Text = chiffre2b
                        test.chiffre2.Text = chiffre1h
                    Else
                        test.chiffre1.Text = chiffre1h
                        test.chiffre2.Text = chiffre2b
                    End If

                    test.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        test.chiffre1.Text = chiffre2b
                        test.chiffre2.Text = chiffre1h
                    Else
                        test.chiffre1.Text = chiffre1h
                        test.chiffre2.Text = chiffre2b
                    End If
                    test.signe1.Text = ":"
                End If

                ' Row 2 pairs the left neighbour's chiffre3d with chiffre1g, as in the second
                ' placement.
                If trd3 = 1 Then
                    If operation = 1 Then
                        test.chiffre3.Text = chiffre3d
                        test.chiffre4.Text = chiffre1g
                        test.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            test.chiffre3.Text = chiffre3d
                            test.chiffre4.Text = chiffre1g
                        Else
                            test.chiffre3.Text = chiffre1g
                            test.chiffre4.Text = chiffre3d
                        End If
                        test.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            test.chiffre3.Text = chiffre3d
                            test.chiffre4.Text = chiffre1g
                        Else
                            test.chiffre3.Text = chiffre1g
                            test.chiffre4.Text = chiffre3d
                        End If

                        test.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            test.chiffre3.Text = chiffre3d
                            test.chiffre4.Text = chiffre1g
                        Else
                            test.chiffre3.Text = chiffre1g
                            test.chiffre4.Text = chiffre3d
                        End If
                        test.signe2.Text = ":"
                    End If
                End If

                ' Row 3 pairs the right neighbour's chiffre4g with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        test.chiffre5.Text = chiffre4g
                        test.chiffre6.Text = chiffre1d
                        test.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            test.chiffre5.Text = chiffre4g
                            test.chiffre6.Text = chiffre1d
                        Else
                            test.chiffre5.Text = chiffre1d
                            test.chiffre6.Text = chiffre4g
                        End If
                        test.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            test.chiffre5.Text = chiffre4g
                            test.chiffre6.Text = chiffre1d
                        Else
                            test.chiffre5.Text = chiffre1d
                            test.chiffre6.Text = chiffre4g
                        End If

                        test.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            test.chiffre5.Text = chiffre4g
                            test.chiffre6.Text = chiffre1d
                        Else
                            test.chiffre5.Text = chiffre1d
                            test.chiffre6.Text = chiffre4g
                        End If
                        test.signe3.Text = ":"
                    End If
                End If

                ' Missing rows and the total are blanked and disabled by the same rules as above.
                If trd3 = 0 Then
                    test.chiffre3.Text = "/"
                    test.chiffre4.Text = "/"
                    test.resultat2.Text = "/"
                    test.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    test.chiffre5.Text = "/"
                    test.chiffre6.Text = "/"
                    test.resultat3.Text = "/"
                    test.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    test.total.Text = "/"
                    test.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    test.m1.Text = nombrechiffre & " x"
                    test.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        test.m3.Text = nombrechiffre & " x"
                        test.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        test.m5.Text = nombrechiffre & " x"
                        test.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No placement docked, for example after a drop below the line over socle1 or far from any
        ' placed tile, so the tile goes back to triangle20_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle20_6.Top = triangle20_1.Top
            triangle20_6.Left = triangle20_1.Left
        End If
        ' A dock that passed all checks adds one to compteurtriangle and shows the new count in
        ' compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
