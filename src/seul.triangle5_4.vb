Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse button release over triangle5_4. The right button swaps the piece for
    ''' triangle5_5 and returns early. For any other button value, the rest of the body decides
    ''' where the piece lands and whether a sheet opens.
    ''' </summary>
    Private Sub triangle5_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle5_4.MouseUpEvent
        ' triangle5_5 is shown and brought to the top of the z-order in place of this piece, and
        ' nothing below runs, so no docking, sheet or counter change happens on a right click.
        If e.button = 2 Then
            triangle5_4.Visible = False
            triangle5_5.Visible = True
            triangle5_5.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown, but the docking logic below still runs for every
        ' button value except 2.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' One flag set per attempt (suffix 1, 2 or 3). trg means the piece docked in that attempt,
        ' and trd and trh mean the second and third edges found a matching neighbour. All of them
        ' restart at 0 on each release, so nothing carries over from an earlier drop.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Numbers attached to this piece's own edges: 6 on the left (g), 8 on the right (d) and 7
        ' on the edge facing the piece 53 pixels above (h). Each one becomes the partner operand
        ' of the neighbour edge it touches.
        chiffre1g = 6
        chiffre1d = 8
        chiffre1h = 7
        ' Attempt 1 walks every name from triangle1_1 to triangle61_5 with an odd second index.
        ' The inner For Each is a linear search for the control of that name, so each name costs a
        ' full pass over Panel1's controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' Only placed (disabled) pieces count, and only while the dragged piece is
                        ' higher than socle1's top by at least one triangle height. A drop on or
                        ' near the base skips this attempt.
                        If ctrl.Enabled = False And triangle5_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_3 yields the key coul12_3d. That key names the right (d)
                            ' edge of that placed piece, the edge this piece would touch.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur_triangle is called with couleur1 already set, and the tests
                            ' below read couleur after it, so this order must be kept.
                            couleur_triangle()
                            ' Snap window: the piece must be within 10 pixels vertically of the
                            ' placed one and within 10 pixels of the spot 30 pixels to its right.
                            ' Example: a placed piece at Left 200, Top 100 and a drop at Left 236,
                            ' Top 95 give offsets 6 and -5, both inside, so the piece docks.
                            If triangle5_4.Top - ctrl.Top <= 10 And triangle5_4.Top - ctrl.Top >= -10 And triangle5_4.Left - (ctrl.Left + 30) <= 10 And triangle5_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Right edges accept colour codes 3 and 4. Any other code inside
                                ' the window rejects the drop outright: the piece goes home and no
                                ' other side is tried.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage receives the same edge key through chiffre, and
                                    ' for a right edge its number is read back from chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()

                                    ' chiffre2d is the neighbour's number that meets chiffre1g
                                    ' (6). It is row one of the sheet.
                                    chiffre2d = chiffred
                                    ' Snapping exactly onto the grid position matters because the
                                    ' later neighbour and overlap tests compare positions with =
                                    ' and would miss by a pixel otherwise.
                                    triangle5_4.Top = ctrl.Top
                                    triangle5_4.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which is how every scan
                                    ' here tells placed pieces from loose ones. From now on, name
                                    ' scans with an even index will also find triangle5_4 itself.
                                    triangle5_4.Enabled = False
                                    trg1 = 1

                                Else
                                    ' triangle5_1's position serves as the home spot, and every
                                    ' rejection in this handler moves the piece back there.
                                    triangle5_4.Top = triangle5_1.Top
                                    triangle5_4.Left = triangle5_1.Left

                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' After docking to the right of a piece, look for a second placed piece exactly 30 pixels
        ' further right at the same Top. Its left (g) edge would meet this piece's right edge.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' The key now ends in g, selecting the neighbour's left edge
                                ' rather than the right edge used for docking.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()
                                If triangle5_4.Left + 30 = ctrl2.Left And triangle5_4.Top = ctrl2.Top Then
                                    ' Left edges accept codes 2 and 4. A mismatch undoes the whole
                                    ' dock: the piece goes home and is enabled again so that it
                                    ' counts as loose, and the handler leaves before any counting.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()

                                        ' chiffre3g pairs with chiffre1d (8) in row two of the
                                        ' sheet.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle5_4.Top = triangle5_1.Top
                                        triangle5_4.Left = triangle5_1.Left
                                        triangle5_4.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


        End If
        ' Third edge: a placed piece exactly 53 pixels above at the same Left. Its bottom (b)
        ' edge, with codes 1 or 4, meets this piece's top edge, and its number goes to chiffre4b
        ' for row three with chiffre1h (7).
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()
                                If triangle5_4.Top - 53 = ctrl3.Top And triangle5_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' Written to the same chiffre4b that attempt 2 uses, which
                                        ' is safe because only one attempt ever builds a sheet per
                                        ' release.
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        ' A wrong colour above cancels the dock even if the right
                                        ' neighbour already matched.
                                        triangle5_4.Top = triangle5_1.Top
                                        triangle5_4.Left = triangle5_1.Left
                                        triangle5_4.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        ' Overlap check: a placed piece with an even second index at exactly this Top and Left
        ' means the spot is taken, and the drop is undone. It also runs when nothing docked, in
        ' which case it only triggers on an exact position match.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test skips triangle5_4 itself, which is disabled after
                            ' docking and would otherwise always match its own position.
                            If triangle5_4.Top = ctrl4.Top And triangle5_4.Left = ctrl4.Left And ctrl4.Name <> "triangle5_4" Then
                                triangle5_4.Enabled = True

                                triangle5_4.Top = triangle5_1.Top
                                triangle5_4.Left = triangle5_1.Left
                                triangle5_4.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next


        ' Only a dock in attempt 1 builds a sheet here. A new calculseul form is opened for every
        ' successful drop.
        If trg1 = 1 Then

            Dim oCal As New calculseul
            oCal.Show()

            ' Timer2 is started and valide's text is set to 1 together with opening the sheet.
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation picks the sign: 1 gives +, 2 gives -, 3 gives x and 4 gives :. Row one
            ' pairs the docked neighbour's number with this piece's left number.
            If operation = 1 Then

                oCal.chiffre1.Text = chiffre2d
                oCal.chiffre2.Text = chiffre1g
                oCal.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For - the larger number goes first, with ties putting chiffre1g first. With
                ' chiffre1g = 6, a neighbour value of 3 shows 6 - 3 and a value of 9 shows 9 - 6.
                If chiffre2d > chiffre1g Then
                    oCal.chiffre1.Text = chiffre2d
                    oCal.chiffre2.Text = chiffre1g

                Else
                    oCal.chiffre1.Text = chiffre1g
                    oCal.chiffre2.Text = chiffre2d

                End If
                oCal.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' For x the operand order is random. Rnd() returns a value in [0, 1), so Int(2 *
                ' Rnd() + 1) is 1 or 2, and 1 keeps the neighbour's number first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then

                    oCal.chiffre1.Text = chiffre2d
                    oCal.chiffre2.Text = chiffre1g

                Else

                    oCal.chiffre1.Text = chiffre1g
                    oCal.chiffre2.Text = chiffre2d

                End If
                oCal.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' For : the larger number is also placed first, so the dividend is never smaller
                ' than the divisor.
                If chiffre2d > chiffre1g Then
                    oCal.chiffre1.Text = chiffre2d
                    oCal.chiffre2.Text = chiffre1g

                Else
                    oCal.chiffre1.Text = chiffre1g
                    oCal.chiffre2.Text = chiffre2d

                End If
                oCal.signe1.Text = ":"
            End If
            ' Row two is filled only when the right neighbour matched, and it uses the same sign
            ' and ordering rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then

                    oCal.chiffre3.Text = chiffre3g
                    oCal.chiffre4.Text = chiffre1d
                    oCal.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        oCal.chiffre3.Text = chiffre3g
                        oCal.chiffre4.Text = chiffre1d
                    Else
                        oCal.chiffre3.Text = chiffre1d
                        oCal.chiffre4.Text = chiffre3g
                    End If
                    oCal.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then

                        oCal.chiffre3.Text = chiffre3g
                        oCal.chiffre4.Text = chiffre1d
                    Else

                        oCal.chiffre3.Text = chiffre1d
                        oCal.chiffre4.Text = chiffre3g
                    End If
                    oCal.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        oCal.chiffre3.Text = chiffre3g
                        oCal.chiffre4.Text = chiffre1d
                    Else
                        oCal.chiffre3.Text = chiffre1d
                        oCal.chiffre4.Text = chiffre3g
                    End If
                    oCal.signe2.Text = ":"
                End If
            End If
            ' Row three is filled likewise, from the piece above.
            If trh1 = 1 Then
                If operation = 1 Then

                    oCal.chiffre5.Text = chiffre4b
                    oCal.chiffre6.Text = chiffre1h
                    oCal.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        oCal.chiffre5.Text = chiffre4b
                        oCal.chiffre6.Text = chiffre1h
                    Else
                        oCal.chiffre5.Text = chiffre1h
                        oCal.chiffre6.Text = chiffre4b
                    End If
                    oCal.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        oCal.chiffre5.Text = chiffre4b
                        oCal.chiffre6.Text = chiffre1h
                    Else

                        oCal.chiffre5.Text = chiffre1h
                        oCal.chiffre6.Text = chiffre4b
                    End If
                    oCal.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        oCal.chiffre5.Text = chiffre4b
                        oCal.chiffre6.Text = chiffre1h
                    Else
                        oCal.chiffre5.Text = chiffre1h
                        oCal.chiffre6.Text = chiffre4b
                    End If
                    oCal.signe3.Text = ":"
                End If
            End If
            ' A row without a neighbour shows / in both operands and in its result box, and that
            ' box is disabled so no answer can be typed there.
            If trd1 = 0 Then
                oCal.chiffre3.Text = "/"
                oCal.chiffre4.Text = "/"
                oCal.resultat2.Text = "/"
                oCal.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                oCal.chiffre5.Text = "/"
                oCal.chiffre6.Text = "/"
                oCal.resultat3.Text = "/"
                oCal.resultat3.Enabled = False
            End If
            ' With only row one filled, the total box is blanked with / and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                oCal.total.Text = "/"
                oCal.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of a filled row gets nombrechiffre
            ' followed by " x". Row one is always filled here, and the labels of rows two and
            ' three depend on their flags.
            If chiffremultiple = 1 Then

                oCal.m1.Text = nombrechiffre & " x"
                oCal.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then

                    oCal.m3.Text = nombrechiffre & " x"
                    oCal.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then

                    oCal.m5.Text = nombrechiffre & " x"
                    oCal.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' Attempt 2 runs only when attempt 1 found no placed piece inside its window, because a
        ' wrong colour there would already have exited. It targets the spot 30 pixels to the left
        ' of a placed piece, whose left (g) edge meets this piece's right edge.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle5_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()
                                ' Example: a placed piece at Left 200, Top 100 puts the target at
                                ' Left 170. A drop at Left 163, Top 108 gives offsets -7 and 8 and
                                ' docks.
                                If triangle5_4.Top - ctrl.Top <= 10 And triangle5_4.Top - ctrl.Top >= -10 And triangle5_4.Left - (ctrl.Left - 30) <= 10 And triangle5_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Codes 2 and 4 are accepted for the neighbour's left edge,
                                    ' and any other code sends the piece home.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g pairs with chiffre1d (8) in row one.
                                        chiffre2g = chiffreg
                                        triangle5_4.Top = ctrl.Top
                                        triangle5_4.Left = ctrl.Left - 30
                                        triangle5_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt.
                                        gauche = 1

                                    Else
                                        triangle5_4.Top = triangle5_1.Top
                                        triangle5_4.Left = triangle5_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second edge for attempt 2: a placed piece exactly 30 pixels to the left. Its right
            ' (d) edge, with codes 3 or 4, meets this piece's left edge, and its number goes to
            ' chiffre3d for row two with chiffre1g (6).
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"


                                    couleur_triangle()
                                    If triangle5_4.Left - 30 = ctrl2.Left And triangle5_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1


                                        Else
                                            triangle5_4.Top = triangle5_1.Top
                                            triangle5_4.Left = triangle5_1.Left
                                            triangle5_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' Third edge is the same check against the piece 53 pixels above as in attempt 1,
            ' feeding chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"


                                    couleur_triangle()
                                    If triangle5_4.Top - 53 = ctrl3.Top And triangle5_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1


                                        Else
                                            triangle5_4.Top = triangle5_1.Top
                                            triangle5_4.Left = triangle5_1.Left
                                            triangle5_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' Same overlap check as after attempt 1, placed before the sheet so that a refused
            ' spot never opens one.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle5_4.Top = ctrl4.Top And triangle5_4.Left = ctrl4.Left And ctrl4.Name <> "triangle5_4" Then
                                    triangle5_4.Enabled = True
                                    triangle5_4.Top = triangle5_1.Top
                                    triangle5_4.Left = triangle5_1.Left
                                    triangle5_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' The sheet is built as in attempt 1 but from this attempt's pairs: chiffre2g with
            ' chiffre1d, chiffre3d with chiffre1g, and chiffre4b with chiffre1h.
            If trg2 = 1 Then

                Dim oCal As New calculseul

                oCal.Show()

                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then

                    oCal.chiffre1.Text = chiffre2g
                    oCal.chiffre2.Text = chiffre1d
                    oCal.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger number first again. With chiffre1d = 8 and chiffre2g = 5 the row
                    ' reads 8 - 5, and a tie puts chiffre1d first.
                    If chiffre2g > chiffre1d Then
                        oCal.chiffre1.Text = chiffre2g
                        oCal.chiffre2.Text = chiffre1d
                    Else
                        oCal.chiffre1.Text = chiffre1d
                        oCal.chiffre2.Text = chiffre2g
                    End If
                    oCal.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then

                        oCal.chiffre1.Text = chiffre2g
                        oCal.chiffre2.Text = chiffre1d
                    Else

                        oCal.chiffre1.Text = chiffre1d
                        oCal.chiffre2.Text = chiffre2g
                    End If
                    oCal.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        oCal.chiffre1.Text = chiffre2g
                        oCal.chiffre2.Text = chiffre1d
                    Else
                        oCal.chiffre1.Text = chiffre1d
                        oCal.chiffre2.Text = chiffre2g
                    End If
                    oCal.signe1.Text = ":"
                End If
                ' Row two appears only if the left neighbour matched.
                If trd2 = 1 Then
                    If operation = 1 Then

                        oCal.chiffre3.Text = chiffre3d
                        oCal.chiffre4.Text = chiffre1g
                        oCal.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            oCal.chiffre3.Text = chiffre3d
                            oCal.chiffre4.Text = chiffre1g
                        Else
                            oCal.chiffre3.Text = chiffre1g
                            oCal.chiffre4.Text = chiffre3d
                        End If
                        oCal.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then

                            oCal.chiffre3.Text = chiffre3d
                            oCal.chiffre4.Text = chiffre1g
                        Else

                            oCal.chiffre3.Text = chiffre1g
                            oCal.chiffre4.Text = chiffre3d
                        End If
                        oCal.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            oCal.chiffre3.Text = chiffre3d
                            oCal.chiffre4.Text = chiffre1g
                        Else
                            oCal.chiffre3.Text = chiffre1g
                            oCal.chiffre4.Text = chiffre3d
                        End If
                        oCal.signe2.Text = ":"
                    End If
                End If
                ' Row three appears only if the piece above matched.
                If trh2 = 1 Then
                    If operation = 1 Then

                        oCal.chiffre5.Text = chiffre4b
                        oCal.chiffre6.Text = chiffre1h
                        oCal.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            oCal.chiffre5.Text = chiffre4b
                            oCal.chiffre6.Text = chiffre1h
                        Else
                            oCal.chiffre5.Text = chiffre1h
                            oCal.chiffre6.Text = chiffre4b
                        End If
                        oCal.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            oCal.chiffre5.Text = chiffre4b
                            oCal.chiffre6.Text = chiffre1h
                        Else
                            oCal.chiffre5.Text = chiffre1h
                            oCal.chiffre6.Text = chiffre4b
                        End If
                        oCal.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            oCal.chiffre5.Text = chiffre4b
                            oCal.chiffre6.Text = chiffre1h
                        Else
                            oCal.chiffre5.Text = chiffre1h
                            oCal.chiffre6.Text = chiffre4b
                        End If
                        oCal.signe3.Text = ":"
                    End If
                End If
                ' Unmatched rows and the total are blanked and disabled exactly as in attempt 1.
                If trd2 = 0 Then
                    oCal.chiffre3.Text = "/"
                    oCal.chiffre4.Text = "/"
                    oCal.resultat2.Text = "/"
                    oCal.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    oCal.chiffre5.Text = "/"
                    oCal.chiffre6.Text = "/"
                    oCal.resultat3.Text = "/"
                    oCal.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    oCal.total.Text = "/"
                    oCal.total.Enabled = False
                End If

                ' Operand labels are prefixed as in attempt 1, only on rows that were filled.
                If chiffremultiple = 1 Then

                    oCal.m1.Text = nombrechiffre & " x"
                    oCal.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then

                        oCal.m3.Text = nombrechiffre & " x"
                        oCal.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then

                        oCal.m5.Text = nombrechiffre & " x"
                        oCal.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Attempt 3 runs only when neither side attempt found a placed piece in range. It targets
        ' the spot directly under a placed piece, 53 pixels lower at the same Left.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            ' The same height guard against socle1 applies, measured from the
                            ' dragged piece's current Top.
                            If ctrl.Enabled = False And triangle5_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                couleur_triangle()
                                ' The window is ±10 pixels around that spot. Example: a placed
                                ' piece at Left 300, Top 50 puts the target at Top 103, and a drop
                                ' at Left 305, Top 110 gives a vertical offset of 7 and a
                                ' horizontal offset of 5, so it docks.
                                If triangle5_4.Top - ctrl.Top - 53 <= 10 And triangle5_4.Top - ctrl.Top - 53 >= -10 And (triangle5_4.Left - ctrl.Left <= 10 And (triangle5_4.Left - ctrl.Left) >= -10) Then
                                    ' Bottom edges accept codes 1 and 4. The number goes to
                                    ' chiffre2b for row one with chiffre1h (7).
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle5_4.Top = ctrl.Top + 53
                                        triangle5_4.Left = ctrl.Left
                                        triangle5_4.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle5_4.Top = triangle5_1.Top
                                        triangle5_4.Left = triangle5_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour exactly 30 pixels to the left, with a right (d) edge of code 3 or 4.
            ' Row two pairs chiffre3d with chiffre1g, and trd3 records the match.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    If triangle5_4.Left - 30 = ctrl2.Left And triangle5_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle5_4.Top = triangle5_1.Top
                                            triangle5_4.Left = triangle5_1.Left
                                            triangle5_4.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right neighbour exactly 30 pixels to the right, with a left (g) edge of code 2 or 4.
            ' Row three pairs chiffre4g with chiffre1d, and the flag is trh3 even though this edge
            ' is a side.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()
                                    If triangle5_4.Left + 30 = ctrl3.Left And triangle5_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle5_4.Top = triangle5_1.Top
                                            triangle5_4.Left = triangle5_1.Left
                                            triangle5_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' Same overlap check again. A rejection here leaves the counter untouched.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle5_4.Top = ctrl4.Top And triangle5_4.Left = ctrl4.Left And ctrl4.Name <> "triangle5_4" Then
                                    triangle5_4.Enabled = True

                                    triangle5_4.Top = triangle5_1.Top
                                    triangle5_4.Left = triangle5_1.Left
                                    triangle5_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Sheet for attempt 3: row one comes from the piece above, row two from the left
            ' neighbour and row three from the right neighbour.
            If trg3 = 1 Then

                Dim oCal As New calculseul
                oCal.Show()

                Timer2.Enabled = True
                valide.Text = "1"

                ' Same sign rules. Subtraction and division put the larger of chiffre2b and
                ' chiffre1h first, with a tie putting chiffre1h first.
                If operation = 1 Then

                    oCal.chiffre1.Text = chiffre2b
                    oCal.chiffre2.Text = chiffre1h
                    oCal.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        oCal.chiffre1.Text = chiffre2b
                        oCal.chiffre2.Text = chiffre1h
                    Else
                        oCal.chiffre1.Text = chiffre1h
                        oCal.chiffre2.Text = chiffre2b
                    End If
                    oCal.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then

                        oCal.chiffre1.Text = chiffre2b
                        oCal.chiffre2.Text = chiffre1h
                    Else

                        oCal.chiffre1.Text = chiffre1h
                        oCal.chiffre2.Text = chiffre2b
                    End If
                    oCal.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        oCal.chiffre1.Text = chiffre2b
                        oCal.chiffre2.Text = chiffre1h
                    Else
                        oCal.chiffre1.Text = chiffre1h
                        oCal.chiffre2.Text = chiffre2b
                    End If
                    oCal.signe1.Text = ":"
                End If
                ' Row two pairs chiffre3d with chiffre1g (6) when the left neighbour matched.
                If trd3 = 1 Then
                    If operation = 1 Then

                        oCal.chiffre3.Text = chiffre3d
                        oCal.chiffre4.Text = chiffre1g
                        oCal.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            oCal.chiffre3.Text = chiffre3d
                            oCal.chiffre4.Text = chiffre1g
                        Else
                            oCal.chiffre3.Text = chiffre1g
                            oCal.chiffre4.Text = chiffre3d
                        End If
                        oCal.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then

                            oCal.chiffre3.Text = chiffre3d
                            oCal.chiffre4.Text = chiffre1g
                        Else

                            oCal.chiffre3.Text = chiffre1g
                            oCal.chiffre4.Text = chiffre3d
                        End If
                        oCal.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            oCal.chiffre3.Text = chiffre3d
                            oCal.chiffre4.Text = chiffre1g
                        Else
                            oCal.chiffre3.Text = chiffre1g
                            oCal.chiffre4.Text = chiffre3d
                        End If
                        oCal.signe2.Text = ":"
                    End If
                End If


                ' Row three pairs chiffre4g with chiffre1d (8) when the right neighbour matched.
                If trh3 = 1 Then
                    If operation = 1 Then

                        oCal.chiffre5.Text = chiffre4g
                        oCal.chiffre6.Text = chiffre1d
                        oCal.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            oCal.chiffre5.Text = chiffre4g
                            oCal.chiffre6.Text = chiffre1d
                        Else
                            oCal.chiffre5.Text = chiffre1d
                            oCal.chiffre6.Text = chiffre4g
                        End If
                        oCal.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then

                            oCal.chiffre5.Text = chiffre4g
                            oCal.chiffre6.Text = chiffre1d
                        Else

                            oCal.chiffre5.Text = chiffre1d
                            oCal.chiffre6.Text = chiffre4g
                        End If
                        oCal.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            oCal.chiffre5.Text = chiffre4g
                            oCal.chiffre6.Text = chiffre1d
                        Else
                            oCal.chiffre5.Text = chiffre1d
                            oCal.chiffre6.Text = chiffre4g
                        End If
                        oCal.signe3.Text = ":"
                    End If
                End If

                ' A missing left neighbour blanks and disables row two.
                If trd3 = 0 Then
                    oCal.chiffre3.Text = "/"
                    oCal.chiffre4.Text = "/"
                    oCal.resultat2.Text = "/"
                    oCal.resultat2.Enabled = False
                End If

                ' A missing right neighbour blanks and disables row three.
                If trh3 = 0 Then
                    oCal.chiffre5.Text = "/"
                    oCal.chiffre6.Text = "/"
                    oCal.resultat3.Text = "/"
                    oCal.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    oCal.total.Text = "/"
                    oCal.total.Enabled = False
                End If

                ' Operand labels are prefixed only on filled rows, as in the other attempts.
                If chiffremultiple = 1 Then

                    oCal.m1.Text = nombrechiffre & " x"
                    oCal.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        oCal.m3.Text = nombrechiffre & " x"
                        oCal.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        oCal.m5.Text = nombrechiffre & " x"
                        oCal.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No attempt docked, so the piece goes back home. It stays enabled, since only a dock
        ' disables it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle5_4.Top = triangle5_1.Top
            triangle5_4.Left = triangle5_1.Left
        End If


        ' Each drop that docked and survived the neighbour and overlap checks adds one to
        ' compteurtriangle and shows it in compteur. Rejections have already exited and never
        ' reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
    End Sub
End Class
