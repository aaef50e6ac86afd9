' Handles releasing the mouse over the triangle42_2 tile on the jeua3 form. A right click swaps
' the tile for triangle42_3. Otherwise the tile is tested against tiles already placed in Panel1
' for three snap positions, tried in order: right of a placed tile, left of one, then below one.
' Placed tiles are found by generated names and recognised by Enabled = False. A colour code read
' through couleur_triangle decides whether each contact is allowed. After a snap, the handler
' looks for more placed neighbours, refuses an occupied spot, and then shows a new calculseul
' window with one arithmetic row per touching neighbour.
Imports AxTransPicture
Partial Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Control flows through three exclusive placement phases guarded by the trg1, trg2 and trg3
    ''' flags. The left-side phase runs only when the right-side phase did not snap, and the below
    ''' phase runs only when neither did. So at most one calculseul window is created per call. Any
    ''' rejected contact restores triangle42_2 to the position of triangle42_1 and leaves with Exit
    ''' Sub, which skips the window and the counter.
    ''' </summary>
    Private Sub triangle42_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle42_2.MouseUpEvent

        ' One window variable per placement phase. Only the phase that snapped assigns and shows
        ' its window; the other two stay Nothing.
        Dim x2 As calculseul
        Dim x3 As calculseul
        Dim x4 As calculseul

        ' The right button swaps the visible tile for triangle42_3, and the rest of the handler does
        ' not run for triangle42_2.
        If e.button = 2 Then
            triangle42_2.Visible = False
            triangle42_3.Visible = True
            ' BringToFront raises triangle42_3 above the other controls in the panel's z-order, so
            ' the swapped tile is not hidden behind tiles drawn later.
            triangle42_3.BringToFront()
            Exit Sub

        End If
        ' Only button code 1 clears _mouseDown. Any code other than 1 or 2 leaves _mouseDown as it
        ' is but still runs the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are not declared in this handler, so they keep their values between calls.
        ' Zeroing them first stops a previous drop's snaps and neighbours from leaking into this
        ' one. trgN records that phase N snapped, and trdN and trhN record its second and third
        ' neighbour rows.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These fixed values are reset on every call. Each row of the calculseul window pairs one
        ' neighbour's value with one of these constants: chiffre1g and chiffre1d for the side
        ' contacts, and chiffre1h for the vertical contact.
        chiffre1g = 7
        chiffre1d = 7
        chiffre1h = 3

        ' Enumerates candidate names triangle1_1 through triangle61_5 with odd suffixes only (1,
        ' 3, 5), giving 183 names. These are the tiles this handler can snap against; even
        ' suffixes are checked separately below.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' Each generated name costs a full pass over Panel1.Controls, so the name match
                ' and not the loop order decides which control is tested.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as an already placed tile. The tile's Top must
                        ' also be above socle1 by more than one tile height, measured with
                        ' triangle1_1.Height; otherwise no snap in this phase is possible.
                        If ctrl.Enabled = False And triangle42_2.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the 8 characters of "triangle". For
                            ' example, "triangle7_3" gives "7_3", so couleur1 becomes "coul7_3d".
                            ' couleur1 is set just before couleur_triangle is called, and couleur
                            ' is read straight after that call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' Snap window of ±10 pixels around the spot 30 pixels to the right of
                            ' the placed tile. Example: ctrl at Left 100, Top 200, and the tile
                            ' dropped at Left 137, Top 195. Then 137 − 130 = 7 and 195 − 200 = −5,
                            ' both within range, so the tile snaps.
                            If triangle42_2.Top - ctrl.Top <= 10 And triangle42_2.Top - ctrl.Top >= -10 And triangle42_2.Left - (ctrl.Left + 30) <= 10 And triangle42_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 1 and 4 allow a contact on this side. Any
                                ' other code sends the tile back next to triangle42_1 and ends the
                                ' handler before any flag is set.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage is called with chiffre naming the "d" key of the
                                    ' placed tile, and chiffred is read straight after it. That
                                    ' value becomes the left operand source for the first row.
                                    chiffre2d = chiffred
                                    triangle42_2.Top = ctrl.Top
                                    triangle42_2.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, so later drops of
                                    ' other tiles treat it as a neighbour. It also matches the
                                    ' overlap scan below, which is why that scan excludes its own
                                    ' name.
                                    triangle42_2.Enabled = False

                                    trg1 = 1


                                Else
                                    ' Rejected contact: the tile is moved onto triangle42_1's
                                    ' position and the handler exits, so no window is shown and
                                    ' the counter is not incremented.
                                    triangle42_2.Top = triangle42_1.Top
                                    triangle42_2.Left = triangle42_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If


                Next

            Next
        Next

        ' The neighbour checks run only after a snap. Because the tile now sits on exact snapped
        ' coordinates, they compare with exact equality instead of a ±10 window.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' The neighbour directly to the right of the snapped tile is read
                                ' through its "g" key, for example "coul7_3g".
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The neighbour must sit exactly 30 pixels right of the tile and
                                ' on the same Top. One pixel off means no contact and no second
                                ' row.
                                If triangle42_2.Left + 30 = ctrl2.Left And triangle42_2.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage() 'coul1,1g
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' A touching neighbour with the wrong colour undoes the
                                        ' snap: the position is restored, the tile is enabled
                                        ' again, and Exit Sub skips the window and the counter
                                        ' even though trg1 is already 1.
                                        triangle42_2.Top = triangle42_1.Top
                                        triangle42_2.Left = triangle42_1.Left
                                        triangle42_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If

        ' Checks for a placed tile exactly 53 pixels above the snapped tile. Example: tile Top 253
        ' matches a control at Top 200 in the same column.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle42_2.Top - 53 = ctrl3.Top And triangle42_2.Left = ctrl3.Left Then
                                    ' Any colour code from 1 to 4 accepts the vertical contact.
                                    ' Only a code outside that range rejects and undoes the
                                    ' placement.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage() 'coul1g,1
                                        ' chiffreb is read right after chiffrage for the "b" key.
                                        ' The result is stored in chiffre4b, which feeds the third
                                        ' row.
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle42_2.Top = triangle42_1.Top
                                        triangle42_2.Left = triangle42_1.Left
                                        triangle42_2.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If
        ' Overlap scan over the even-suffixed names triangle1_2 through triangle61_6. It runs
        ' after the neighbour checks and before the window is created, so an occupied spot still
        ' cancels the whole drop.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls 'triangle7 - 10 -10
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Another disabled tile at exactly the same Top and Left means the
                            ' spot is taken. triangle42_2 is excluded by name because it is itself
                            ' even-suffixed and disabled after snapping.
                            If triangle42_2.Top = ctrl4.Top And triangle42_2.Left = ctrl4.Left And ctrl4.Name <> "triangle42_2" Then
                                triangle42_2.Enabled = True

                                triangle42_2.Top = triangle42_1.Top
                                triangle42_2.Left = triangle42_1.Left
                                triangle42_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next


            Next
        Next

        ' The window gets one row per contact. The first row is always filled, and the second and
        ' third rows only when trd1 and trh1 are set.
        If trg1 = 1 Then
            x2 = New calculseul
            x2.Show()
            ' Addition keeps the neighbour value first and the constant second, with no
            ' reordering.
            If operation = 1 Then
                x2.chiffre1.Text = chiffre2d
                x2.chiffre2.Text = chiffre1g
                x2.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' Subtraction puts whichever value compares greater first, so the displayed
                ' difference is not negative. Example: chiffre2d 3 and chiffre1g 7 show as 7 − 3.
                If chiffre2d > chiffre1g Then
                    x2.chiffre1.Text = chiffre2d
                    x2.chiffre2.Text = chiffre1g
                Else
                    x2.chiffre1.Text = chiffre1g
                    x2.chiffre2.Text = chiffre2d
                End If


                x2.signe1.Text = "-"
            ElseIf operation = 3 Then

                Randomize()
                ' Rnd returns a value in [0, 1), so 2 × Rnd + 1 lies in [1, 3) and Int gives 1 or
                ' 2. Example: Rnd 0.73 gives 2.46, so mul is 2 and the operands are shown in
                ' swapped order.
                mul = (Int((2 * Rnd()) + 1))

                If mul = 1 Then
                    x2.chiffre1.Text = chiffre2d
                    x2.chiffre2.Text = chiffre1g
                Else
                    x2.chiffre1.Text = chiffre1g
                    x2.chiffre2.Text = chiffre2d
                End If

                x2.signe1.Text = "x"
            ElseIf operation = 4 Then

                ' Division uses the same larger-first ordering as subtraction. The sign shown is
                ' ":".
                If chiffre2d > chiffre1g Then
                    x2.chiffre1.Text = chiffre2d
                    x2.chiffre2.Text = chiffre1g
                Else
                    x2.chiffre1.Text = chiffre1g
                    x2.chiffre2.Text = chiffre2d
                End If


                x2.signe1.Text = ":"

            End If


            ' The second row pairs the right neighbour's chiffre3g with chiffre1d, using the same
            ' four ordering rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    x2.chiffre3.Text = chiffre3g
                    x2.chiffre4.Text = chiffre1d
                    x2.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        x2.chiffre3.Text = chiffre3g
                        x2.chiffre4.Text = chiffre1d
                    Else
                        x2.chiffre3.Text = chiffre1d
                        x2.chiffre4.Text = chiffre3g
                    End If

                    x2.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))

                    If mul = 1 Then
                        x2.chiffre3.Text = chiffre3g
                        x2.chiffre4.Text = chiffre1d
                    Else
                        x2.chiffre3.Text = chiffre1d
                        x2.chiffre4.Text = chiffre3g
                    End If


                    x2.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        x2.chiffre3.Text = chiffre3g
                        x2.chiffre4.Text = chiffre1d
                    Else
                        x2.chiffre3.Text = chiffre1d
                        x2.chiffre4.Text = chiffre3g
                    End If

                    x2.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the value above, chiffre4b, with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    x2.chiffre5.Text = chiffre4b
                    x2.chiffre6.Text = chiffre1h
                    x2.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        x2.chiffre5.Text = chiffre4b
                        x2.chiffre6.Text = chiffre1h
                    Else
                        x2.chiffre5.Text = chiffre1h
                        x2.chiffre6.Text = chiffre4b

                    End If

                    x2.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))

                    If mul = 1 Then
                        x2.chiffre5.Text = chiffre4b
                        x2.chiffre6.Text = chiffre1h
                    Else
                        x2.chiffre5.Text = chiffre1h
                        x2.chiffre6.Text = chiffre4b
                    End If


                    x2.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        x2.chiffre5.Text = chiffre4b
                        x2.chiffre6.Text = chiffre1h
                    Else
                        x2.chiffre5.Text = chiffre1h
                        x2.chiffre6.Text = chiffre4b

                    End If


                    x2.signe3.Text = ":"



                End If

            End If
            ' Missing rows are filled with "/" and their result boxes are disabled, so they cannot
            ' be answered.
            If trd1 = 0 Then
                x2.chiffre3.Text = "/"
                x2.chiffre4.Text = "/"
                x2.resultat2.Text = "/"
                x2.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                x2.chiffre5.Text = "/"
                x2.chiffre6.Text = "/"
                x2.resultat3.Text = "/"
                x2.resultat3.Enabled = False

            End If
            ' The total box is disabled only when both the second and third rows are absent,
            ' leaving a single operation.
            If trd1 = 0 And trh1 = 0 Then
                x2.total.Text = "/"
                x2.total.Enabled = False

            End If

            ' When chiffremultiple is 1, multiplier labels are added beside each shown operand.
            ' Example: nombrechiffre 10 gives "10 x". m1 and m2 are always labelled, while m3 to
            ' m6 follow their rows' flags.
            If chiffremultiple = 1 Then
                x2.m1.Text = nombrechiffre & " x"
                x2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    x2.m3.Text = nombrechiffre & " x"
                    x2.m4.Text = nombrechiffre & " x"

                End If
                If trh1 = 1 Then
                    x2.m5.Text = nombrechiffre & " x"
                    x2.m6.Text = nombrechiffre & " x"

                End If


            End If

        End If

        If trg1 = 0 Then ' Triangles gauches
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle42_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Left-side snap window: ±10 pixels around the spot 30 pixels left
                                ' of the placed tile, read through its "g" key. Only colour codes
                                ' 2 and 4 accept the contact.
                                If triangle42_2.Top - ctrl.Top <= 10 And triangle42_2.Top - ctrl.Top >= -10 And triangle42_2.Left - (ctrl.Left - 30) <= 10 And triangle42_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffreg comes from chiffrage and is kept as chiffre2g
                                        ' for the first row of the x3 window.
                                        chiffre2g = chiffreg
                                        triangle42_2.Top = ctrl.Top
                                        triangle42_2.Left = ctrl.Left - 30
                                        triangle42_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not read anywhere
                                        ' in this handler.
                                        gauche = 1


                                    Else
                                        triangle42_2.Top = triangle42_1.Top
                                        triangle42_2.Left = triangle42_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If


                    Next

                Next
            Next

            ' After a left snap, the side neighbour looked for is a further 30 pixels to the left.
            ' It is read through its "d" key with colour codes 1 or 4.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Exact coordinates again: neighbour Left must equal tile Left
                                    ' − 30, on the same Top.
                                    If triangle42_2.Left - 30 = ctrl2.Left And triangle42_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage() 'coul1,1g
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            ' Wrong colour on the far-left neighbour undoes the
                                            ' snap and re-enables the tile before leaving.
                                            triangle42_2.Top = triangle42_1.Top
                                            triangle42_2.Left = triangle42_1.Left
                                            triangle42_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' The vertical neighbour check is the same as in the right-side phase: a tile exactly
            ' 53 pixels above in the same column, with any colour from 1 to 4.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle42_2.Top - 53 = ctrl3.Top And triangle42_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage() 'coul1g,1
                                            ' This reuses chiffre4b, the same field the right-side
                                            ' phase writes. Only one phase can reach it per call.
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle42_2.Top = triangle42_1.Top
                                            triangle42_2.Left = triangle42_1.Left
                                            triangle42_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' The overlap scan is repeated for the left-side phase. When trg2 is 0, it compares
            ' against the drop position, not a snapped one.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls 'triangle7 - 10 -10
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle42_2.Top = ctrl4.Top And triangle42_2.Left = ctrl4.Left And ctrl4.Name <> "triangle42_2" Then
                                    triangle42_2.Enabled = True

                                    triangle42_2.Top = triangle42_1.Top
                                    triangle42_2.Left = triangle42_1.Left
                                    triangle42_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next


                Next
            Next

            ' Pairings mirror the right-side window with sides swapped: chiffre2g with chiffre1d,
            ' chiffre3d with chiffre1g, and chiffre4b with chiffre1h.
            If trg2 = 1 Then
                x3 = New calculseul
                x3.Show()
                If operation = 1 Then
                    x3.chiffre1.Text = chiffre2g
                    x3.chiffre2.Text = chiffre1d
                    x3.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' Larger-first ordering for subtraction. Example: chiffre2g 9 and chiffre1d 7
                    ' show as 9 − 7.
                    If chiffre2g > chiffre1d Then
                        x3.chiffre1.Text = chiffre2g
                        x3.chiffre2.Text = chiffre1d
                    Else
                        x3.chiffre1.Text = chiffre1d
                        x3.chiffre2.Text = chiffre2g
                    End If


                    x3.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))

                    If mul = 1 Then
                        x3.chiffre1.Text = chiffre2g
                        x3.chiffre2.Text = chiffre1d
                    Else
                        x3.chiffre1.Text = chiffre1d
                        x3.chiffre2.Text = chiffre2g
                    End If


                    x3.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        x3.chiffre1.Text = chiffre2g
                        x3.chiffre2.Text = chiffre1d
                    Else
                        x3.chiffre1.Text = chiffre1d
                        x3.chiffre2.Text = chiffre2g
                    End If

                    x3.signe1.Text = ":"

                End If


                ' The second row uses the far-left neighbour's chiffre3d against chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        x3.chiffre3.Text = chiffre3d
                        x3.chiffre4.Text = chiffre1g
                        x3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            x3.chiffre3.Text = chiffre3d
                            x3.chiffre4.Text = chiffre1g
                        Else
                            x3.chiffre3.Text = chiffre1g
                            x3.chiffre4.Text = chiffre3d
                        End If

                        x3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))

                        If mul = 1 Then
                            x3.chiffre3.Text = chiffre3d
                            x3.chiffre4.Text = chiffre1g
                        Else
                            x3.chiffre3.Text = chiffre1g
                            x3.chiffre4.Text = chiffre3d
                        End If

                        x3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            x3.chiffre3.Text = chiffre3d
                            x3.chiffre4.Text = chiffre1g
                        Else
                            x3.chiffre3.Text = chiffre1g
                            x3.chiffre4.Text = chiffre3d
                        End If


                        x3.signe2.Text = ":"
                    End If
                End If
                ' The third row uses the value above, paired with chiffre1h exactly as in the x2
                ' window.
                If trh2 = 1 Then
                    If operation = 1 Then
                        x3.chiffre5.Text = chiffre4b
                        x3.chiffre6.Text = chiffre1h
                        x3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            x3.chiffre5.Text = chiffre4b
                            x3.chiffre6.Text = chiffre1h
                        Else
                            x3.chiffre5.Text = chiffre1h
                            x3.chiffre6.Text = chiffre4b

                        End If

                        x3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))

                        If mul = 1 Then
                            x3.chiffre5.Text = chiffre4b
                            x3.chiffre6.Text = chiffre1h
                        Else
                            x3.chiffre5.Text = chiffre1h
                            x3.chiffre6.Text = chiffre4b
                        End If


                        x3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            x3.chiffre5.Text = chiffre4b
                            x3.chiffre6.Text = chiffre1h
                        Else
                            x3.chiffre5.Text = chiffre1h
                            x3.chiffre6.Text = chiffre4b

                        End If


                        x3.signe3.Text = ":"



                    End If

                End If
                ' Rows without a neighbour are filled with "/" and their result boxes are locked,
                ' the same as for x2.
                If trd2 = 0 Then
                    x3.chiffre3.Text = "/"
                    x3.chiffre4.Text = "/"
                    x3.resultat2.Text = "/"
                    x3.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    x3.chiffre5.Text = "/"
                    x3.chiffre6.Text = "/"
                    x3.resultat3.Text = "/"
                    x3.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    x3.total.Text = "/"
                    x3.total.Enabled = False

                End If
                ' Multiplier labels follow the same flag rules, using trd2 and trh2.
                If chiffremultiple = 1 Then
                    x3.m1.Text = nombrechiffre & " x"
                    x3.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        x3.m3.Text = nombrechiffre & " x"
                        x3.m4.Text = nombrechiffre & " x"

                    End If
                    If trh2 = 1 Then
                        x3.m5.Text = nombrechiffre & " x"
                        x3.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If
        End If

        If trg1 = 0 And trg2 = 0 Then ' Triangles gauches
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle42_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Below snap: the tile's Top must be within ±10 of 53 pixels under
                                ' the placed tile, and its Left within ±10 of the tile's Left.
                                ' Example: ctrl Top 195 and tile Top 253 give 253 − 195 − 53 = 5,
                                ' so the tile snaps to Top 248.
                                If triangle42_2.Top - ctrl.Top - 53 <= 10 And triangle42_2.Top - ctrl.Top - 53 >= -10 And triangle42_2.Left - ctrl.Left <= 10 And triangle42_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' The placed tile's "b" key value becomes chiffre2b, the
                                        ' first-row operand of the x4 window.
                                        chiffre2b = chiffreb
                                        triangle42_2.Top = ctrl.Top + 53 '53
                                        triangle42_2.Left = ctrl.Left
                                        triangle42_2.Enabled = False
                                        trg3 = 1


                                    Else
                                        triangle42_2.Top = triangle42_1.Top
                                        triangle42_2.Left = triangle42_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If


                    Next

                Next
            Next

            ' After a below snap, the left neighbour at exactly Left − 30 is read through its "d"
            ' key, with colour codes 1 or 4.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle42_2.Left - 30 = ctrl2.Left And triangle42_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage() 'coul1,1g
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle42_2.Top = triangle42_1.Top
                                            triangle42_2.Left = triangle42_1.Left
                                            triangle42_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' The right neighbour at exactly Left + 30 is read through its "g" key. Despite the
            ' flag name trh3, it feeds the third row.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle42_2.Left + 30 = ctrl3.Left And triangle42_2.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage() 'coul1,1g
                                            ' chiffreg read after chiffrage is kept as chiffre4g.
                                            ' It is paired with chiffre1d in the third row.
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle42_2.Top = triangle42_1.Top
                                            triangle42_2.Left = triangle42_1.Left
                                            triangle42_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' Final overlap scan for the below phase, using the same exact-position rule and self
            ' exclusion as the other phases.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls 'triangle7 - 10 -10
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle42_2.Top = ctrl4.Top And triangle42_2.Left = ctrl4.Left And ctrl4.Name <> "triangle42_2" Then
                                    triangle42_2.Enabled = True

                                    triangle42_2.Top = triangle42_1.Top
                                    triangle42_2.Left = triangle42_1.Left
                                    triangle42_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next


                Next
            Next


            ' The first row pairs chiffre2b from the tile above with chiffre1h. The second row
            ' pairs the left neighbour's chiffre3d with chiffre1g, and the third row pairs the
            ' right neighbour's chiffre4g with chiffre1d.
            If trg3 = 1 Then
                x4 = New calculseul
                x4.Show()
                If operation = 1 Then
                    x4.chiffre1.Text = chiffre2b
                    x4.chiffre2.Text = chiffre1h
                    x4.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' Subtraction keeps the larger value first. Example: chiffre2b 2 and chiffre1h
                    ' 3 show as 3 − 2.
                    If chiffre2b > chiffre1h Then
                        x4.chiffre1.Text = chiffre2b
                        x4.chiffre2.Text = chiffre1h
                    Else
                        x4.chiffre1.Text = chiffre1h
                        x4.chiffre2.Text = chiffre2b

                    End If

                    x4.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))

                    If mul = 1 Then
                        x4.chiffre1.Text = chiffre2b
                        x4.chiffre2.Text = chiffre1h
                    Else
                        x4.chiffre1.Text = chiffre1h
                        x4.chiffre2.Text = chiffre2b
                    End If


                    x4.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        x4.chiffre1.Text = chiffre2b
                        x4.chiffre2.Text = chiffre1h
                    Else
                        x4.chiffre1.Text = chiffre1h
                        x4.chiffre2.Text = chiffre2b

                    End If


                    x4.signe1.Text = ":"

                End If


                ' The second row is present only when a left neighbour was found with an accepted
                ' colour.
                If trd3 = 1 Then
                    If operation = 1 Then
                        x4.chiffre3.Text = chiffre3d
                        x4.chiffre4.Text = chiffre1g
                        x4.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            x4.chiffre3.Text = chiffre3d
                            x4.chiffre4.Text = chiffre1g
                        Else
                            x4.chiffre3.Text = chiffre1g
                            x4.chiffre4.Text = chiffre3d
                        End If

                        x4.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))

                        If mul = 1 Then
                            x4.chiffre3.Text = chiffre3d
                            x4.chiffre4.Text = chiffre1g
                        Else
                            x4.chiffre3.Text = chiffre1g
                            x4.chiffre4.Text = chiffre3d
                        End If


                        x4.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            x4.chiffre3.Text = chiffre3d
                            x4.chiffre4.Text = chiffre1g
                        Else
                            x4.chiffre3.Text = chiffre1g
                            x4.chiffre4.Text = chiffre3d
                        End If


                        x4.signe2.Text = ":"
                    End If
                End If
                ' The third row comes from the right neighbour; its operand ordering follows the
                ' same four operation rules.
                If trh3 = 1 Then
                    If operation = 1 Then
                        x4.chiffre5.Text = chiffre4g
                        x4.chiffre6.Text = chiffre1d
                        x4.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            x4.chiffre5.Text = chiffre4g
                            x4.chiffre6.Text = chiffre1d
                        Else
                            x4.chiffre5.Text = chiffre1d
                            x4.chiffre6.Text = chiffre4g

                        End If

                        x4.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))

                        If mul = 1 Then
                            x4.chiffre5.Text = chiffre4g
                            x4.chiffre6.Text = chiffre1d
                        Else
                            x4.chiffre5.Text = chiffre1d
                            x4.chiffre6.Text = chiffre4g
                        End If


                        x4.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            x4.chiffre5.Text = chiffre4g
                            x4.chiffre6.Text = chiffre1d
                        Else
                            x4.chiffre5.Text = chiffre1d
                            x4.chiffre6.Text = chiffre4g

                        End If


                        x4.signe3.Text = ":"



                    End If

                End If
                ' Missing rows show "/" and lock their result boxes. The total box is locked only
                ' when both are missing.
                If trd3 = 0 Then
                    x4.chiffre3.Text = "/"
                    x4.chiffre4.Text = "/"
                    x4.resultat2.Text = "/"
                    x4.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    x4.chiffre5.Text = "/"
                    x4.chiffre6.Text = "/"
                    x4.resultat3.Text = "/"
                    x4.resultat3.Enabled = False

                End If
                If trd3 = 0 And trh3 = 0 Then
                    x4.total.Text = "/"
                    x4.total.Enabled = False

                End If
                ' Multiplier labels follow trd3 and trh3 for the optional rows.
                If chiffremultiple = 1 Then
                    x4.m1.Text = nombrechiffre & " x"
                    x4.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        x4.m3.Text = nombrechiffre & " x"
                        x4.m4.Text = nombrechiffre & " x"

                    End If
                    If trh3 = 1 Then
                        x4.m5.Text = nombrechiffre & " x"
                        x4.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If
        End If


        ' No phase snapped, for example when the drop touched no placed tile or was too close to
        ' socle1. The tile is returned beside triangle42_1, and it stays enabled because it was
        ' never disabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle42_2.Top = triangle42_1.Top
            triangle42_2.Left = triangle42_1.Left

        End If
        ' Reached only when a phase snapped and no rejection exited early. The shared counter
        ' grows by one per accepted drop and is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle

        End If

    End Sub
End Class
