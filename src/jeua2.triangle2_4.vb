' Handles the release of the draggable tile triangle2_4 on the form's panel. It tries to snap the
' tile next to an already placed (disabled) tile, checks that every touching edge has an accepted
' colour code, and on success opens a calculseul window with arithmetic pairs built from this
' tile's edge numbers and its neighbours' numbers. Three snap attempts run in a fixed order: to
' the right of a placed tile, then to its left, then below it, and each later attempt runs only
' while the earlier ones left their flag at 0. The helpers couleur_triangle and chiffrage are
' always called right after couleur1 or chiffre is set, and before couleur or chiffred, chiffreg
' or chiffreb is read. Any mismatch sends the tile back to the position of triangle2_1 and ends
' the handler, while a successful placement raises the shared counter by one.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse-up over triangle2_4. A tile that snapped is left disabled, and that
    ''' disabled state is the marker every scan below uses to recognise placed tiles. The
    ''' neighbour-mismatch and overlap rejects set Enabled back to True so the returned tile no
    ''' longer counts as placed.
    ''' </summary>
    Private Sub triangle2_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle2_4.MouseUpEvent
        ' Each local is the exercise window for one snap direction. Because phase two is gated on
        ' trg1 = 0 and phase three on trg1 = 0 and trg2 = 0, at most one of the three is created
        ' per release.
        Dim chiffre_triangle As calculseul
        Dim chiffre_triangle2 As calculseul
        Dim chiffre_triangle3 As calculseul

        ' The right button hides this tile and brings triangle2_5 to the front. The placement checks
        ' below do not run for this release.
        If e.button = 2 Then
            triangle2_4.Visible = False
            triangle2_5.Visible = True
            triangle2_5.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown. Any other button value except the right one (for
        ' example 4) still runs all the placement checks, with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False

        End If

        ' These flags are not declared in this handler, so they are cleared on every release.
        ' Otherwise a 1 left over from an earlier drop would skip a phase or fill rows for
        ' neighbours that do not touch. Suffix 1 belongs to the right-side snap, 2 to the
        ' left-side snap and 3 to the below snap. trg marks the main snap, and trd and trh mark
        ' the two extra edge matches of that phase.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this tile's fixed edge numbers: 2 is paired with a left-hand neighbour, 8 with
        ' a right-hand neighbour and 5 with a tile 53 pixels above. They are shared fields, so
        ' they are set again on each release before any window is filled from them.
        chiffre1g = 2
        chiffre1d = 8
        chiffre1h = 5

        ' Phase one builds the names triangle1_1, triangle1_3, triangle1_5 and so on up to
        ' triangle61_5, using odd suffixes only. It looks each name up by comparing it with every
        ' control in Panel1, so one scan makes 183 passes over the panel.
        For a = 1 To 61

            For b = 1 To 5 Step 2
                ' With a = 12 and b = 3 this gives "triangle12_3". A name with no matching control
                ' is simply skipped.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.name = triangle Then
                        ' A candidate must already be placed (disabled). The release point must
                        ' also lie strictly above socle1's top by more than one tile height, taken
                        ' from triangle1_1.Height. Drops lower than that are never snapped by this
                        ' phase.
                        If ctrl.Enabled = False And triangle2_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_3" yields "12_3" and couleur1 becomes "coul12_3d". The d
                            ' suffix is used because this phase places the tile on the candidate's
                            ' right.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()


                            ' Both the vertical gap and the horizontal gap to the spot 30 pixels
                            ' right of the candidate must lie within -10..10. For example, a
                            ' candidate at Top 100, Left 200 accepts this tile anywhere in Top
                            ' 90..110 and Left 220..240.
                            If triangle2_4.Top - ctrl.Top <= 10 And triangle2_4.Top - ctrl.Top >= -10 And triangle2_4.Left - (ctrl.Left + 30) <= 10 And triangle2_4.Left - (ctrl.Left + 30) >= -10 Then


                                ' Codes 2 and 4 are accepted on this edge. Any other code sends
                                ' the tile to triangle2_1's coordinates and ends the handler
                                ' before any window opens.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()

                                    ' chiffrage receives the same coul...d name that was used for
                                    ' the colour, and chiffred is read right after it, so these
                                    ' two steps must stay in this order. chiffre2d is kept until
                                    ' the window is filled below.
                                    chiffre2d = chiffred


                                    ' The tile is aligned exactly on the candidate's row and 30
                                    ' pixels to its right, then disabled. The scan does not stop
                                    ' after a snap, so a later candidate within tolerance of the
                                    ' new position is tested again and can move the tile once
                                    ' more.
                                    triangle2_4.Top = ctrl.Top
                                    triangle2_4.Left = ctrl.Left + 30
                                    triangle2_4.Enabled = False

                                    trg1 = 1

                                Else

                                    triangle2_4.Top = triangle2_1.Top
                                    triangle2_4.Left = triangle2_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The extra edge checks run only after a phase-one snap. They use exact coordinates rather
        ' than a tolerance, because the snap has already put the tile on the 30-by-53 grid.
        If trg1 = 1 Then
            For c = 1 To 61


                For d = 1 To 5 Step 2

                    ' Same odd-suffix name scan as the snap search, this time looking for a
                    ' right-hand neighbour of the new position.
                    triangle2 = "triangle" & c & "_" & d


                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' The right-hand neighbour is a placed tile exactly 30 pixels
                                ' further right on the same row. Its g code is the one tested and
                                ' numbered here.
                                If triangle2_4.Left + 30 = ctrl2.Left And triangle2_4.Top = ctrl2.Top Then


                                    ' Codes 3 and 4 are accepted. Any other code undoes the snap,
                                    ' re-enables the tile so it is no longer treated as placed,
                                    ' and ends the handler.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        ' chiffre3g is written only when a neighbour matched, and
                                        ' trd1 records that so the second equation row gets
                                        ' filled.
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else

                                        triangle2_4.Top = triangle2_1.Top
                                        triangle2_4.Left = triangle2_1.Left
                                        triangle2_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next

                Next

            Next
        End If
        ' The upper neighbour check runs only after a phase-one snap and scans the odd-suffix
        ' names again.
        If trg1 = 1 Then
            For f = 1 To 61


                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g


                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' The upper neighbour is a placed tile whose top is exactly 53
                                ' pixels higher at the same Left. Its b code must be 1 or 4.
                                If triangle2_4.Top - 53 = ctrl3.Top And triangle2_4.Left = ctrl3.Left Then


                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()

                                        ' chiffre4b is the same field that phase two writes, and
                                        ' only one phase can reach this point per release.
                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else

                                        triangle2_4.Top = triangle2_1.Top
                                        triangle2_4.Left = triangle2_1.Left
                                        triangle2_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next

                Next

            Next

        End If


        ' This overlap scan covers the even-suffix names triangle1_2 through triangle61_6. If
        ' another placed tile sits at exactly the same Top and Left, the drop is refused: the tile
        ' is re-enabled, returned to triangle2_1's spot, and the handler ends.
        For h = 1 To 61


            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i


                For Each ctrl4 In Panel1.Controls
                    If ctrl4.name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test stops the tile from matching itself. triangle2_4 has
                            ' an even suffix and is disabled after its snap, so without this test
                            ' it would always count as an overlap.
                            If triangle2_4.Top = ctrl4.Top And triangle2_4.Left = ctrl4.Left And ctrl4.name <> "triangle2_4" Then
                                triangle2_4.Enabled = True


                                triangle2_4.Top = triangle2_1.Top
                                triangle2_4.Left = triangle2_1.Left
                                triangle2_4.Enabled = True


                                Exit Sub

                            End If
                        End If

                    End If

                Next
            Next


        Next


        ' Fills the phase-one window. The first row always pairs chiffre2d, the snapped-to tile's
        ' number, with this tile's chiffre1g.
        If trg1 = 1 Then
            chiffre_triangle = New calculseul
            chiffre_triangle.Show()
            ' operation picks the sign. 1 is addition in the given order, 2 is subtraction with
            ' the larger number first, 3 is multiplication in random order, and 4 is ':' with the
            ' larger number first.
            If operation = 1 Then
                chiffre_triangle.chiffre1.Text = chiffre2d
                chiffre_triangle.chiffre2.Text = chiffre1g
                chiffre_triangle.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example for subtraction: chiffre2d 1 and chiffre1g 2 shows 2 - 1, so the shown
                ' difference is never negative. Equal numbers take the Else branch, which gives
                ' the same pair either way.
                If chiffre2d > chiffre1g Then
                    chiffre_triangle.chiffre1.Text = chiffre2d
                    chiffre_triangle.chiffre2.Text = chiffre1g
                Else

                    chiffre_triangle.chiffre1.Text = chiffre1g
                    chiffre_triangle.chiffre2.Text = chiffre2d

                End If
                chiffre_triangle.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator before each draw.
                Randomize()

                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal odds. A result of 1 keeps the neighbour's number first.
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then

                    chiffre_triangle.chiffre1.Text = chiffre2d
                    chiffre_triangle.chiffre2.Text = chiffre1g
                Else

                    chiffre_triangle.chiffre1.Text = chiffre1g
                    chiffre_triangle.chiffre2.Text = chiffre2d
                End If
                chiffre_triangle.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction. For example, 3 and
                ' 2 show 3 : 2.
                If chiffre2d > chiffre1g Then
                    chiffre_triangle.chiffre1.Text = chiffre2d
                    chiffre_triangle.chiffre2.Text = chiffre1g
                Else

                    chiffre_triangle.chiffre1.Text = chiffre1g
                    chiffre_triangle.chiffre2.Text = chiffre2d

                End If
                chiffre_triangle.signe1.Text = ":"

            End If
            ' The second row is filled only when the right-hand neighbour matched. It pairs that
            ' neighbour's g number chiffre3g with this tile's 8, using the same sign rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    chiffre_triangle.chiffre3.Text = chiffre3g
                    chiffre_triangle.chiffre4.Text = chiffre1d
                    chiffre_triangle.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        chiffre_triangle.chiffre3.Text = chiffre3g
                        chiffre_triangle.chiffre4.Text = chiffre1d
                    Else

                        chiffre_triangle.chiffre3.Text = chiffre1d
                        chiffre_triangle.chiffre4.Text = chiffre3g

                    End If
                    chiffre_triangle.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()

                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        chiffre_triangle.chiffre3.Text = chiffre3g
                        chiffre_triangle.chiffre4.Text = chiffre1d
                    Else

                        chiffre_triangle.chiffre3.Text = chiffre1d
                        chiffre_triangle.chiffre4.Text = chiffre3g
                    End If
                    chiffre_triangle.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        chiffre_triangle.chiffre3.Text = chiffre3g
                        chiffre_triangle.chiffre4.Text = chiffre1d
                    Else

                        chiffre_triangle.chiffre3.Text = chiffre1d
                        chiffre_triangle.chiffre4.Text = chiffre3g

                    End If
                    chiffre_triangle.signe2.Text = ":"
                End If
            End If

            ' The third row is filled only when the upper neighbour matched. It pairs chiffre4b
            ' with this tile's 5.
            If trh1 = 1 Then
                If operation = 1 Then
                    chiffre_triangle.chiffre5.Text = chiffre4b
                    chiffre_triangle.chiffre6.Text = chiffre1h
                    chiffre_triangle.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        chiffre_triangle.chiffre5.Text = chiffre4b
                        chiffre_triangle.chiffre6.Text = chiffre1h
                    Else

                        chiffre_triangle.chiffre5.Text = chiffre1h
                        chiffre_triangle.chiffre6.Text = chiffre4b

                    End If
                    chiffre_triangle.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()

                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        chiffre_triangle.chiffre5.Text = chiffre4b
                        chiffre_triangle.chiffre6.Text = chiffre1h
                    Else

                        chiffre_triangle.chiffre5.Text = chiffre1h
                        chiffre_triangle.chiffre6.Text = chiffre4b
                    End If
                    chiffre_triangle.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        chiffre_triangle.chiffre5.Text = chiffre4b
                        chiffre_triangle.chiffre6.Text = chiffre1h
                    Else

                        chiffre_triangle.chiffre5.Text = chiffre1h
                        chiffre_triangle.chiffre6.Text = chiffre4b

                    End If
                    chiffre_triangle.signe3.Text = ":"
                End If

            End If
            ' Rows without a matched neighbour show "/" in both operands and in their result box.
            ' That result box is disabled, so only rows with real pairs stay enabled.
            If trd1 = 0 Then
                chiffre_triangle.chiffre3.Text = "/"
                chiffre_triangle.chiffre4.Text = "/"

                chiffre_triangle.resultat2.Text = "/"
                chiffre_triangle.resultat2.Enabled = False
            End If
            If trh1 = 0 Then

                chiffre_triangle.chiffre5.Text = "/"
                chiffre_triangle.chiffre6.Text = "/"

                chiffre_triangle.resultat3.Text = "/"

                chiffre_triangle.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are unused, which leaves a
            ' single equation in the window.
            If trd1 = 0 And trh1 = 0 Then

                chiffre_triangle.total.Text = "/"
                chiffre_triangle.total.Enabled = False

            End If
            ' When chiffremultiple is 1, both operands of every used row get a label made of
            ' nombrechiffre followed by " x". Rows two and three get their labels only if their
            ' neighbour matched.
            If chiffremultiple = 1 Then
                chiffre_triangle.m1.Text = nombrechiffre & " x"
                chiffre_triangle.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    chiffre_triangle.m3.Text = nombrechiffre & " x"
                    chiffre_triangle.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    chiffre_triangle.m5.Text = nombrechiffre & " x"
                    chiffre_triangle.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Phase two runs only when phase one did not snap. It tries to place the tile 30 pixels
        ' left of a placed odd-suffix tile and reads that tile's g code.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.name = triangle Then
                            If ctrl.Enabled = False And triangle2_4.Top < socle1.Top - triangle1_1.Height Then
                                ' For example, "triangle7_5" gives couleur1 = "coul7_5g". The g
                                ' suffix is used because this tile would sit on the candidate's
                                ' left.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' This uses the same ±10 tolerance, but around the spot 30 pixels
                                ' left of the candidate. A candidate at Left 200 accepts Left
                                ' 160..180.
                                If triangle2_4.Top - ctrl.Top <= 10 And triangle2_4.Top - ctrl.Top >= -10 And triangle2_4.Left - (ctrl.Left - 30) <= 10 And triangle2_4.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Codes 3 and 4 are accepted on this edge. Any other code
                                    ' returns the tile to triangle2_1's spot and ends the handler.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        ' chiffre2g is later paired with this tile's right-side
                                        ' number, chiffre1d.
                                        chiffre2g = chiffreg


                                        triangle2_4.Top = ctrl.Top
                                        triangle2_4.Left = ctrl.Left - 30
                                        triangle2_4.Enabled = False

                                        ' gauche is set only on this path and is not read anywhere
                                        ' in this handler.
                                        trg2 = 1
                                        gauche = 1
                                    Else

                                        triangle2_4.Top = triangle2_1.Top
                                        triangle2_4.Left = triangle2_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Phase-two extra check: a placed tile exactly 30 pixels further left on the same row
            ' must show d code 2 or 4. Its number goes to chiffre3d and is paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61


                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle2_4.Left - 30 = ctrl2.Left And triangle2_4.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else

                                            triangle2_4.Top = triangle2_1.Top
                                            triangle2_4.Left = triangle2_1.Left
                                            triangle2_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next

                    Next

                Next
            End If
            ' The upper neighbour check is identical to phase one: a tile exactly 53 pixels higher
            ' at the same Left, with b code 1 or 4.
            If trg2 = 1 Then
                For f = 1 To 61


                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle2_4.Top - 53 = ctrl3.Top And triangle2_4.Left = ctrl3.Left Then


                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()

                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else

                                            triangle2_4.Top = triangle2_1.Top
                                            triangle2_4.Left = triangle2_1.Left
                                            triangle2_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next

                    Next

                Next

            End If


            ' The overlap scan is repeated for the phase-two position, with the same
            ' self-exclusion and the same return to triangle2_1's spot.
            For h = 1 To 61


                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If triangle2_4.Top = ctrl4.Top And triangle2_4.Left = ctrl4.Left And ctrl4.name <> "triangle2_4" Then

                                    triangle2_4.Enabled = True


                                    triangle2_4.Top = triangle2_1.Top
                                    triangle2_4.Left = triangle2_1.Left
                                    triangle2_4.Enabled = True


                                    Exit Sub

                                End If
                            End If

                        End If

                    Next
                Next


            Next

            ' Phase-two window. Its rows pair chiffre2g with chiffre1d, chiffre3d with chiffre1g,
            ' and chiffre4b with chiffre1h, following the phase-one sign rules.
            If trg2 = 1 Then
                chiffre_triangle2 = New calculseul
                chiffre_triangle2.Show()
                If operation = 1 Then
                    chiffre_triangle2.chiffre1.Text = chiffre2g
                    chiffre_triangle2.chiffre2.Text = chiffre1d
                    chiffre_triangle2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example for subtraction: chiffre2g 9 and chiffre1d 8 shows 9 - 8, while
                    ' chiffre2g 3 shows 8 - 3.
                    If chiffre2g > chiffre1d Then
                        chiffre_triangle2.chiffre1.Text = chiffre2g
                        chiffre_triangle2.chiffre2.Text = chiffre1d
                    Else

                        chiffre_triangle2.chiffre1.Text = chiffre1d
                        chiffre_triangle2.chiffre2.Text = chiffre2g

                    End If
                    chiffre_triangle2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()

                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        chiffre_triangle2.chiffre1.Text = chiffre2g
                        chiffre_triangle2.chiffre2.Text = chiffre1d
                    Else

                        chiffre_triangle2.chiffre1.Text = chiffre1d
                        chiffre_triangle2.chiffre2.Text = chiffre2g
                    End If
                    chiffre_triangle2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        chiffre_triangle2.chiffre1.Text = chiffre2g
                        chiffre_triangle2.chiffre2.Text = chiffre1d
                    Else

                        chiffre_triangle2.chiffre1.Text = chiffre1d
                        chiffre_triangle2.chiffre2.Text = chiffre2g

                    End If
                    chiffre_triangle2.signe1.Text = ":"

                End If
                ' The second row is filled only when the left-hand neighbour matched in this
                ' phase.
                If trd2 = 1 Then
                    If operation = 1 Then
                        chiffre_triangle2.chiffre3.Text = chiffre3d
                        chiffre_triangle2.chiffre4.Text = chiffre1g
                        chiffre_triangle2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            chiffre_triangle2.chiffre3.Text = chiffre3d
                            chiffre_triangle2.chiffre4.Text = chiffre1g
                        Else

                            chiffre_triangle2.chiffre3.Text = chiffre1g
                            chiffre_triangle2.chiffre4.Text = chiffre3d

                        End If
                        chiffre_triangle2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()

                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            chiffre_triangle2.chiffre3.Text = chiffre3d
                            chiffre_triangle2.chiffre4.Text = chiffre1g
                        Else

                            chiffre_triangle2.chiffre3.Text = chiffre1g
                            chiffre_triangle2.chiffre4.Text = chiffre3d
                        End If
                        chiffre_triangle2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            chiffre_triangle2.chiffre3.Text = chiffre3d
                            chiffre_triangle2.chiffre4.Text = chiffre1g
                        Else

                            chiffre_triangle2.chiffre3.Text = chiffre1g
                            chiffre_triangle2.chiffre4.Text = chiffre3d

                        End If
                        chiffre_triangle2.signe2.Text = ":"
                    End If
                End If

                ' The third row is filled only when the upper neighbour matched.
                If trh2 = 1 Then
                    If operation = 1 Then
                        chiffre_triangle2.chiffre5.Text = chiffre4b
                        chiffre_triangle2.chiffre6.Text = chiffre1h
                        chiffre_triangle2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            chiffre_triangle2.chiffre5.Text = chiffre4b
                            chiffre_triangle2.chiffre6.Text = chiffre1h
                        Else

                            chiffre_triangle2.chiffre5.Text = chiffre1h
                            chiffre_triangle2.chiffre6.Text = chiffre4b

                        End If
                        chiffre_triangle2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()

                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            chiffre_triangle2.chiffre5.Text = chiffre4b
                            chiffre_triangle2.chiffre6.Text = chiffre1h
                        Else

                            chiffre_triangle2.chiffre5.Text = chiffre1h
                            chiffre_triangle2.chiffre6.Text = chiffre4b
                        End If
                        chiffre_triangle2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            chiffre_triangle2.chiffre5.Text = chiffre4b
                            chiffre_triangle2.chiffre6.Text = chiffre1h
                        Else

                            chiffre_triangle2.chiffre5.Text = chiffre1h
                            chiffre_triangle2.chiffre6.Text = chiffre4b

                        End If
                        chiffre_triangle2.signe3.Text = ":"
                    End If

                End If
                ' Unused rows get "/" and a disabled result box, exactly as in the phase-one
                ' window.
                If trd2 = 0 Then
                    chiffre_triangle2.chiffre3.Text = "/"
                    chiffre_triangle2.chiffre4.Text = "/"

                    chiffre_triangle2.resultat2.Text = "/"
                    chiffre_triangle2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then

                    chiffre_triangle2.chiffre5.Text = "/"
                    chiffre_triangle2.chiffre6.Text = "/"

                    chiffre_triangle2.resultat3.Text = "/"

                    chiffre_triangle2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then

                    chiffre_triangle2.total.Text = "/"
                    chiffre_triangle2.total.Enabled = False

                End If
                ' The multiplier labels follow the same rule as phase one and depend on trd2 and
                ' trh2.
                If chiffremultiple = 1 Then
                    chiffre_triangle2.m1.Text = nombrechiffre & " x"
                    chiffre_triangle2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        chiffre_triangle2.m3.Text = nombrechiffre & " x"
                        chiffre_triangle2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        chiffre_triangle2.m5.Text = nombrechiffre & " x"
                        chiffre_triangle2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' Phase three runs only when neither side snap worked. It tries to place the tile directly
        ' below a placed odd-suffix tile, 53 pixels lower at the same Left, and reads that tile's
        ' b code.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b


                    For Each ctrl In Panel1.Controls
                        If ctrl.name = triangle Then
                            If ctrl.Enabled = False And triangle2_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Both the vertical offset minus 53 and the horizontal offset must
                                ' lie within -10..10. A candidate at Top 100, Left 200 accepts Top
                                ' 143..163 and Left 190..210.
                                If (triangle2_4.Top - ctrl.Top) - 53 <= 10 And (triangle2_4.Top - ctrl.Top) - 53 >= -10 And (triangle2_4.Left - ctrl.Left <= 10 And triangle2_4.Left - ctrl.Left >= -10) Then

                                    ' Codes 1 and 4 are accepted on this edge. Anything else
                                    ' returns the tile to triangle2_1's spot and ends the handler.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()

                                        chiffre2b = chiffreb

                                        ' The tile is aligned exactly 53 pixels under the
                                        ' candidate, which is the offset the phase-one and
                                        ' phase-two upper checks look for.
                                        triangle2_4.Top = ctrl.Top + 53
                                        triangle2_4.Left = ctrl.Left
                                        triangle2_4.Enabled = False


                                        trg3 = 1
                                    Else

                                        triangle2_4.Top = triangle2_1.Top
                                        triangle2_4.Left = triangle2_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour in this phase: a placed tile exactly 30 pixels to the left on the
            ' same row, with d code 2 or 4. Its number is stored in chiffre3d, the same field
            ' phase two uses.
            If trg3 = 1 Then
                For c = 1 To 61


                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d


                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle2_4.Left - 30 = ctrl2.Left And triangle2_4.Top = ctrl2.Top Then


                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else

                                            triangle2_4.Top = triangle2_1.Top
                                            triangle2_4.Left = triangle2_1.Left
                                            triangle2_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next

                    Next

                Next
            End If

            ' Right neighbour in this phase: a placed tile exactly 30 pixels to the right, with g
            ' code 3 or 4, stored in chiffre4g. Here trh3 flags this right-hand match, not a tile
            ' above.
            If trg3 = 1 Then
                For f = 1 To 61


                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g


                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle2_4.Left + 30 = ctrl3.Left And triangle2_4.Top = ctrl3.Top Then


                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()

                                            chiffre4g = chiffreg

                                            trh3 = 1

                                        Else

                                            triangle2_4.Top = triangle2_1.Top
                                            triangle2_4.Left = triangle2_1.Left
                                            triangle2_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next

                    Next

                Next

            End If

            ' Overlap scan for the phase-three position, with the same rule as the earlier phases.
            For h = 1 To 61


                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i


                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If triangle2_4.Top = ctrl4.Top And triangle2_4.Left = ctrl4.Left And ctrl4.name <> "triangle2_4" Then

                                    triangle2_4.Enabled = True


                                    triangle2_4.Top = triangle2_1.Top
                                    triangle2_4.Left = triangle2_1.Left
                                    triangle2_4.Enabled = True


                                    Exit Sub

                                End If
                            End If

                        End If

                    Next
                Next


            Next

            ' Phase-three window. Its rows pair chiffre2b with chiffre1h, chiffre3d with
            ' chiffre1g, and chiffre4g with chiffre1d.
            If trg3 = 1 Then
                chiffre_triangle3 = New calculseul
                chiffre_triangle3.Show()
                If operation = 1 Then
                    chiffre_triangle3.chiffre1.Text = chiffre2b
                    chiffre_triangle3.chiffre2.Text = chiffre1h
                    chiffre_triangle3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        chiffre_triangle3.chiffre1.Text = chiffre2b
                        chiffre_triangle3.chiffre2.Text = chiffre1h
                    Else

                        chiffre_triangle3.chiffre1.Text = chiffre1h
                        chiffre_triangle3.chiffre2.Text = chiffre2b

                    End If
                    chiffre_triangle3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()

                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then

                        chiffre_triangle3.chiffre1.Text = chiffre2b
                        chiffre_triangle3.chiffre2.Text = chiffre1h
                    Else

                        chiffre_triangle3.chiffre1.Text = chiffre1h
                        chiffre_triangle3.chiffre2.Text = chiffre2b
                    End If
                    chiffre_triangle3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        chiffre_triangle3.chiffre1.Text = chiffre2b
                        chiffre_triangle3.chiffre2.Text = chiffre1h
                    Else

                        chiffre_triangle3.chiffre1.Text = chiffre1h
                        chiffre_triangle3.chiffre2.Text = chiffre2b

                    End If
                    chiffre_triangle3.signe1.Text = ":"

                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        chiffre_triangle3.chiffre3.Text = chiffre3d
                        chiffre_triangle3.chiffre4.Text = chiffre1g
                        chiffre_triangle3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            chiffre_triangle3.chiffre3.Text = chiffre3d
                            chiffre_triangle3.chiffre4.Text = chiffre1g
                        Else

                            chiffre_triangle3.chiffre3.Text = chiffre1g
                            chiffre_triangle3.chiffre4.Text = chiffre3d

                        End If
                        chiffre_triangle3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()

                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            chiffre_triangle3.chiffre3.Text = chiffre3d
                            chiffre_triangle3.chiffre4.Text = chiffre1g
                        Else

                            chiffre_triangle3.chiffre3.Text = chiffre1g
                            chiffre_triangle3.chiffre4.Text = chiffre3d
                        End If
                        chiffre_triangle3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            chiffre_triangle3.chiffre3.Text = chiffre3d
                            chiffre_triangle3.chiffre4.Text = chiffre1g
                        Else

                            chiffre_triangle3.chiffre3.Text = chiffre1g
                            chiffre_triangle3.chiffre4.Text = chiffre3d

                        End If
                        chiffre_triangle3.signe2.Text = ":"
                    End If
                End If

                ' The third row here pairs the right-hand neighbour's number chiffre4g with this
                ' tile's 8.
                If trh3 = 1 Then
                    If operation = 1 Then
                        chiffre_triangle3.chiffre5.Text = chiffre4g
                        chiffre_triangle3.chiffre6.Text = chiffre1d
                        chiffre_triangle3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            chiffre_triangle3.chiffre5.Text = chiffre4g
                            chiffre_triangle3.chiffre6.Text = chiffre1d
                        Else

                            chiffre_triangle3.chiffre5.Text = chiffre1d
                            chiffre_triangle3.chiffre6.Text = chiffre4g

                        End If
                        chiffre_triangle3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()

                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then

                            chiffre_triangle3.chiffre5.Text = chiffre4g
                            chiffre_triangle3.chiffre6.Text = chiffre1d
                        Else

                            chiffre_triangle3.chiffre5.Text = chiffre1d
                            chiffre_triangle3.chiffre6.Text = chiffre4g
                        End If
                        chiffre_triangle3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            chiffre_triangle3.chiffre5.Text = chiffre4g
                            chiffre_triangle3.chiffre6.Text = chiffre1d
                        Else

                            chiffre_triangle3.chiffre5.Text = chiffre1d
                            chiffre_triangle3.chiffre6.Text = chiffre4g

                        End If
                        chiffre_triangle3.signe3.Text = ":"
                    End If

                End If
                ' Unused rows again show "/", and their result boxes are disabled.
                If trd3 = 0 Then
                    chiffre_triangle3.chiffre3.Text = "/"
                    chiffre_triangle3.chiffre4.Text = "/"

                    chiffre_triangle3.resultat2.Text = "/"
                    chiffre_triangle3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then

                    chiffre_triangle3.chiffre5.Text = "/"
                    chiffre_triangle3.chiffre6.Text = "/"

                    chiffre_triangle3.resultat3.Text = "/"

                    chiffre_triangle3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then

                    chiffre_triangle3.total.Text = "/"
                    chiffre_triangle3.total.Enabled = False

                End If
                If chiffremultiple = 1 Then
                    chiffre_triangle3.m1.Text = nombrechiffre & " x"
                    chiffre_triangle3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        chiffre_triangle3.m3.Text = nombrechiffre & " x"
                        chiffre_triangle3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        chiffre_triangle3.m5.Text = nombrechiffre & " x"
                        chiffre_triangle3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Reached only when no phase snapped, for example after a drop over empty panel or below
        ' the socle1 limit. The tile returns to triangle2_1's spot and its Enabled value is left
        ' unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle2_4.Top = triangle2_1.Top
            triangle2_4.Left = triangle2_1.Left
        End If
        ' Only one phase flag can be 1 per release, and every reject path has already exited. So
        ' the counter rises by exactly one per successful placement, and compteur shows the new
        ' total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
