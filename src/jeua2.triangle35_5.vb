' Handles a mouse release over the tile triangle35_5 in Panel1. The right button swaps the tile
' for triangle35_6, and any other button tries to dock it beside or above a tile already placed.
' Three placement passes run in order: to the right of a placed tile, then to its left, then above
' it. Each later pass runs only if the earlier ones docked nothing. Side colours come from
' couleur_triangle through the shared fields couleur1 and couleur, and neighbour numbers come from
' chiffrage through chiffre and chiffred, chiffreg or chiffreh. A successful dock opens a
' calculseul exercise form and raises the counter, while a colour mismatch, an overlap or no dock
' sends the tile back to triangle35_2's position.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' As the tests below show, e.button is 1 for the left button and 2 for the right. Any other
    ''' value skips the swap and still runs every drop check, but leaves _mouseDown as it was.
    ''' </summary>
    Private Sub triangle35_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle35_5.MouseUpEvent

        ' There is one exercise form per placement pass, and each is created only when its own
        ' pass docks the tile.
        Dim test As calculseul
        Dim test2 As calculseul
        Dim test3 As calculseul
        ' The right button swaps this tile for triangle35_6, brought in front. The handler leaves
        ' here, so none of the drop checks below run.
        If e.button = 2 Then
            triangle35_5.Visible = False
            triangle35_6.Visible = True
            triangle35_6.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            ' Only the left button clears the drag state here. The docking logic below does not
            ' depend on which non-right button was released.
            _mouseDown = False
        End If
        ' boutton gauche
        trg1 = 0
        ' The tr* flags are class fields, so all nine are cleared on every drop. trgN records that
        ' pass N docked the tile; trdN and trhN record that the side or lower neighbour of that
        ' dock also matched.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own numbers for its g, d and b sides. Each neighbour number is
        ' later paired with the side of this tile that touches it: a tile on the left with 3, one
        ' on the right with 9, one below with 4.
        chiffre1g = 3
        chiffre1d = 9
        chiffre1b = 4
        ' Pass 1 builds each candidate name and compares it with every control in Panel1. That
        ' makes 61 × 3 = 183 full scans of the panel per pass.
        For a = 1 To 61 Step 1
            ' Step 2 from 2 gives suffixes 2, 4 and 6, so only even-suffixed tiles are docking
            ' targets.
            For b = 2 To 6 Step 2
                ' *******d
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled tile counts as placed. Tiles whose Top is not at least one
                        ' tile height above socle1's top are ignored as targets.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 yields the key "coul12_4d" for that tile's d side.
                            ' couleur_triangle reads couleur1, and couleur is read back after it.
                            couleur1 = ("coul" & Mid(triangle, 9, 12) & "d")
                            couleur_triangle()
                            ' The tile's corner must lie within 10 px each way of (ctrl.Left + 30,
                            ' ctrl.Top). With ctrl at Left 100, Top 200, a drop at Left 136, Top
                            ' 195 gives differences 6 and -5 and docks at (130, 200). A drop at
                            ' Left 141 gives 11 and does not dock.
                            If triangle35_5.Top - ctrl.Top <= 10 And triangle35_5.Top - ctrl.Top >= -10 And triangle35_5.Left - (ctrl.Left + 30) <= 10 And triangle35_5.Left - (ctrl.Left + 30) >= -10 Then

                                ' The neighbour's d side faces this tile's g side, and only colour
                                ' 3 or 4 lets the dock stand. Colour 4 is accepted by every side
                                ' test in this handler.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = ("coul" & Mid(triangle, 9, 12) & "d")
                                    ' chiffrage turns the key in chiffre into a number that is
                                    ' read back from chiffred. It is kept as chiffre2d for row 1
                                    ' of the exercise.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The scan does not stop after a dock. Any later target is
                                    ' tested against the snapped position.
                                    triangle35_5.Top = ctrl.Top
                                    triangle35_5.Left = ctrl.Left + 30
                                    ' Disabled is the same state the scans treat as placed, so the
                                    ' snapped tile now counts as occupied.
                                    triangle35_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the tile returns to triangle35_2's
                                    ' position and the handler ends. No form is shown, no later
                                    ' pass runs, and the counter is unchanged.
                                    triangle35_5.Top = triangle35_2.Top
                                    triangle35_5.Left = triangle35_2.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next ' *******g

            Next
        Next
        ' This finds a second neighbour for pass 1: a placed tile exactly 30 px to the right at
        ' the same Top. Exact equality works because the snap above set exact coordinates.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = ("triangle" & c & "_" & d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g side of the tile on the right faces this tile's d side.
                                ' Colours 2 or 4 match.
                                couleur1 = ("coul" & Mid(triangle2, 9, 12) & "g")
                                couleur_triangle()
                                ' With the tile snapped to Left 130, Top 200, only a placed tile
                                ' at exactly Left 160, Top 200 qualifies.
                                If triangle35_5.Left + 30 = ctrl2.Left And triangle35_5.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = ("coul" & Mid(triangle2, 9, 12) & "g")
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' A mismatch here also undoes the first dock. The tile
                                        ' moves back and is re-enabled so it can be dragged again.
                                        triangle35_5.Top = triangle35_2.Top
                                        triangle35_5.Left = triangle35_2.Left
                                        triangle35_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This finds the lower neighbour: a placed tile exactly 53 px below at the same Left,
        ' whose h side must be colour 1 or 4.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = ("triangle" & f & "_" & g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = ("coul" & Mid(triangle3, 9, 12) & "h")
                                couleur_triangle()
                                ' With the tile at Top 200, only a placed tile at Top 253 in the
                                ' same column qualifies.
                                If triangle35_5.Top + 53 = ctrl3.Top And triangle35_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = ("coul" & Mid(triangle3, 9, 12) & "h")
                                        chiffrage()
                                        ' chiffre4h is shared by all three passes for the lower
                                        ' pair. Each pass that matches a lower tile overwrites it.
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle35_5.Top = triangle35_2.Top
                                        triangle35_5.Left = triangle35_2.Left
                                        triangle35_5.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This overlap guard undoes the drop if a placed odd-suffixed tile sits at exactly the
        ' same Top and Left. It compares the tile's current position, so it runs whether or not
        ' pass 1 docked.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = ("triangle" & h & "_" & i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' This tile is itself odd-suffixed and may now be disabled, so the
                            ' name test keeps it from matching its own position.
                            If triangle35_5.Top = ctrl4.Top And triangle35_5.Left = ctrl4.Left And ctrl4.Name <> "triangle35_5" Then
                                triangle35_5.Enabled = True
                                triangle35_5.Top = triangle35_2.Top
                                triangle35_5.Left = triangle35_2.Left
                                triangle35_5.Enabled = True
                                ' Leaving here also skips passes 2 and 3 and the counter update.
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next

        ' Builds the pass 1 exercise. Row 1 pairs the left-hand tile's d number with this tile's
        ' 3.
        If trg1 = 1 Then

            test = New calculseul
            ' The form is shown first and its fields are filled afterwards.
            test.Show()
            ' operation selects the exercise. 1 is addition, 2 is subtraction, 3 is multiplication
            ' in random order, and 4 is division shown as ":". Subtraction and division put the
            ' larger value first.
            If operation = 1 Then
                test.chiffre1.Text = chiffre2d
                test.chiffre2.Text = chiffre1g
                test.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' With the larger value first, a neighbour value of 7 gives "7 - 3" and a
                ' neighbour value of 2 gives "3 - 2".
                If chiffre2d > chiffre1g Then
                    test.chiffre1.Text = chiffre2d
                    test.chiffre2.Text = chiffre1g
                Else
                    test.chiffre1.Text = chiffre1g
                    test.chiffre2.Text = chiffre2d
                End If
                test.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Rnd returns values in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. Each gives one
                ' operand order. Randomize reseeds before every draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    test.chiffre1.Text = chiffre2d
                    test.chiffre2.Text = chiffre1g
                Else
                    test.chiffre1.Text = chiffre1g
                    test.chiffre2.Text = chiffre2d
                End If
                test.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same ordering as subtraction. A neighbour value of 2 gives "3
                ' : 2".
                If chiffre2d > chiffre1g Then
                    test.chiffre1.Text = chiffre2d
                    test.chiffre2.Text = chiffre1g
                Else
                    test.chiffre1.Text = chiffre1g
                    test.chiffre2.Text = chiffre2d
                End If
                test.signe1.Text = ":"
            End If
            ' ***********************d
            If trd1 = 1 Then

                ' Row 2 is filled only when the right-hand neighbour matched. It pairs that tile's
                ' g number with this tile's 9.
                If operation = 1 Then
                    test.chiffre3.Text = chiffre3g
                    test.chiffre4.Text = chiffre1d
                    test.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' A right-hand value of 12 gives "12 - 9"; a value of 5 gives "9 - 5".
                    If chiffre3g > chiffre1d Then
                        test.chiffre3.Text = chiffre3g
                        test.chiffre4.Text = chiffre1d
                    Else
                        test.chiffre3.Text = chiffre1d
                        test.chiffre4.Text = chiffre3g
                    End If

                    test.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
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
            ' *****************************h
            If trh1 = 1 Then

                ' Row 3 is filled only when the lower neighbour matched. It pairs that tile's h
                ' number with this tile's 4.
                If operation = 1 Then
                    test.chiffre5.Text = chiffre4h
                    test.chiffre6.Text = chiffre1b
                    test.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        test.chiffre5.Text = chiffre4h
                        test.chiffre6.Text = chiffre1b
                    Else
                        test.chiffre5.Text = chiffre1b
                        test.chiffre6.Text = chiffre4h
                    End If

                    test.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        test.chiffre5.Text = chiffre4h
                        test.chiffre6.Text = chiffre1b
                    Else
                        test.chiffre5.Text = chiffre1b
                        test.chiffre6.Text = chiffre4h
                    End If
                    test.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        test.chiffre5.Text = chiffre4h
                        test.chiffre6.Text = chiffre1b
                    Else
                        test.chiffre5.Text = chiffre1b
                        test.chiffre6.Text = chiffre4h
                    End If
                    test.signe3.Text = ":"
                End If
            End If
            ' *****************************
            If trd1 = 0 Then
                ' A row with no neighbour shows "/" in both operands and in its result box, and
                ' the result box is disabled.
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
            ' The total box is disabled only when both extra rows are empty. With one extra row it
            ' stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                test.total.Text = "/"
                test.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the operand labels of each filled row are set to
            ' nombrechiffre followed by " x". Labels of empty rows are left untouched.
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

        ' *******************************************************************************
        ' *************BOUTTON DROIT*****************************
        If trg1 = 0 Then
            ' boutton droit
            For a = 1 To 61 Step 1
                ' Pass 2 runs only when pass 1 docked nothing. It docks the tile on the left of a
                ' placed tile, checking that tile's g side.
                For b = 2 To 6 Step 2
                    ' *************************g
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same target rule as pass 1 applies: placed, and higher than one
                            ' tile height above socle1's top.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The key now names the target's g side, since that side faces
                                ' this tile's d side.
                                couleur1 = ("coul" & Mid(triangle, 9, 12) & "g")
                                couleur_triangle()
                                ' The target corner is (ctrl.Left - 30, ctrl.Top) with the same
                                ' ±10 px tolerance. With ctrl at Left 100, drops from Left 60 to
                                ' 80 dock at Left 70.
                                If triangle35_5.Top - ctrl.Top <= 10 And triangle35_5.Top - ctrl.Top >= -10 And triangle35_5.Left - (ctrl.Left - 30) <= 10 And triangle35_5.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Colours 2 or 4 on the target's g side accept the dock; any
                                    ' other colour sends the tile back and ends the handler.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle, 9, 12) & "g")
                                        chiffrage()
                                        ' Kept for row 1 of the pass 2 form, paired with this
                                        ' tile's 9.
                                        chiffre2g = chiffreg
                                        triangle35_5.Top = ctrl.Top
                                        triangle35_5.Left = ctrl.Left - 30
                                        triangle35_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only when this pass docks. It is not
                                        ' cleared at the start of the handler.
                                        gauche = 1
                                    Else
                                        triangle35_5.Top = triangle35_2.Top
                                        triangle35_5.Left = triangle35_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next

            Next

            '  *****************************d
            If trg2 = 1 Then
                ' This finds the second neighbour for pass 2: a placed tile exactly 30 px to the
                ' left at the same Top. Its d side must be colour 3 or 4.
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = ("triangle" & c & "_" & d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle2, 9, 12) & "d")
                                    couleur_triangle()
                                    ' With the tile at Left 70, only a placed tile at exactly Left
                                    ' 40 and the same Top qualifies.
                                    If triangle35_5.Left - 30 = ctrl2.Left And triangle35_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12) & "d")
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' This mismatch also undoes pass 2's dock and
                                            ' re-enables the tile.
                                            triangle35_5.Top = triangle35_2.Top
                                            triangle35_5.Left = triangle35_2.Left
                                            triangle35_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' ********************************h
            If trg2 = 1 Then
                ' The lower-neighbour check is the same as in pass 1, but it sets trh2.
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = ("triangle" & f & "_" & g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle3, 9, 12) & "h")
                                    couleur_triangle()
                                    If triangle35_5.Top + 53 = ctrl3.Top And triangle35_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = ("coul" & Mid(triangle3, 9, 12) & "h")
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle35_5.Top = triangle35_2.Top
                                            triangle35_5.Left = triangle35_2.Left
                                            triangle35_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' The overlap guard repeats against the position left by pass 2, under the same rule
            ' of an exact position match and a different name.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = ("triangle" & h & "_" & i)

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle35_5.Top = ctrl4.Top And triangle35_5.Left = ctrl4.Left And ctrl4.Name <> "triangle35_5" Then
                                    triangle35_5.Enabled = True
                                    triangle35_5.Top = triangle35_2.Top
                                    triangle35_5.Left = triangle35_2.Left
                                    triangle35_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' Builds the pass 2 exercise. Row 1 pairs the right-hand tile's g number with 9, row 2
            ' the left neighbour's d number with 3, and row 3 the lower tile's h number with 4.
            If trg2 = 1 Then


                test2 = New calculseul
                test2.Show()

                ' The operators and operand ordering follow the same rules as the pass 1 form.
                If operation = 1 Then
                    test2.chiffre1.Text = chiffre2g
                    test2.chiffre2.Text = chiffre1d
                    test2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        test2.chiffre1.Text = chiffre2g
                        test2.chiffre2.Text = chiffre1d
                    Else
                        test2.chiffre1.Text = chiffre1d
                        test2.chiffre2.Text = chiffre2g
                    End If
                    test2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        test2.chiffre1.Text = chiffre2g
                        test2.chiffre2.Text = chiffre1d
                    Else
                        test2.chiffre1.Text = chiffre1d
                        test2.chiffre2.Text = chiffre2g
                    End If
                    test2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        test2.chiffre1.Text = chiffre2g
                        test2.chiffre2.Text = chiffre1d
                    Else
                        test2.chiffre1.Text = chiffre1d
                        test2.chiffre2.Text = chiffre2g
                    End If
                    test2.signe1.Text = ":"
                End If

                ' Row 2 is filled only when the left neighbour matched; otherwise it gets the "/"
                ' treatment below.
                If trd2 = 1 Then
                    If operation = 1 Then
                        test2.chiffre3.Text = chiffre3d
                        test2.chiffre4.Text = chiffre1g
                        test2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            test2.chiffre3.Text = chiffre3d
                            test2.chiffre4.Text = chiffre1g
                        Else
                            test2.chiffre3.Text = chiffre1g
                            test2.chiffre4.Text = chiffre3d
                        End If
                        test2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            test2.chiffre3.Text = chiffre3d
                            test2.chiffre4.Text = chiffre1g
                        Else
                            test2.chiffre3.Text = chiffre1g
                            test2.chiffre4.Text = chiffre3d
                        End If
                        test2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            test2.chiffre3.Text = chiffre3d
                            test2.chiffre4.Text = chiffre1g
                        Else
                            test2.chiffre3.Text = chiffre1g
                            test2.chiffre4.Text = chiffre3d
                        End If
                        test2.signe2.Text = ":"
                    End If
                End If

                ' Row 3 uses chiffre4h, which pass 2 set when it found a lower tile.
                If trh2 = 1 Then
                    If operation = 1 Then
                        test2.chiffre5.Text = chiffre4h
                        test2.chiffre6.Text = chiffre1b
                        test2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            test2.chiffre5.Text = chiffre4h
                            test2.chiffre6.Text = chiffre1b
                        Else
                            test2.chiffre5.Text = chiffre1b
                            test2.chiffre6.Text = chiffre4h
                        End If
                        test2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            test2.chiffre5.Text = chiffre4h
                            test2.chiffre6.Text = chiffre1b
                        Else
                            test2.chiffre5.Text = chiffre1b
                            test2.chiffre6.Text = chiffre4h
                        End If
                        test2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            test2.chiffre5.Text = chiffre4h
                            test2.chiffre6.Text = chiffre1b
                        Else
                            test2.chiffre5.Text = chiffre1b
                            test2.chiffre6.Text = chiffre4h
                        End If
                        test2.signe3.Text = ":"
                    End If
                End If
                ' Empty rows are blanked and disabled exactly as for the pass 1 form.
                If trd2 = 0 Then
                    test2.chiffre3.Text = "/"
                    test2.chiffre4.Text = "/"
                    test2.resultat2.Text = "/"
                    test2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    test2.chiffre5.Text = "/"
                    test2.chiffre6.Text = "/"
                    test2.resultat3.Text = "/"
                    test2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    test2.total.Text = "/"
                    test2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    test2.m1.Text = nombrechiffre & " x"
                    test2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        test2.m3.Text = nombrechiffre & " x"
                        test2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        test2.m5.Text = nombrechiffre & " x"
                        test2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' ****************************************************************
        'pour le droit sur du triangle ou du losange des cases g et d 
        If trg1 = 0 And trg2 = 0 Then
            ' Pass 3 runs only when neither side pass docked. It places the tile 53 px above a
            ' placed tile whose h side is colour 1 or 4.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = ("coul" & Mid(triangle, 9, 12) & "h")
                                couleur_triangle()
                                ' Top - ctrl.Top + 53 within ±10 means Top is within 10 px of
                                ' ctrl.Top - 53. With ctrl.Top 300 the target is 247, and a drop
                                ' at Top 250 gives 3 and docks.
                                If triangle35_5.Top - ctrl.Top + 53 <= 10 And triangle35_5.Top - ctrl.Top + 53 >= -10 And triangle35_5.Left - ctrl.Left <= 10 And triangle35_5.Left - ctrl.Left >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle, 9, 12) & "h")
                                        chiffrage()
                                        ' Kept for row 1 of the pass 3 form, paired with this
                                        ' tile's 4.
                                        chiffre2h = chiffreh
                                        ' The tile takes the target's Left exactly, so the column
                                        ' is aligned as well as the row.
                                        triangle35_5.Top = ctrl.Top - 53
                                        triangle35_5.Left = ctrl.Left
                                        triangle35_5.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle35_5.Top = triangle35_2.Top
                                        triangle35_5.Left = triangle35_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    '  *******************************d
                Next
            Next
            If trg3 = 1 Then
                ' Side neighbours for pass 3: first a tile 30 px to the left whose d side is
                ' colour 3 or 4. Either mismatch undoes the dock.
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = ("triangle" & c & "_" & d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle2, 9, 12) & "d")
                                    couleur_triangle()
                                    If triangle35_5.Left - 30 = ctrl2.Left And triangle35_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12) & "d")
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle35_5.Top = triangle35_2.Top
                                            triangle35_5.Left = triangle35_2.Left
                                            triangle35_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next

            End If
            ' Then a tile 30 px to the right whose g side is colour 2 or 4. A match here also sets
            ' trd3.
            If trg3 = 1 Then
                ' *****************************************g
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = ("triangle" & f & "_" & g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle3, 9, 12) & "g")
                                    couleur_triangle()
                                    If triangle35_5.Left + 30 = ctrl3.Left And triangle35_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12) & "g")
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle35_5.Top = triangle35_2.Top
                                            triangle35_5.Left = triangle35_2.Left
                                            triangle35_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap guard checks the position left by pass 3.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = ("triangle" & h & "_" & i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle35_5.Top = ctrl4.Top And triangle35_5.Left = ctrl4.Left And ctrl4.Name <> "triangle35_5" Then
                                    triangle35_5.Enabled = True
                                    triangle35_5.Top = triangle35_2.Top
                                    triangle35_5.Left = triangle35_2.Left
                                    triangle35_5.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' Builds the pass 3 exercise. Row 1 pairs the lower tile's h number with this tile's
            ' 4.
            If trg3 = 1 Then
                test3 = New calculseul
                test3.Show()

                If operation = 1 Then
                    test3.chiffre1.Text = chiffre2h
                    test3.chiffre2.Text = chiffre1b
                    test3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        test3.chiffre1.Text = chiffre2h
                        test3.chiffre2.Text = chiffre1b
                    Else
                        test3.chiffre1.Text = chiffre1b
                        test3.chiffre2.Text = chiffre2h
                    End If
                    test3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        test3.chiffre1.Text = chiffre2h
                        test3.chiffre2.Text = chiffre1b
                    Else
                        test3.chiffre1.Text = chiffre1b
                        test3.chiffre2.Text = chiffre2h
                    End If
                    test3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        test3.chiffre1.Text = chiffre2h
                        test3.chiffre2.Text = chiffre1b
                    Else
                        test3.chiffre1.Text = chiffre1b
                        test3.chiffre2.Text = chiffre2h
                    End If
                    test3.signe1.Text = ":"
                End If

                ' Row 2 pairs chiffre3d with 3 and is filled whenever trd3 is 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        test3.chiffre3.Text = chiffre3d
                        test3.chiffre4.Text = chiffre1g
                        test3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            test3.chiffre3.Text = chiffre3d
                            test3.chiffre4.Text = chiffre1g
                        Else
                            test3.chiffre3.Text = chiffre1g
                            test3.chiffre4.Text = chiffre3d
                        End If
                        test3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            test3.chiffre3.Text = chiffre3d
                            test3.chiffre4.Text = chiffre1g
                        Else
                            test3.chiffre3.Text = chiffre1g
                            test3.chiffre4.Text = chiffre3d
                        End If
                        test3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            test3.chiffre3.Text = chiffre3d
                            test3.chiffre4.Text = chiffre1g
                        Else
                            test3.chiffre3.Text = chiffre1g
                            test3.chiffre4.Text = chiffre3d
                        End If
                        test3.signe2.Text = ":"
                    End If
                End If

                ' Row 3 depends on trh3, which was cleared at the start and is not set by pass 3.
                If trh3 = 1 Then
                    If operation = 1 Then
                        test3.chiffre5.Text = chiffre4h
                        test3.chiffre6.Text = chiffre1b
                        test3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            test3.chiffre5.Text = chiffre4h
                            test3.chiffre6.Text = chiffre1b
                        Else
                            test3.chiffre5.Text = chiffre1b
                            test3.chiffre6.Text = chiffre4h
                        End If
                        test3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            test3.chiffre5.Text = chiffre4h
                            test3.chiffre6.Text = chiffre1b
                        Else
                            test3.chiffre5.Text = chiffre1b
                            test3.chiffre6.Text = chiffre4h
                        End If
                        test3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            test3.chiffre5.Text = chiffre4h
                            test3.chiffre6.Text = chiffre1b
                        Else
                            test3.chiffre5.Text = chiffre1b
                            test3.chiffre6.Text = chiffre4h
                        End If
                        test3.signe3.Text = ":"
                    End If
                End If
                ' Empty rows are blanked and the total is disabled by the same rules as the other
                ' two forms.
                If trd3 = 0 Then
                    test3.chiffre3.Text = "/"
                    test3.chiffre4.Text = "/"
                    test3.resultat2.Text = "/"
                    test3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    test3.chiffre5.Text = "/"
                    test3.chiffre6.Text = "/"
                    test3.resultat3.Text = "/"
                    test3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    test3.total.Text = "/"
                    test3.total.Enabled = False
                End If
                ' The operand prefixes follow the same chiffremultiple rule as the other forms.
                If chiffremultiple = 1 Then
                    test3.m1.Text = nombrechiffre & " x"
                    test3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        test3.m3.Text = nombrechiffre & " x"
                        test3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        test3.m5.Text = nombrechiffre & " x"
                        test3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' Any pass that got this far without leaving counts one placed tile. The running total is
        ' shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' If no pass docked, the tile goes back to triangle35_2's position. Its Enabled state is
        ' not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle35_5.Top = triangle35_2.Top
            triangle35_5.Left = triangle35_2.Left
        End If


    End Sub
End Class
