' Handles the release of a dragged triangle tile: it tries to attach the tile to a tile already
' placed in Panel1, checks that the touching edges agree by colour code, and opens a calculseul
' form built from the numbers on each matched pair of edges. Placed tiles are recognised by being
' disabled, and the handler disables this tile when it snaps, so later scans and later drops treat
' it as part of the board. Three placements are tried in a fixed order: to the right of an anchor,
' to its left, then below it. Each later placement runs only when the earlier ones attached
' nothing. A colour mismatch or an overlap sends the tile back to where triangle13_1 sits and
' leaves at once; a successful drop increments compteurtriangle, with colour and number lookups
' going through form fields shared with couleur_triangle and chiffrage.
Partial Public Class jeua2
    Inherits Form

    Private Sub triangle13_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle13_2.MouseUpEvent
        ' A right-click swaps this tile for triangle13_3 and brings that one to the front. The
        ' placement logic below does not run for triangle13_2.
        If e.button = 2 Then
            triangle13_2.Visible = False
            triangle13_3.Visible = True
            triangle13_3.BringToFront()
            Exit Sub
        End If

        ' Only a left-button release clears the drag flag. A button value other than 1 or 2 still
        ' falls through to the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The trg flags record whether each of the three attempts snapped the tile to an anchor.
        ' The trd and trh flags record whether a second and a third neighbour edge were found.
        ' Together they decide which rows of the calculation form are filled, so all of them must
        ' start at zero on every drop.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the numbers on this tile's own edges, and each is paired with the number read
        ' from the touching edge of a neighbour. For example, after snapping to the right of an
        ' anchor, row one pairs the anchor's value with 7 and a neighbour found further right is
        ' paired with 9.
        chiffre1g = 7
        chiffre1d = 9
        chiffre1h = 4

        ' First attempt: look for a placed tile among the odd-suffixed names triangle1_1 to
        ' triangle61_5 and put this tile to its right. The nested loops build 183 candidate names
        ' and look each one up in Panel1's controls, so a name with no matching control is simply
        ' skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' For a = 12 and b = 3 this builds "triangle12_3". Mid from position 9 then
                ' returns "12_3", the part after the eight letters of "triangle", which is reused
                ' to build the colour and number keys.
                triangle = "triangle" & a & "_" & b
                ' Each candidate name is compared with every control in the panel, and there is no
                ' early exit after a match.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is one already placed. The drop only counts when this
                        ' tile's Top is above socle1.top minus one tile height. For example, with
                        ' socle1.top = 500 and a height of 50, only a Top below 450 is considered.
                        If ctrl.Enabled = False And triangle13_2.Top < socle1.top - triangle1_1.height Then
                            ' Builds the key for the anchor edge that faces this tile, for example
                            ' "coul12_3d" for triangle12_3. couleur is read right after
                            ' couleur_triangle is called, so the colour test depends on the value
                            ' that call leaves in couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Accepts a drop within 10 px either way of the slot 30 px right of
                            ' the anchor. Example: for an anchor at Left 200, Top 100, a drop at
                            ' Left 236, Top 95 gives 236 - 230 = 6 and 95 - 100 = -5. Both are
                            ' inside the window, so the tile snaps.
                            If triangle13_2.Top - ctrl.Top <= 10 And triangle13_2.Top - ctrl.Top >= -10 And triangle13_2.Left - (ctrl.Left + 30) <= 10 And triangle13_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour codes 2 and 4 are accepted on this side of the anchor.
                                ' The other sides accept 3 or 4 and 1 or 4, so code 4 passes on
                                ' every side.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage reads the key from chiffre, and the result is then
                                    ' copied from chiffred. The edge letter in the key and the
                                    ' field copied afterwards must therefore agree.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffre2d keeps the anchor's number for row one of the form,
                                    ' paired with this tile's 7.
                                    chiffre2d = chiffred

                                    ' Snapping to the exact slot matters because the neighbour
                                    ' checks below compare positions with strict equality.
                                    triangle13_2.Top = ctrl.Top
                                    triangle13_2.Left = ctrl.Left + 30

                                    ' Disabling marks the tile as placed. The overlap scan below
                                    ' and any later drop of another tile rely on this.
                                    triangle13_2.Enabled = False

                                    trg1 = 1
                                Else

                                    ' The anchor edge has the wrong colour, so the tile returns to
                                    ' triangle13_1's position. The handler stops here, so no form
                                    ' opens and the counter is unchanged.
                                    triangle13_2.Top = triangle13_1.Top
                                    triangle13_2.Left = triangle13_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With the tile snapped, look for a placed tile exactly 30 px further right on the same
        ' Top. The test uses that tile's edge key ending in "g", the side facing back toward this
        ' tile.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle13_2.Left + 30 = ctrl2.Left And triangle13_2.Top = ctrl2.Top Then
                                    ' A neighbour whose colour is not 3 or 4 makes the whole drop
                                    ' invalid even though the anchor matched. The tile goes back
                                    ' and is re-enabled so it can be dragged again, and the early
                                    ' exit skips both the form and the counter.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else

                                        triangle13_2.Top = triangle13_1.Top
                                        triangle13_2.Left = triangle13_1.Left
                                        triangle13_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Next, look for a placed tile exactly 53 px above with the same Left. Its edge key ending
        ' in "b" must carry colour 1 or 4; a match fills the third row from chiffre4b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle13_2.Top - 53 = ctrl3.Top And triangle13_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is written by both the first and second
                                        ' attempts, and only the attempt that set it reads it
                                        ' back.
                                        chiffre4b = chiffreb

                                        trh1 = 1
                                    Else

                                        triangle13_2.Top = triangle13_1.Top
                                        triangle13_2.Left = triangle13_1.Left
                                        triangle13_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check over the even-suffixed names, the set that triangle13_2 belongs to. It
        ' runs whether or not the first attempt attached, and skips the tile itself by name.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' Sharing both Top and Left with another placed tile means the two
                            ' would sit on top of each other, so the drop is undone and the tile
                            ' made draggable again.
                            If triangle13_2.Top = ctrl4.Top And triangle13_2.Left = ctrl4.Left And ctrl4.Name <> "triangle13_2" Then
                                triangle13_2.Enabled = True

                                triangle13_2.Top = triangle13_1.Top
                                triangle13_2.Left = triangle13_1.Left

                                triangle13_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The first attempt attached and no check rejected it, so a new calculseul form is opened.
        ' Row one pairs the anchor's number with this tile's 7, row two pairs the right
        ' neighbour's with 9, and row three pairs the upper neighbour's with 4.
        If trg1 = 1 Then
            Dim calcul5 As New calculseul
            calcul5.Show()
            ' operation picks the sign: 1 for "+", 2 for "-", 3 for "x" and 4 for ":". Any other
            ' value leaves the row's number and sign boxes as the form created them.
            If operation = 1 Then
                calcul5.chiffre1.Text = chiffre2d
                calcul5.chiffre2.Text = chiffre1g
                calcul5.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the value that compares greater is written first. Example:
                ' chiffre2d = 3 and chiffre1g = 7 shows "7 - 3" rather than "3 - 7".
                If chiffre2d > chiffre1g Then
                    calcul5.chiffre1.Text = chiffre2d
                    calcul5.chiffre2.Text = chiffre1g
                Else
                    calcul5.chiffre1.Text = chiffre1g
                    calcul5.chiffre2.Text = chiffre2d
                End If
                calcul5.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize seeds Rnd. Int(Rnd() * 2 + 1) gives 1 when Rnd returns below 0.5 and 2
                ' otherwise, so the two factors of a product appear in either order by chance.
                Randomize()
                mul = Int(Rnd() * 2 + 1)
                If mul = 1 Then
                    calcul5.chiffre1.Text = chiffre2d
                    calcul5.chiffre2.Text = chiffre1g
                Else
                    calcul5.chiffre1.Text = chiffre1g
                    calcul5.chiffre2.Text = chiffre2d
                End If
                calcul5.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders the pair the same way as subtraction, greater first. Example:
                ' chiffre2d = 9 and chiffre1g = 7 shows "9 : 7".
                If chiffre2d > chiffre1g Then
                    calcul5.chiffre1.Text = chiffre2d
                    calcul5.chiffre2.Text = chiffre1g
                Else
                    calcul5.chiffre1.Text = chiffre1g
                    calcul5.chiffre2.Text = chiffre2d
                End If
                calcul5.signe1.Text = ":"
            End If

            ' Row two is filled only when a matching neighbour was found to the right. Its
            ' ordering and random-swap rules are the same as in row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul5.chiffre3.Text = chiffre3g
                    calcul5.chiffre4.Text = chiffre1d
                    calcul5.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul5.chiffre3.Text = chiffre3g
                        calcul5.chiffre4.Text = chiffre1d
                    Else
                        calcul5.chiffre3.Text = chiffre1d
                        calcul5.chiffre4.Text = chiffre3g
                    End If
                    calcul5.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calcul5.chiffre3.Text = chiffre3g
                        calcul5.chiffre4.Text = chiffre1d
                    Else
                        calcul5.chiffre3.Text = chiffre1d
                        calcul5.chiffre4.Text = chiffre3g
                    End If
                    calcul5.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul5.chiffre3.Text = chiffre3g
                        calcul5.chiffre4.Text = chiffre1d
                    Else
                        calcul5.chiffre3.Text = chiffre1d
                        calcul5.chiffre4.Text = chiffre3g
                    End If
                    calcul5.signe2.Text = ":"
                End If
            End If

            ' Row three pairs the upper neighbour's number with the tile's 4 under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul5.chiffre5.Text = chiffre4b
                    calcul5.chiffre6.Text = chiffre1h
                    calcul5.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul5.chiffre5.Text = chiffre4b
                        calcul5.chiffre6.Text = chiffre1h
                    Else
                        calcul5.chiffre5.Text = chiffre1h
                        calcul5.chiffre6.Text = chiffre4b
                    End If
                    calcul5.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calcul5.chiffre5.Text = chiffre4b
                        calcul5.chiffre6.Text = chiffre1h
                    Else
                        calcul5.chiffre5.Text = chiffre1h
                        calcul5.chiffre6.Text = chiffre4b
                    End If
                    calcul5.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul5.chiffre5.Text = chiffre4b
                        calcul5.chiffre6.Text = chiffre1h
                    Else
                        calcul5.chiffre5.Text = chiffre1h
                        calcul5.chiffre6.Text = chiffre4b
                    End If
                    calcul5.signe3.Text = ":"
                End If
            End If

            ' A row with no neighbour shows "/" in its number boxes, and its result box is
            ' disabled so it cannot be filled in.
            If trd1 = 0 Then
                calcul5.chiffre3.Text = "/"
                calcul5.chiffre4.Text = "/"
                calcul5.resultat2.Text = "/"
                calcul5.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul5.chiffre5.Text = "/"
                calcul5.chiffre6.Text = "/"
                calcul5.resultat3.Text = "/"
                calcul5.resultat3.Enabled = False
            End If
            ' When only row one is present, the total box also shows "/" and is disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul5.total.Text = "/"
                calcul5.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each active row gets nombrechiffre followed by " x" in
            ' its m labels. Rows marked "/" keep their m labels as created.
            If chiffremultiple = 1 Then
                calcul5.m1.Text = nombrechiffre & " x"
                calcul5.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul5.m3.Text = nombrechiffre & " x"
                    calcul5.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul5.m5.Text = nombrechiffre & " x"
                    calcul5.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, tried only when the first attached nothing: place the tile 30 px to the
        ' left of a placed anchor. The test uses the anchor's edge key ending in "g".
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle13_2.Top < socle1.top - triangle1_1.height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same 10 px window, now centred 30 px left of the anchor.
                                ' Example: an anchor at Left 200 puts the slot at 170, so a drop
                                ' between Left 160 and 180 at a matching height qualifies.
                                If triangle13_2.Top - ctrl.Top <= 10 And triangle13_2.Top - ctrl.Top >= -10 And triangle13_2.Left - (ctrl.Left - 30) <= 10 And triangle13_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The anchor edge facing this tile must carry colour 3 or 4.
                                    ' Its number goes to chiffre2g and is later paired with this
                                    ' tile's 9.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle13_2.Top = ctrl.Top
                                        triangle13_2.Left = ctrl.Left - 30

                                        triangle13_2.Enabled = False

                                        trg2 = 1
                                        gauche = 1
                                    Else

                                        ' A colour mismatch on the anchor ends the handler here,
                                        ' before the third attempt can be tried.
                                        triangle13_2.Top = triangle13_1.Top
                                        triangle13_2.Left = triangle13_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Check on the far side: a placed tile exactly 30 px further left on the same Top must
            ' show colour 2 or 4 on its edge key ending in "d".
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle13_2.Left - 30 = ctrl2.Left And triangle13_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d holds a left neighbour's number. The third
                                            ' attempt reuses it with the same meaning.
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else

                                            triangle13_2.Top = triangle13_1.Top
                                            triangle13_2.Left = triangle13_1.Left
                                            triangle13_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The tile above, 53 px higher at the same Left, is checked exactly as in the first
            ' attempt, and its number fills the third row.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle13_2.Top - 53 = ctrl3.Top And triangle13_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else

                                            triangle13_2.Top = triangle13_1.Top
                                            triangle13_2.Left = triangle13_1.Left
                                            triangle13_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap scan as before. It runs even when this attempt found no anchor, so an
            ' exact overlap still sends the tile back.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle13_2.Top = ctrl4.Top And triangle13_2.Left = ctrl4.Left And ctrl4.Name <> "triangle13_2" Then
                                    triangle13_2.Enabled = True

                                    triangle13_2.Top = triangle13_1.Top
                                    triangle13_2.Left = triangle13_1.Left

                                    triangle13_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the second attempt. Row one pairs the anchor's number with 9, row two pairs
            ' the left neighbour's with 7, and row three pairs the upper neighbour's with 4;
            ' ordering and random-swap rules match the first form.
            If trg2 = 1 Then
                Dim calcul6 As New calculseul
                calcul6.Show()
                If operation = 1 Then
                    calcul6.chiffre1.Text = chiffre2g
                    calcul6.chiffre2.Text = chiffre1d
                    calcul6.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul6.chiffre1.Text = chiffre2g
                        calcul6.chiffre2.Text = chiffre1d
                    Else
                        calcul6.chiffre1.Text = chiffre1d
                        calcul6.chiffre2.Text = chiffre2g
                    End If
                    calcul6.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calcul6.chiffre1.Text = chiffre2g
                        calcul6.chiffre2.Text = chiffre1d
                    Else
                        calcul6.chiffre1.Text = chiffre1d
                        calcul6.chiffre2.Text = chiffre2g
                    End If
                    calcul6.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul6.chiffre1.Text = chiffre2g
                        calcul6.chiffre2.Text = chiffre1d
                    Else
                        calcul6.chiffre1.Text = chiffre1d
                        calcul6.chiffre2.Text = chiffre2g
                    End If
                    calcul6.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul6.chiffre3.Text = chiffre3d
                        calcul6.chiffre4.Text = chiffre1g
                        calcul6.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul6.chiffre3.Text = chiffre3d
                            calcul6.chiffre4.Text = chiffre1g
                        Else
                            calcul6.chiffre3.Text = chiffre1g
                            calcul6.chiffre4.Text = chiffre3d
                        End If
                        calcul6.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calcul6.chiffre3.Text = chiffre3d
                            calcul6.chiffre4.Text = chiffre1g
                        Else
                            calcul6.chiffre3.Text = chiffre1g
                            calcul6.chiffre4.Text = chiffre3d
                        End If
                        calcul6.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul6.chiffre3.Text = chiffre3d
                            calcul6.chiffre4.Text = chiffre1g
                        Else
                            calcul6.chiffre3.Text = chiffre1g
                            calcul6.chiffre4.Text = chiffre3d
                        End If
                        calcul6.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul6.chiffre5.Text = chiffre4b
                        calcul6.chiffre6.Text = chiffre1h
                        calcul6.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul6.chiffre5.Text = chiffre4b
                            calcul6.chiffre6.Text = chiffre1h
                        Else
                            calcul6.chiffre5.Text = chiffre1h
                            calcul6.chiffre6.Text = chiffre4b
                        End If
                        calcul6.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calcul6.chiffre5.Text = chiffre4b
                            calcul6.chiffre6.Text = chiffre1h
                        Else
                            calcul6.chiffre5.Text = chiffre1h
                            calcul6.chiffre6.Text = chiffre4b
                        End If
                        calcul6.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul6.chiffre5.Text = chiffre4b
                            calcul6.chiffre6.Text = chiffre1h
                        Else
                            calcul6.chiffre5.Text = chiffre1h
                            calcul6.chiffre6.Text = chiffre4b
                        End If
                        calcul6.signe3.Text = ":"
                    End If
                End If

                ' Rows left unfilled, and the total when both extra rows are missing, are blanked
                ' with "/" and disabled, as in the first form.
                If trd2 = 0 Then
                    calcul6.chiffre3.Text = "/"
                    calcul6.chiffre4.Text = "/"
                    calcul6.resultat2.Text = "/"
                    calcul6.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul6.chiffre5.Text = "/"
                    calcul6.chiffre6.Text = "/"
                    calcul6.resultat3.Text = "/"
                    calcul6.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul6.total.Text = "/"
                    calcul6.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul6.m1.Text = nombrechiffre & " x"
                    calcul6.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul6.m3.Text = nombrechiffre & " x"
                        calcul6.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul6.m5.Text = nombrechiffre & " x"
                        calcul6.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third attempt, tried only when neither side placement attached: put the tile 53 px below
        ' a placed anchor at the same Left. The test uses the anchor's edge key ending in "b".
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle13_2.Top < socle1.top - triangle1_1.height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is centred on the anchor's Top plus 53. Example: for
                                ' an anchor at Top 100, Left 200, a drop at Top 158, Left 195
                                ' gives 158 - 100 - 53 = 5 and -5. It therefore snaps to Top 153,
                                ' Left 200.
                                If triangle13_2.Top - ctrl.Top - 53 <= 10 And triangle13_2.Top - ctrl.Top - 53 >= -10 And triangle13_2.Left - ctrl.Left <= 10 And triangle13_2.Left - ctrl.Left >= -10 Then
                                    ' Only colour 1 or 4 is accepted on the anchor's lower edge.
                                    ' Its number is later paired with this tile's 4.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb


                                        triangle13_2.Top = ctrl.Top + 53
                                        triangle13_2.Left = ctrl.Left
                                        triangle13_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle13_2.Top = triangle13_1.Top
                                        triangle13_2.Left = triangle13_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' Below an anchor, the side neighbours are checked instead of an upper one. A tile
            ' exactly 30 px to the left must show colour 2 or 4 on its "d" edge.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle13_2.Left - 30 = ctrl2.Left And triangle13_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle13_2.Top = triangle13_1.Top
                                            triangle13_2.Left = triangle13_1.Left
                                            triangle13_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' A tile exactly 30 px to the right must show colour 3 or 4 on its "g" edge. Its
            ' number is stored in chiffre4g and fills row three.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle13_2.Left + 30 = ctrl3.Left And triangle13_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle13_2.Top = triangle13_1.Top
                                            triangle13_2.Left = triangle13_1.Left
                                            triangle13_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap scan again, this time for the position reached by the third attempt.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle13_2.Top = ctrl4.Top And triangle13_2.Left = ctrl4.Left And ctrl4.Name <> "triangle13_2" Then
                                    triangle13_2.Enabled = True

                                    triangle13_2.Top = triangle13_1.Top
                                    triangle13_2.Left = triangle13_1.Left

                                    triangle13_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the third attempt. Row one pairs the anchor's number with 4, row two pairs
            ' the left neighbour's with 7, and row three pairs the right neighbour's with 9.
            If trg3 = 1 Then
                Dim calcul7 As New calculseul

                calcul7.Show()
                If operation = 1 Then

                    calcul7.chiffre1.Text = chiffre2b
                    calcul7.chiffre2.Text = chiffre1h
                    calcul7.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction and division again put the greater value first. For example,
                    ' chiffre2b = 6 and chiffre1h = 4 shows "6 - 4".
                    If chiffre2b > chiffre1h Then

                        calcul7.chiffre1.Text = chiffre2b
                        calcul7.chiffre2.Text = chiffre1h
                    Else
                        calcul7.chiffre1.Text = chiffre1h
                        calcul7.chiffre2.Text = chiffre2b
                    End If

                    calcul7.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calcul7.chiffre1.Text = chiffre2b
                        calcul7.chiffre2.Text = chiffre1h
                    Else
                        calcul7.chiffre1.Text = chiffre1h
                        calcul7.chiffre2.Text = chiffre2b
                    End If

                    calcul7.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul7.chiffre1.Text = chiffre2b
                        calcul7.chiffre2.Text = chiffre1h
                    Else
                        calcul7.chiffre1.Text = chiffre1h
                        calcul7.chiffre2.Text = chiffre2b
                    End If

                    calcul7.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul7.chiffre3.Text = chiffre3d
                        calcul7.chiffre4.Text = chiffre1g
                        calcul7.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul7.chiffre3.Text = chiffre3d
                            calcul7.chiffre4.Text = chiffre1g
                        Else
                            calcul7.chiffre3.Text = chiffre1g
                            calcul7.chiffre4.Text = chiffre3d
                        End If

                        calcul7.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calcul7.chiffre3.Text = chiffre3d
                            calcul7.chiffre4.Text = chiffre1g
                        Else
                            calcul7.chiffre3.Text = chiffre1g
                            calcul7.chiffre4.Text = chiffre3d
                        End If

                        calcul7.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul7.chiffre3.Text = chiffre3d
                            calcul7.chiffre4.Text = chiffre1g
                        Else
                            calcul7.chiffre3.Text = chiffre1g
                            calcul7.chiffre4.Text = chiffre3d
                        End If

                        calcul7.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then

                        calcul7.chiffre5.Text = chiffre4g
                        calcul7.chiffre6.Text = chiffre1d
                        calcul7.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul7.chiffre5.Text = chiffre4g
                            calcul7.chiffre6.Text = chiffre1d
                        Else
                            calcul7.chiffre5.Text = chiffre1d
                            calcul7.chiffre6.Text = chiffre4g
                        End If
                        calcul7.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calcul7.chiffre5.Text = chiffre4g
                            calcul7.chiffre6.Text = chiffre1d
                        Else
                            calcul7.chiffre5.Text = chiffre1d
                            calcul7.chiffre6.Text = chiffre4g
                        End If
                        calcul7.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul7.chiffre5.Text = chiffre4g
                            calcul7.chiffre6.Text = chiffre1d
                        Else
                            calcul7.chiffre5.Text = chiffre1d
                            calcul7.chiffre6.Text = chiffre4g
                        End If
                        calcul7.signe3.Text = ":"
                    End If
                End If

                ' As in the other forms, a missing row shows "/" and has its result box disabled.
                ' When both extra rows are missing, the total is treated the same way.
                If trd3 = 0 Then
                    calcul7.chiffre3.Text = "/"
                    calcul7.chiffre4.Text = "/"
                    calcul7.resultat2.Text = "/"
                    calcul7.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul7.chiffre5.Text = "/"
                    calcul7.chiffre6.Text = "/"
                    calcul7.resultat3.Text = "/"
                    calcul7.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul7.total.Text = "/"
                    calcul7.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul7.m1.Text = nombrechiffre & " x"
                    calcul7.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calcul7.m3.Text = nombrechiffre & " x"
                        calcul7.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul7.m5.Text = nombrechiffre & " x"
                        calcul7.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No attempt attached, for example because the drop was too far from every anchor or not
        ' above the socle1 limit, so the tile returns to triangle13_1's position. No Enabled =
        ' False ran in that case, so the tile stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle13_2.Top = triangle13_1.Top
            triangle13_2.Left = triangle13_1.Left
        End If

        ' At most one of the three flags can be 1, because each later attempt runs only when the
        ' earlier ones failed. Reaching this line also means no rejection exited early, so the
        ' counter grows by exactly one per successful drop.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            ' compteurtriangle is assigned to Text directly, relying on Visual Basic's implicit
            ' conversion to a string.
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
