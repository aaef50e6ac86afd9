' Handles the release of the tile triangle4_4 on this form. It snaps the tile against an already
' placed tile and builds an arithmetic exercise from the sides that touch. A disabled control
' named triangleN_M in Panel1 counts as placed, and three attachment modes are tried in order:
' right of a placed tile, left of one, then below one. Each join checks the touching side's colour
' code through couleur_triangle and reads its number through chiffrage, after which exact-position
' scans look for extra neighbours and an overlap scan rejects drops onto another placed tile. A
' successful placement opens a calculseul form with one to three operations chosen by the shared
' operation value, then increments the placement counter; every rejection returns the tile to
' triangle4_1's position and leaves through Exit Sub.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The handler works through module-level state. operation, chiffremultiple, nombrechiffre and
    ''' compteurtriangle are read but not set here, while the tr* flags, the chiffre* numbers,
    ''' couleur1, chiffre and couleur are overwritten during the call. couleur_triangle and
    ''' chiffrage take no arguments, so couleur1 or chiffre is assigned right before each call and
    ''' couleur, chiffred, chiffreg or chiffreb is read right after it; keep that order when
    ''' changing any scan.
    ''' </summary>
    Private Sub triangle4_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle4_4.MouseUpEvent

        ' e.button follows the ActiveX mouse constants: 2 is the right button and 1 the left. The
        ' right click swaps the visible tile for triangle4_5 and returns, so the placement checks
        ' below do not run.
        If e.button = 2 Then
            triangle4_4.Visible = False
            triangle4_5.Visible = True
            triangle4_5.BringToFront()
            Exit Sub

        End If

        ' Any button other than 2 goes on to the placement checks, but only button 1 clears
        ' _mouseDown.
        If e.button = 1 Then
            ' The flag is cleared before any of the Exit Sub paths below, so it is reset whether
            ' the drop is accepted or rejected.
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

        ' These are this tile's own side numbers. chiffre1g is paired with a tile touching on the
        ' left, chiffre1d with a tile on the right and chiffre1h with a tile above, each as the
        ' second half of a calculator row.
        chiffre1g = 6
        chiffre1d = 1
        chiffre1h = 8

        ' First attachment mode: the tile lands 30 pixels to the right of a placed tile. The loops
        ' build the 183 names triangle1_1 to triangle61_5 whose second number is odd (1, 3, 5),
        ' and only those tiles are considered as anchors. A name with no matching control is
        ' simply skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                ' Panel1.Controls is walked in full for every name, so a scan costs 183 passes
                ' over the panel's controls.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' The height test allows snapping only while the tile's Top is above
                        ' socle1.Top minus one triangle1_1 height. With socle1.Top 500 and a
                        ' height of 50, a Top of 449 passes and 450 does not.
                        If ctrl.Enabled = False And triangle4_4.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the 8-character prefix "triangle", so
                            ' triangle12_3 gives "coul12_3d". The length of 12 just takes whatever
                            ' remains. The suffix letter names the side of the placed tile being
                            ' tested.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()

                            ' Snap window of plus or minus 10 pixels around the spot 30 pixels
                            ' right of the anchor at the same Top. With the anchor at Left 100,
                            ' Top 200, a drop at Left 137, Top 195 gives 137 − 130 = 7 and 195 −
                            ' 200 = −5. Both are inside the window, so the tile snaps to Left 130,
                            ' Top 200.
                            If triangle4_4.Top - ctrl.Top <= 10 And triangle4_4.Top - ctrl.Top >= -10 And triangle4_4.Left - (ctrl.Left + 30) <= 10 And triangle4_4.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only colour codes 2 and 4 accept a join on the anchor's d side.
                                ' Every accepted colour pair in this handler includes 4.
                                If couleur = 2 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    ' chiffrage receives the same coul…d key through chiffre, and
                                    ' its result is taken from chiffred on the next line.
                                    Call chiffrage()

                                    ' chiffre2d becomes the first operand of calculator row 1,
                                    ' opposite chiffre1g.
                                    chiffre2d = chiffred

                                    ' Snapping overwrites the dropped position, so the
                                    ' exact-equality scans that follow measure from the
                                    ' anchor-aligned spot.
                                    triangle4_4.Top = ctrl.Top

                                    triangle4_4.Left = ctrl.Left + 30

                                    ' Disabling marks the tile as placed, which is the marker
                                    ' every scan here tests. The loop does not stop at this match:
                                    ' the remaining names are still compared, now against the
                                    ' snapped position.
                                    triangle4_4.Enabled = False

                                    trg1 = 1

                                Else

                                    ' Wrong colour: the tile returns to triangle4_1's position and
                                    ' the handler leaves before the calculator and the counter.
                                    ' Enabled is not touched on this path.
                                    triangle4_4.Top = triangle4_1.Top
                                    triangle4_4.Left = triangle4_1.Left

                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next

            Next

        Next

        ' Extra neighbour on the right for this mode. Because the tile has already snapped, the
        ' positions are compared exactly rather than within a window.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' The g suffix tests the neighbour's left side, which touches this
                                ' tile's right side, so its number later pairs with chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()

                                ' With the tile at Left 130, Top 200, a placed tile at Left 160,
                                ' Top 200 matches, while one at Left 161 does not.
                                If triangle4_4.Left + 30 = ctrl2.Left And triangle4_4.Top = ctrl2.Top Then

                                    ' Colour 3 or 4 accepts the g side. Any other code undoes the
                                    ' whole placement, not just this neighbour.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        Call chiffrage()

                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else

                                        ' Undoing the snap restores both the position and Enabled,
                                        ' so the tile no longer counts as placed.
                                        triangle4_4.Top = triangle4_1.Top
                                        triangle4_4.Left = triangle4_1.Left
                                        triangle4_4.Enabled = True

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next

        End If

        ' Extra neighbour above: a placed tile exactly 53 pixels higher at the same Left. With the
        ' tile at Top 200, that tile must sit at Top 147.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                Call couleur_triangle()

                                If triangle4_4.Top - 53 = ctrl3.Top And triangle4_4.Left = ctrl3.Left Then

                                    ' The b side of the tile above must have colour 1 or 4. Its
                                    ' number goes to chiffre4b, which is paired with chiffre1h in
                                    ' row 3.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else

                                        triangle4_4.Top = triangle4_1.Top
                                        triangle4_4.Left = triangle4_1.Left
                                        triangle4_4.Enabled = True

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next

        End If


        ' Overlap scan over the even-numbered names (_2, _4, _6). If another placed tile occupies
        ' exactly the same Top and Left, the placement is undone and the handler exits, so no
        ' calculator opens and the counter is unchanged.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' triangle4_4 is itself one of the even-numbered names and is disabled
                            ' once snapped, so without the name test it would match itself.
                            If triangle4_4.Top = ctrl4.Top And triangle4_4.Left = ctrl4.Left And ctrl4.Name <> "triangle4_4" Then

                                triangle4_4.Enabled = True
                                triangle4_4.Top = triangle4_1.Top
                                triangle4_4.Left = triangle4_1.Left
                                triangle4_4.Enabled = True

                                Exit Sub

                            End If
                        End If
                    End If
                Next

            Next

        Next

        ' Show returns immediately, so the fields below are filled after the form is already on
        ' screen. Each accepted placement creates its own calculseul instance.
        If trg1 = 1 Then    'On affiche la calculatrice pour le premier triangle (gauche)

            Dim calculatrice As New calculseul

            calculatrice.Show()

            ' operation selects the exercise by the sign it writes: 1 is +, 2 is −, 3 is x and 4
            ' is :. Any other value leaves row 1's operands and sign as the form created them.
            If operation = 1 Then

                ' For addition the anchor's number always comes first.
                calculatrice.chiffre1.Text = chiffre2d
                calculatrice.chiffre2.Text = chiffre1g
                calculatrice.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For subtraction the larger number goes first. On a tie the Else branch puts
                ' chiffre1g first. For example, chiffre2d 3 and chiffre1g 6 give 6 − 3.
                If chiffre2d > chiffre1g Then

                    calculatrice.chiffre1.Text = chiffre2d
                    calculatrice.chiffre2.Text = chiffre1g
                Else

                    calculatrice.chiffre1.Text = chiffre1g
                    calculatrice.chiffre2.Text = chiffre2d
                End If

                calculatrice.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Multiplication shows the factors in random order. Rnd is in [0, 1), so 2 * Rnd +
                ' 1 is in [1, 3) and Int yields 1 or 2 with equal chance. Randomize reseeds from
                ' the system timer before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then

                    calculatrice.chiffre1.Text = chiffre2d
                    calculatrice.chiffre2.Text = chiffre1g
                Else

                    calculatrice.chiffre1.Text = chiffre1g
                    calculatrice.chiffre2.Text = chiffre2d
                End If

                calculatrice.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division also puts the larger number first, so 2 and 8 are shown as 8 : 2.
                If chiffre2d > chiffre1g Then

                    calculatrice.chiffre1.Text = chiffre2d
                    calculatrice.chiffre2.Text = chiffre1g
                Else

                    calculatrice.chiffre1.Text = chiffre1g
                    calculatrice.chiffre2.Text = chiffre2d
                End If

                calculatrice.signe1.Text = ":"

            End If

            ' Row 2 is filled only if the right-hand neighbour was found. It pairs chiffre3g with
            ' chiffre1d and uses the same per-operation ordering rules as row 1.
            If trd1 = 1 Then

                If operation = 1 Then

                    calculatrice.chiffre3.Text = chiffre3g
                    calculatrice.chiffre4.Text = chiffre1d
                    calculatrice.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then

                        calculatrice.chiffre3.Text = chiffre3g
                        calculatrice.chiffre4.Text = chiffre1d
                    Else

                        calculatrice.chiffre3.Text = chiffre1d
                        calculatrice.chiffre4.Text = chiffre3g
                    End If

                    calculatrice.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calculatrice.chiffre3.Text = chiffre3g
                        calculatrice.chiffre4.Text = chiffre1d
                    Else

                        calculatrice.chiffre3.Text = chiffre1d
                        calculatrice.chiffre4.Text = chiffre3g
                    End If

                    calculatrice.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then

                        calculatrice.chiffre3.Text = chiffre3g
                        calculatrice.chiffre4.Text = chiffre1d
                    Else

                        calculatrice.chiffre3.Text = chiffre1d
                        calculatrice.chiffre4.Text = chiffre3g
                    End If

                    calculatrice.signe2.Text = ":"

                End If
            End If

            ' Row 3 is filled only if the tile above was found. It pairs chiffre4b with chiffre1h.
            If trh1 = 1 Then

                If operation = 1 Then

                    calculatrice.chiffre5.Text = chiffre4b
                    calculatrice.chiffre6.Text = chiffre1h
                    calculatrice.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then

                        calculatrice.chiffre5.Text = chiffre4b
                        calculatrice.chiffre6.Text = chiffre1h
                    Else

                        calculatrice.chiffre5.Text = chiffre1h
                        calculatrice.chiffre6.Text = chiffre4b
                    End If

                    calculatrice.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calculatrice.chiffre5.Text = chiffre4b
                        calculatrice.chiffre6.Text = chiffre1h
                    Else

                        calculatrice.chiffre5.Text = chiffre1h
                        calculatrice.chiffre6.Text = chiffre4b
                    End If

                    calculatrice.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then

                        calculatrice.chiffre5.Text = chiffre4b
                        calculatrice.chiffre6.Text = chiffre1h
                    Else

                        calculatrice.chiffre5.Text = chiffre1h
                        calculatrice.chiffre6.Text = chiffre4b
                    End If

                    calculatrice.signe3.Text = ":"

                End If
            End If

            ' A row with no neighbour shows "/" in its operands and result, and its result box is
            ' disabled so it cannot be answered.
            If trd1 = 0 Then

                calculatrice.chiffre3.Text = "/"
                calculatrice.chiffre4.Text = "/"
                calculatrice.resultat2.Text = "/"
                calculatrice.resultat2.Enabled = False

            End If

            If trh1 = 0 Then

                calculatrice.chiffre5.Text = "/"
                calculatrice.chiffre6.Text = "/"
                calculatrice.resultat3.Text = "/"
                calculatrice.resultat3.Enabled = False

            End If

            ' With neither extra neighbour, the total box is disabled as well, leaving row 1 as
            ' the only exercise.
            If trd1 = 0 And trh1 = 0 Then

                calculatrice.total.Text = "/"
                calculatrice.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each operand label of a filled row gets nombrechiffre
            ' followed by " x" as a prefix. The labels of "/" rows are left as they are.
            If chiffremultiple = 1 Then

                calculatrice.m1.Text = nombrechiffre & " x"
                calculatrice.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then

                    calculatrice.m3.Text = nombrechiffre & " x"
                    calculatrice.m4.Text = nombrechiffre & " x"

                End If

                If trh1 = 1 Then

                    calculatrice.m5.Text = nombrechiffre & " x"
                    calculatrice.m6.Text = nombrechiffre & " x"

                End If
            End If
        End If

        ' Second attachment mode, tried only when the first did not snap: the tile lands 30 pixels
        ' to the left of a placed tile. The anchor's g side then meets this tile's right side,
        ' whose number is chiffre1d. The first scan uses the same window and height test, centred
        ' on ctrl.Left − 30.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle4_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()

                                ' With the anchor at Left 100, Top 200, a drop at Left 65, Top 208
                                ' gives 65 − 70 = −5 and 8, so the tile snaps to Left 70, Top 200.
                                If triangle4_4.Top - ctrl.Top <= 10 And triangle4_4.Top - ctrl.Top >= -10 And triangle4_4.Left - (ctrl.Left - 30) <= 10 And triangle4_4.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Colour 3 or 4 accepts the anchor's g side. Its number is
                                    ' read from chiffreg into chiffre2g, the first operand of row
                                    ' 1.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()


                                        chiffre2g = chiffreg

                                        triangle4_4.Top = ctrl.Top

                                        triangle4_4.Left = ctrl.Left - 30

                                        triangle4_4.Enabled = False

                                        trg2 = 1
                                        ' gauche is set only in this mode and is not read anywhere
                                        ' in this handler.
                                        gauche = 1


                                    Else

                                        ' As in the first mode, a wrong colour on the anchor sends
                                        ' the tile home and exits without changing Enabled.
                                        triangle4_4.Top = triangle4_1.Top
                                        triangle4_4.Left = triangle4_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next

            ' Extra neighbour on the left: a placed tile exactly 30 pixels left at the same Top.
            ' Its d side must have colour 2 or 4, and its number goes to chiffre3d, paired with
            ' chiffre1g.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()

                                    ' With the tile at Left 70, Top 200, the left neighbour must
                                    ' be at Left 40, Top 200.
                                    If triangle4_4.Left - 30 = ctrl2.Left And triangle4_4.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            Call chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else

                                            triangle4_4.Top = triangle4_1.Top
                                            triangle4_4.Left = triangle4_1.Left
                                            triangle4_4.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next

                ' Extra neighbour above for this mode, with the same 53-pixel rule, colour test
                ' and chiffre4b target as in the first mode.
                If trg2 = 1 Then

                    For f = 1 To 61
                        For g = 1 To 5 Step 2
                            triangle3 = "triangle" & f & "_" & g

                            For Each ctrl3 In Panel1.Controls
                                If ctrl3.Name = triangle3 Then

                                    If ctrl3.Enabled = False Then

                                        couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                        Call couleur_triangle()

                                        ' With the tile at Left 70, Top 200, this needs a placed
                                        ' tile at Left 70, Top 147.
                                        If triangle4_4.Top - 53 = ctrl3.Top And triangle4_4.Left = ctrl3.Left Then

                                            If couleur = 1 Or couleur = 4 Then

                                                chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                                Call chiffrage()
                                                chiffre4b = chiffreb

                                                trh2 = 1

                                            Else

                                                triangle4_4.Top = triangle4_1.Top
                                                triangle4_4.Left = triangle4_1.Left
                                                triangle4_4.Enabled = True

                                                Exit Sub

                                            End If
                                        End If
                                    End If
                                End If
                            Next

                        Next

                    Next

                End If
            End If

            ' Overlap scan for this mode. It also runs when this mode did not snap, so an
            ' unsnapped drop lying exactly on a placed even-numbered tile is sent home here too.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle4_4.Top = ctrl4.Top And triangle4_4.Left = ctrl4.Left And ctrl4.Name <> "triangle4_4" Then

                                    triangle4_4.Enabled = True
                                    triangle4_4.Top = triangle4_1.Top
                                    triangle4_4.Left = triangle4_1.Left
                                    triangle4_4.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next

                Next

            Next

            ' Same layout as the first calculator. Here row 1 pairs chiffre2g with chiffre1d, row
            ' 2 pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4b with chiffre1h.
            If trg2 = 1 Then    'On affiche la calculatrice pour le second triangle

                Dim calculatrice As New calculseul

                calculatrice.Show()

                If operation = 1 Then

                    calculatrice.chiffre1.Text = chiffre2g
                    calculatrice.chiffre2.Text = chiffre1d
                    calculatrice.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Larger number first for subtraction. A tie falls to the Else branch, which
                    ' puts chiffre1d first.
                    If chiffre2g > chiffre1d Then

                        calculatrice.chiffre1.Text = chiffre2g
                        calculatrice.chiffre2.Text = chiffre1d


                    Else

                        calculatrice.chiffre1.Text = chiffre1d
                        calculatrice.chiffre2.Text = chiffre2g

                    End If

                    calculatrice.signe1.Text = "-"

                ElseIf operation = 3 Then

                    ' Random factor order, drawn the same way as in the first calculator.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calculatrice.chiffre1.Text = chiffre2g
                        calculatrice.chiffre2.Text = chiffre1d

                    Else

                        calculatrice.chiffre1.Text = chiffre1d
                        calculatrice.chiffre2.Text = chiffre2g

                    End If

                    calculatrice.signe1.Text = "x"

                ElseIf operation = 4 Then

                    ' Larger number first for division, with ties putting chiffre1d first.
                    If chiffre2g > chiffre1d Then

                        calculatrice.chiffre1.Text = chiffre2g
                        calculatrice.chiffre2.Text = chiffre1d

                    Else

                        calculatrice.chiffre1.Text = chiffre1d
                        calculatrice.chiffre2.Text = chiffre2g

                    End If

                    calculatrice.signe1.Text = ":"

                End If

                ' Row 2 appears only when the left neighbour was found.
                If trd2 = 1 Then

                    If operation = 1 Then

                        calculatrice.chiffre3.Text = chiffre3d
                        calculatrice.chiffre4.Text = chiffre1g
                        calculatrice.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        ' On a tie, chiffre1g goes first.
                        If chiffre3d > chiffre1g Then

                            calculatrice.chiffre3.Text = chiffre3d
                            calculatrice.chiffre4.Text = chiffre1g


                        Else

                            calculatrice.chiffre3.Text = chiffre1g
                            calculatrice.chiffre4.Text = chiffre3d

                        End If

                        calculatrice.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calculatrice.chiffre3.Text = chiffre3d
                            calculatrice.chiffre4.Text = chiffre1g

                        Else

                            calculatrice.chiffre3.Text = chiffre1g
                            calculatrice.chiffre4.Text = chiffre3d

                        End If

                        calculatrice.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calculatrice.chiffre3.Text = chiffre3d
                            calculatrice.chiffre4.Text = chiffre1g

                        Else

                            calculatrice.chiffre3.Text = chiffre1g
                            calculatrice.chiffre4.Text = chiffre3d

                        End If

                        calculatrice.signe2.Text = ":"

                    End If
                End If

                ' Row 3 appears only when the tile above was found.
                If trh2 = 1 Then

                    If operation = 1 Then

                        calculatrice.chiffre5.Text = chiffre4b
                        calculatrice.chiffre6.Text = chiffre1h
                        calculatrice.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then

                            calculatrice.chiffre5.Text = chiffre4b
                            calculatrice.chiffre6.Text = chiffre1h

                        Else

                            calculatrice.chiffre5.Text = chiffre1h
                            calculatrice.chiffre6.Text = chiffre4b

                        End If

                        calculatrice.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calculatrice.chiffre5.Text = chiffre4b
                            calculatrice.chiffre6.Text = chiffre1h

                        Else

                            calculatrice.chiffre5.Text = chiffre1h
                            calculatrice.chiffre6.Text = chiffre4b

                        End If

                        calculatrice.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then

                            calculatrice.chiffre5.Text = chiffre4b
                            calculatrice.chiffre6.Text = chiffre1h

                        Else

                            calculatrice.chiffre5.Text = chiffre1h
                            calculatrice.chiffre6.Text = chiffre4b

                        End If

                        calculatrice.signe3.Text = ":"

                    End If
                End If

                ' Rows without a neighbour are blanked with "/" and locked, as in the first
                ' calculator.
                If trd2 = 0 Then

                    calculatrice.chiffre3.Text = "/"
                    calculatrice.chiffre4.Text = "/"
                    calculatrice.resultat2.Text = "/"
                    calculatrice.resultat2.Enabled = False

                End If

                If trh2 = 0 Then

                    calculatrice.chiffre5.Text = "/"
                    calculatrice.chiffre6.Text = "/"
                    calculatrice.resultat3.Text = "/"
                    calculatrice.resultat3.Enabled = False

                End If

                ' The total box is locked only when both extra rows are empty.
                If trd2 = 0 And trh2 = 0 Then

                    calculatrice.total.Text = "/"
                    calculatrice.total.Enabled = False

                End If

                ' The operand-label prefix applies only to rows that are filled.
                If chiffremultiple = 1 Then

                    calculatrice.m1.Text = nombrechiffre & " x"
                    calculatrice.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then

                        calculatrice.m3.Text = nombrechiffre & " x"
                        calculatrice.m4.Text = nombrechiffre & " x"

                    End If

                    If trh2 = 1 Then

                        calculatrice.m5.Text = nombrechiffre & " x"
                        calculatrice.m6.Text = nombrechiffre & " x"

                    End If

                End If
            End If
        End If

        ' Third attachment mode, tried only when neither side join snapped: the tile sits 53
        ' pixels below a placed tile, whose b side meets chiffre1h. With the anchor at Left 100,
        ' Top 200, a drop at Left 104, Top 250 gives 250 − 200 − 53 = −3 and 4. Both are inside
        ' the window, so the tile snaps to Left 100, Top 253.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle4_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                Call couleur_triangle()

                                If triangle4_4.Top - ctrl.Top - 53 <= 10 And triangle4_4.Top - ctrl.Top - 53 >= -10 And triangle4_4.Left - ctrl.Left <= 10 And triangle4_4.Left - ctrl.Left >= -10 Then

                                    ' Colour 1 or 4 is required on the anchor's b side. Its number
                                    ' goes to chiffre2b for row 1.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle4_4.Top = ctrl.Top + 53
                                        triangle4_4.Left = ctrl.Left
                                        ' Disabling marks the tile as placed. The later side scans
                                        ' then compare against the snapped Left and Top.
                                        triangle4_4.Enabled = False

                                        trg3 = 1


                                    Else

                                        triangle4_4.Top = triangle4_1.Top
                                        triangle4_4.Left = triangle4_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next

            ' Left neighbour for this mode: a placed tile exactly 30 pixels left whose d side has
            ' colour 2 or 4. Its number goes to chiffre3d, paired with chiffre1g. No scan above is
            ' made in this mode, since the tile exactly 53 pixels above is the anchor itself.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()

                                    ' With the tile at Left 100, Top 253, the left neighbour must
                                    ' be at Left 70, Top 253.
                                    If triangle4_4.Left - 30 = ctrl2.Left And triangle4_4.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            Call chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else

                                            triangle4_4.Top = triangle4_1.Top
                                            triangle4_4.Left = triangle4_1.Left
                                            triangle4_4.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next

            End If

            ' Right neighbour for this mode: a placed tile exactly 30 pixels right whose g side
            ' has colour 3 or 4. Its number goes to chiffre4g and fills row 3, paired with
            ' chiffre1d.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    Call couleur_triangle()

                                    ' With the tile at Left 100, Top 253, the right neighbour must
                                    ' be at Left 130, Top 253.
                                    If triangle4_4.Left + 30 = ctrl3.Left And triangle4_4.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            Call chiffrage()

                                            chiffre4g = chiffreg

                                            trh3 = 1

                                        Else

                                            triangle4_4.Top = triangle4_1.Top
                                            triangle4_4.Left = triangle4_1.Left
                                            triangle4_4.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next

            End If

            ' Last overlap scan, with the same rules and self-exclusion as in the earlier modes.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle4_4.Top = ctrl4.Top And triangle4_4.Left = ctrl4.Left And ctrl4.Name <> "triangle4_4" Then

                                    triangle4_4.Enabled = True
                                    triangle4_4.Top = triangle4_1.Top
                                    triangle4_4.Left = triangle4_1.Left
                                    triangle4_4.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next

                Next

            Next

            ' Row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d with chiffre1g, and row
            ' 3 pairs chiffre4g with chiffre1d. In this mode row 3 therefore holds the right-hand
            ' neighbour rather than a tile above.
            If trg3 = 1 Then    'On affiche la calculatrice pour le troisième triangle

                Dim calculatrice As New calculseul

                calculatrice.Show()

                If operation = 1 Then

                    calculatrice.chiffre1.Text = chiffre2b
                    calculatrice.chiffre2.Text = chiffre1h
                    calculatrice.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Larger number first. A tie puts chiffre1h first.
                    If chiffre2b > chiffre1h Then

                        calculatrice.chiffre1.Text = chiffre2b
                        calculatrice.chiffre2.Text = chiffre1h

                    Else

                        calculatrice.chiffre1.Text = chiffre1h
                        calculatrice.chiffre2.Text = chiffre2b

                    End If

                    calculatrice.signe1.Text = "-"

                ElseIf operation = 3 Then

                    ' Random factor order, drawn as in the other calculators.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        calculatrice.chiffre1.Text = chiffre2b
                        calculatrice.chiffre2.Text = chiffre1h

                    Else

                        calculatrice.chiffre1.Text = chiffre1h
                        calculatrice.chiffre2.Text = chiffre2b

                    End If

                    calculatrice.signe1.Text = "x"

                ElseIf operation = 4 Then

                    ' Larger number first for division, with ties putting chiffre1h first.
                    If chiffre2b > chiffre1h Then

                        calculatrice.chiffre1.Text = chiffre2b
                        calculatrice.chiffre2.Text = chiffre1h

                    Else

                        calculatrice.chiffre1.Text = chiffre1h
                        calculatrice.chiffre2.Text = chiffre2b

                    End If

                    calculatrice.signe1.Text = ":"

                End If

                ' Row 2 appears only when the left neighbour was found.
                If trd3 = 1 Then

                    If operation = 1 Then

                        calculatrice.chiffre3.Text = chiffre3d
                        calculatrice.chiffre4.Text = chiffre1g
                        calculatrice.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            calculatrice.chiffre3.Text = chiffre3d
                            calculatrice.chiffre4.Text = chiffre1g

                        Else

                            calculatrice.chiffre3.Text = chiffre1g
                            calculatrice.chiffre4.Text = chiffre3d

                        End If
                        calculatrice.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calculatrice.chiffre3.Text = chiffre3d
                            calculatrice.chiffre4.Text = chiffre1g

                        Else

                            calculatrice.chiffre3.Text = chiffre1g
                            calculatrice.chiffre4.Text = chiffre3d

                        End If

                        calculatrice.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            calculatrice.chiffre3.Text = chiffre3d
                            calculatrice.chiffre4.Text = chiffre1g

                        Else

                            calculatrice.chiffre3.Text = chiffre1g
                            calculatrice.chiffre4.Text = chiffre3d

                        End If

                        calculatrice.signe2.Text = ":"

                    End If
                End If

                ' Row 3 appears only when the right neighbour was found. A tie in subtraction or
                ' division puts chiffre1d first.
                If trh3 = 1 Then

                    If operation = 1 Then

                        calculatrice.chiffre5.Text = chiffre4g
                        calculatrice.chiffre6.Text = chiffre1d
                        calculatrice.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then

                            calculatrice.chiffre5.Text = chiffre4g
                            calculatrice.chiffre6.Text = chiffre1d


                        Else

                            calculatrice.chiffre5.Text = chiffre1d
                            calculatrice.chiffre6.Text = chiffre4g

                        End If

                        calculatrice.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            calculatrice.chiffre5.Text = chiffre4g
                            calculatrice.chiffre6.Text = chiffre1d

                        Else

                            calculatrice.chiffre5.Text = chiffre1d
                            calculatrice.chiffre6.Text = chiffre4g

                        End If
                        calculatrice.signe3.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then

                            calculatrice.chiffre5.Text = chiffre4g
                            calculatrice.chiffre6.Text = chiffre1d


                        Else

                            calculatrice.chiffre5.Text = chiffre1d
                            calculatrice.chiffre6.Text = chiffre4g

                        End If

                        calculatrice.signe3.Text = ":"

                    End If
                End If

                ' Missing rows are blanked and locked exactly as in the other two calculators.
                If trd3 = 0 Then

                    calculatrice.chiffre3.Text = "/"
                    calculatrice.chiffre4.Text = "/"
                    calculatrice.resultat2.Text = "/"
                    calculatrice.resultat2.Enabled = False

                End If

                If trh3 = 0 Then

                    calculatrice.chiffre5.Text = "/"
                    calculatrice.chiffre6.Text = "/"
                    calculatrice.resultat3.Text = "/"
                    calculatrice.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then

                    calculatrice.total.Text = "/"
                    calculatrice.total.Enabled = False

                End If

                ' The operand-label prefix applies only to filled rows.
                If chiffremultiple = 1 Then

                    calculatrice.m1.Text = nombrechiffre & " x"
                    calculatrice.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then

                        calculatrice.m3.Text = nombrechiffre & " x"
                        calculatrice.m4.Text = nombrechiffre & " x"

                    End If

                    If trh3 = 1 Then

                        calculatrice.m5.Text = nombrechiffre & " x"
                        calculatrice.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If
        End If

        ' Reached when no mode snapped and no Exit Sub was taken. The tile returns to
        ' triangle4_1's position, and Enabled is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle4_4.Top = triangle4_1.Top
            triangle4_4.Left = triangle4_1.Left

        End If

        ' Reached only after a snap that passed every colour and overlap check, because each
        ' failure leaves through Exit Sub. compteurtriangle goes up by one per accepted placement,
        ' and compteur shows the new value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
    End Sub

End Class
