' Handles the mouse release of the triangle43_4 tile on a board of numbered triangle tiles. A
' right release swaps it for triangle43_5, while a left release tries to snap it against a placed
' tile and then checks its other neighbours. Three anchor searches run in a fixed order: an
' odd-numbered tile 30 px to its left, then 30 px to its right, then 53 px above. Each search runs
' only when the earlier ones snapped nothing. Each accepted neighbour is read through
' couleur_triangle and chiffrage, and its number is paired with this tile's own value for the
' facing side. A rejected colour, a clash with a placed even-numbered tile or no anchor at all
' sends the tile back to triangle43_1's position; an accepted drop opens a calculseul window and
' increments compteurtriangle.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    Private Sub triangle43_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle43_4.MouseUpEvent
        ' A right click swaps this tile for triangle43_5 and brings that tile to the front. The
        ' placement checks below do not run after a right release.
        If e.button = 2 Then
            triangle43_4.Visible = False
            triangle43_5.Visible = True

            triangle43_5.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is cleared only on a left release, but any button other than 2 (a middle
        ' release, for example) still falls through to all the placement checks below.
        If e.button = 1 Then

            _mouseDown = False
        End If
        ' All nine flags are reset on every release so a previous drop cannot leak in. trg1, trg2
        ' and trg3 record which anchor search snapped the tile. The matching trd and trh flags
        ' record whether the second and third neighbour checks of that search found an accepted
        ' tile.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This tile's own numbers for its three sides. The code pairs chiffre1g with the tile 30
        ' px to the left, chiffre1d with the tile 30 px to the right, and chiffre1h with the tile
        ' 53 px above, in every one of the three search paths.
        chiffre1g = 4
        chiffre1d = 3
        chiffre1h = 3
        ' First search, anchor on the left. It walks the odd-numbered names triangle1_1 to
        ' triangle61_5 (61 x 3 = 183 names), and for each name the whole Panel1.Controls
        ' collection is scanned to find the matching control.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled tiles, the state this handler gives a tile once it snaps,
                        ' can be anchors. The tile's Top must also be above socle1.Top minus one
                        ' tile height; a lower drop matches nothing in any search and ends back at
                        ' triangle43_1.
                        If ctrl.Enabled = False And triangle43_4.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid(name, 9, 12) skips the 8-character "triangle" prefix, so
                            ' triangle12_3 gives couleur1 = "coul12_3d". couleur is read right
                            ' after couleur_triangle, so couleur1 must be set before that call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap window is ±10 px on both axes around the spot 30 px right
                            ' of the anchor. With the anchor at Left 100, a drop at Left 137 gives
                            ' 137 - 130 = 7 and is caught, while Left 141 gives 11 and is not.
                            If (triangle43_4.Top - ctrl.Top <= 10) And (triangle43_4.Top - ctrl.Top >= -10) And ((triangle43_4.Left - (ctrl.Left + 30) <= 10) And (triangle43_4.Left - (ctrl.Left + 30) >= -10)) Then
                                ' Only colours 2 and 4 pass on an anchor's d side. Any other value
                                ' sends the tile home and exits before it was disabled, so this
                                ' branch needs no Enabled reset.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage runs on the same coul name and chiffred is read
                                    ' right after it. The value is kept in chiffre2d for row 1 of
                                    ' the calculation window.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping sets the exact offset (anchor Left + 30, same Top)
                                    ' that the later neighbour checks compare with "=". The loop
                                    ' is not left after a snap, so the remaining names are still
                                    ' tested against the new position.
                                    triangle43_4.Top = ctrl.Top
                                    triangle43_4.Left = ctrl.Left + 30
                                    triangle43_4.Enabled = False
                                    trg1 = 1

                                Else
                                    triangle43_4.Top = triangle43_1.Top
                                    triangle43_4.Left = triangle43_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next

            Next

        Next
        ' Second check, run only after a left anchor: a placed odd tile exactly 30 px to the right
        ' at the same Top, read on its g side. Exact equality works because the snap set Left and
        ' Top precisely.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If (triangle43_4.Left + 30 = ctrl2.Left) And (triangle43_4.Top = ctrl2.Top) Then
                                    ' Every colour from 1 to 4 passes on a g side. Any other value
                                    ' undoes the snap and re-enables the tile, which was disabled
                                    ' at the snap, then exits before the counter or a calculation
                                    ' window is touched.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                    Else
                                        triangle43_4.Top = triangle43_1.Top
                                        triangle43_4.Left = triangle43_1.Left
                                        triangle43_4.Enabled = True
                                        Exit Sub
                                    End If
                                    ' trd1 can only be reached on acceptance, because a rejected
                                    ' colour has already left the handler.
                                    trd1 = 1
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' Third check: a placed odd tile exactly 53 px above at the same Left, read on its b side.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle43_4.Top - 53 = ctrl3.Top And triangle43_4.Left = ctrl3.Left Then
                                    ' Only colours 1 and 4 pass on a b side. The neighbour's
                                    ' number goes to chiffre4b for row 3, and a rejection undoes
                                    ' the snap like the check above.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else

                                        triangle43_4.Top = triangle43_1.Top
                                        triangle43_4.Left = triangle43_1.Left
                                        triangle43_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next
            Next

        End If
        ' Overlap check, run whether or not an anchor was found. If any placed even-numbered tile
        ' (triangle1_2 to triangle61_6) sits at exactly this Top and Left, the drop is undone. The
        ' name test stops the tile matching itself, since triangle43_4 is inside this range.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Because this check runs before the calculseul window is built, a
                            ' drop that lands on a placed tile never opens a window and never
                            ' reaches the counter.
                            If ((triangle43_4.Top = ctrl4.Top) And (triangle43_4.Left = ctrl4.Left)) And (ctrl4.Name <> "triangle43_4") Then
                                triangle43_4.Enabled = True
                                triangle43_4.Top = triangle43_1.Top
                                triangle43_4.Left = triangle43_1.Left
                                triangle43_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' The calculation window is built only once every check has passed. Row 1 is always filled
        ' on this path, pairing the left anchor's chiffre2d with chiffre1g.
        If trg1 = 1 Then
            Dim calcul1 As New calculseul

            ' Show is non-modal, so the window stays open while this handler fills its fields and
            ' returns. Each accepted drop opens its own new window.
            calcul1.Show()
            ' operation chooses the sign and the order of the two numbers. An operation value
            ' outside 1 to 4 leaves the row 1 numbers and sign untouched by this handler.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first. For example, chiffre2d = 2 and
                ' chiffre1g = 4 show 4 - 2; equal numbers take the Else branch, which gives the
                ' same text.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then

                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal odds. Randomize reseeds from the system timer before each draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first. For example, 3 and 6 give 6 : 3.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbour was accepted. It pairs that
            ' neighbour's g number chiffre3g with chiffre1d, using the same ordering rules as row
            ' 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"
                End If

            End If


            ' Row 3 is filled only when the tile above was accepted. It pairs its b number
            ' chiffre4b with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4b
                    calcul1.chiffre6.Text = chiffre1h
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = ":"
                End If

            End If
            ' A row without a neighbour shows "/" in both numbers and in its result box, and the
            ' result box is disabled so it cannot be edited.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False


            End If
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are empty, that is when the
            ' window shows a single operation.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row's m labels get nombrechiffre followed by
            ' " x"; a value of 10, for example, gives "10 x". The m labels of rows shown as "/"
            ' are left as they are.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' Second search, run only when no left anchor was found. The anchor is now 30 px to the
        ' right of the drop and is read on its g side, where colours 1 to 4 pass. gauche is set to
        ' 1 only on this path.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle43_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window centres on ctrl.Left - 30. With the anchor at Left
                                ' 100 the target is 70, so a drop at Left 62 gives -8 and is
                                ' caught.
                                If (triangle43_4.Top - ctrl.Top <= 10) And (triangle43_4.Top - ctrl.Top >= -10) And ((triangle43_4.Left - (ctrl.Left - 30) <= 10) And (triangle43_4.Left - (ctrl.Left - 30) >= -10)) Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle43_4.Top = ctrl.Top
                                        triangle43_4.Left = ctrl.Left - 30
                                        triangle43_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else

                                        ' A rejected colour here also happens before any snap, so
                                        ' the tile goes home still enabled.
                                        triangle43_4.Top = triangle43_1.Top
                                        triangle43_4.Left = triangle43_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' The other side neighbour is sought exactly 30 px to the left, on its d side, where
            ' only colours 2 and 4 pass. It fills chiffre3d and trd2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle43_4.Left - 30 = ctrl2.Left And triangle43_4.Top = ctrl2.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle43_4.Top = triangle43_1.Top
                                            triangle43_4.Left = triangle43_1.Left
                                            triangle43_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' The tile above is checked as in the first path. It shares chiffre4b with that path,
            ' which is safe because only one path can fill it during a release.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If (triangle43_4.Top - 53 = ctrl3.Top And triangle43_4.Left = ctrl3.Left) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle43_4.Top = triangle43_1.Top
                                            triangle43_4.Left = triangle43_1.Left
                                            triangle43_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' The overlap check is repeated against the position this path may have snapped to,
            ' with the same rules and the same early exit.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If ((triangle43_4.Top = ctrl4.Top) And (triangle43_4.Left = ctrl4.Left)) And (ctrl4.Name <> "triangle43_4") Then
                                    triangle43_4.Enabled = True
                                    triangle43_4.Top = triangle43_1.Top
                                    triangle43_4.Left = triangle43_1.Left
                                    triangle43_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The window layout matches the first path, but here row 1 pairs chiffre2g with
            ' chiffre1d, row 2 pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4b with
            ' chiffre1h. Each pair always joins the two sides that touch.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul

                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If
                ' Row 2 on this path means the left neighbour, which is the reverse of the first
                ' path, because the anchor now sits on the right.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If
                ' Empty rows are blanked and disabled as in the first path, and the total box is
                ' blanked only when both are empty.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third search, run only when neither side anchor was found. The anchor is a placed odd
        ' tile above, and the drop must land within ±10 px of (ctrl.Left, ctrl.Top + 53).
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle43_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' With the anchor at Top 200 the target Top is 253. A drop at Top
                                ' 260 gives 260 - 200 - 53 = 7 and is caught, while Top 265 gives
                                ' 12 and is not.
                                If (triangle43_4.Top - ctrl.Top - 53 <= 10) And (triangle43_4.Top - ctrl.Top - 53 >= -10) And (((triangle43_4.Left - ctrl.Left <= 10) And (triangle43_4.Left - ctrl.Left >= -10))) Then
                                    ' The anchor is read on its b side, so only colours 1 and 4
                                    ' pass. Its number is kept in chiffre2b for row 1.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle43_4.Top = ctrl.Top + 53
                                        triangle43_4.Left = ctrl.Left
                                        triangle43_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle43_4.Top = triangle43_1.Top
                                        triangle43_4.Left = triangle43_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' With the anchor above, the two side neighbours are checked instead. This first one
            ' is the d side of a tile exactly 30 px to the left, where colours 2 and 4 pass; it
            ' fills chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle43_4.Left - 30 = ctrl2.Left And triangle43_4.Top = ctrl2.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else

                                            triangle43_4.Top = triangle43_1.Top
                                            triangle43_4.Left = triangle43_1.Left
                                            triangle43_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the g side of a tile exactly 30 px to the right, where colours 1 to 4 pass.
            ' It fills chiffre4g, and on this path trh3 marks this right neighbour rather than a
            ' tile above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle43_4.Left + 30 = ctrl3.Left And triangle43_4.Top = ctrl3.Top) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle43_4.Top = triangle43_1.Top
                                            triangle43_4.Left = triangle43_1.Left
                                            triangle43_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap check as in the other paths runs before any window is built.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If ((triangle43_4.Top = ctrl4.Top) And (triangle43_4.Left = ctrl4.Left)) And (ctrl4.Name <> "triangle43_4") Then
                                    triangle43_4.Enabled = True
                                    triangle43_4.Top = triangle43_1.Top
                                    triangle43_4.Left = triangle43_1.Left
                                    triangle43_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' On this path row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d with
            ' chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If
                ' For example, with operation 2 and chiffre4g = 5, row 3 shows 5 - 3, because
                ' chiffre1d is 3.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = ":"
                    End If

                End If
                ' Empty rows and the total box are handled exactly as in the other two paths.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False


                End If
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' No search snapped the tile, which also covers drops too low for any anchor, so it
        ' returns to triangle43_1's position and stays enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle43_4.Top = triangle43_1.Top
            triangle43_4.Left = triangle43_1.Left
        End If
        ' Only accepted placements are counted, because every rejection left the handler earlier.
        ' The count is shown in compteur after each increment.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
