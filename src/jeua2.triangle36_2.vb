' Handles the release of tile triangle36_2 on Panel1: the tile is snapped next to a tile that is
' already placed when the facing side codes agree, and the side numbers are then put into a new
' calculseul form as up to three arithmetic rows. Three placements are tried in a fixed order: 30
' px to the right of a placed tile, then 30 px to its left, then 53 px below it. Each placement
' then checks further neighbours at exact offsets and checks for overlap before the form is built.
' State is shared through fields: couleur1 must be set before couleur_triangle() is called and
' couleur is read afterwards, and chiffre must be set before chiffrage() is called, with the
' result read from chiffred, chiffreg or chiffreb. Any rejection returns the tile to
' triangle36_1's position and leaves with Exit Sub, so it opens no form and does not change the
' counter.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Placement runs entirely inside this handler. The tile's position at release is its only
    ''' input, and no drag state is kept between the three placement attempts.
    ''' </summary>
    Private Sub triangle36_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle36_2.MouseUpEvent
        ' The right button hides this tile and brings triangle36_3 forward. The placement checks
        ' below do not run for triangle36_2 on the same release.
        If e.button = 2 Then
            triangle36_2.Visible = False
            triangle36_3.Visible = True
            triangle36_3.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. Any button other than 1 or 2 still runs the
        ' placement logic below but leaves this flag as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are fields, so values from the previous release would otherwise survive.
        ' trg1, trg2 and trg3 record which placement succeeded, and the trd and trh flags of the
        ' same number record whether the second or third neighbour was found. Every later branch
        ' reads them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this tile's own side values. Each form row pairs one of them with the facing
        ' value read from a neighbour: chiffre1g, chiffre1d or chiffre1h depending on the side
        ' touched.
        chiffre1g = 6
        chiffre1d = 6
        chiffre1h = 3
        ' First attempt: place to the right of a placed tile. Candidate names are triangle1_1
        ' through triangle61_5 with odd suffixes only, which is 183 names. For each name the whole
        ' of Panel1.Controls is scanned for a control with that name.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A tile counts as placed only when it is disabled. Drops at or below
                        ' socle1.Top minus the height of triangle1_1 never snap here and fall
                        ' through to the later attempts.
                        If ctrl.Enabled = False And triangle36_2.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' "triangle12_3" gives "12_3" and couleur1 becomes "coul12_3d". The
                            ' length of 12 is larger than any suffix built here.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The tolerance is ±10 px on both axes around the spot 30 px right of
                            ' the candidate. For a candidate at Left 100, Top 200 and this tile at
                            ' Left 135, Top 195, the differences are 135−130=5 and 195−200=−5, so
                            ' the tile matches and snaps to Left 130, Top 200.
                            If triangle36_2.Top - ctrl.Top <= 10 And (triangle36_2.Top - ctrl.Top >= -10) And (triangle36_2.Left - (ctrl.Left + 30) <= 10 And (triangle36_2.Left - (ctrl.Left + 30) >= -10)) Then
                                ' The candidate's side code must be 2 or 4 for this side. Any
                                ' other code sends the tile back and leaves the handler, so the
                                ' left and below attempts are never tried.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage() reads the field chiffre just set, and the value
                                    ' for this side is then taken from chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle36_2.Top = ctrl.Top
                                    triangle36_2.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed. The scans of other
                                    ' tiles test this same flag, and the overlap scan below
                                    ' excludes this tile by name for the same reason.
                                    triangle36_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A tile that is close enough but has the wrong code goes back
                                    ' to triangle36_1's position, and no other neighbour or
                                    ' direction is examined.
                                    triangle36_2.Top = triangle36_1.Top
                                    triangle36_2.Left = triangle36_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second neighbour: an already placed tile whose Left is exactly 30 px beyond the snapped
        ' position on the same row. Equality is exact because the position was just snapped.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The "g" side of this candidate is read, because it faces the
                                ' snapped tile from the right.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle36_2.Left + 30 = ctrl2.Left And triangle36_2.Top = ctrl2.Top Then
                                    ' On this side, codes 3 or 4 are accepted. On a mismatch the
                                    ' tile is also re-enabled, so it can be dragged again, and the
                                    ' form and counter are skipped.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds the second form row only if trd1 stays 1
                                        ' and no later check rejects the drop.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle36_2.Top = triangle36_1.Top
                                        triangle36_2.Left = triangle36_1.Left
                                        triangle36_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third neighbour: a placed tile exactly 53 px above, in the same column. Its "b" side is
        ' compared against codes 1 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' If the tile snapped to Top 200, Left 130, only a placed tile at
                                ' Top 147, Left 130 matches.
                                If triangle36_2.Top - 53 = ctrl3.Top And triangle36_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is the shared field for the "above" value, and
                                        ' the second placement writes the same field.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle36_2.Top = triangle36_1.Top
                                        triangle36_2.Left = triangle36_1.Left
                                        triangle36_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check: any placed tile with an even suffix that sits at exactly the same Top and
        ' Left rejects the drop. This scan runs even when the first attempt did not snap.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle36_2 itself has an even suffix and is disabled at its own
                            ' position after a snap, so its name is excluded or it would always
                            ' collide with itself.
                            If triangle36_2.Top = ctrl4.Top And triangle36_2.Left = ctrl4.Left And ctrl4.Name <> "triangle36_2" Then
                                ' The drop is undone here after the earlier steps may already have
                                ' snapped and disabled the tile, so the tile is re-enabled and
                                ' moved home before leaving without a form.
                                triangle36_2.Enabled = True
                                triangle36_2.Top = triangle36_1.Top
                                triangle36_2.Left = triangle36_1.Left
                                triangle36_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Row 1 is always filled when the first attempt snapped. Rows 2 and 3 depend on trd1 and
        ' trh1. The form is shown first and then its text boxes are set.
        If trg1 = 1 Then
            Dim nouveaucalcul As New calculseul
            nouveaucalcul.Show()
            ' The operation value picks the sign: 1 gives "+", 2 gives "-", 3 gives "x", 4 gives
            ' ":". Any other value leaves row 1's numbers and sign as the form created them.
            If operation = 1 Then
                nouveaucalcul.chiffre1.Text = chiffre2d
                ' For addition the neighbour's value always comes first.
                nouveaucalcul.chiffre2.Text = chiffre1g

                nouveaucalcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger operand is put first. With chiffre2d at 2 against
                ' chiffre1g at 6, the row reads 6 - 2.
                If chiffre2d > chiffre1g Then
                    nouveaucalcul.chiffre1.Text = chiffre2d
                    nouveaucalcul.chiffre2.Text = chiffre1g
                Else
                    nouveaucalcul.chiffre1.Text = chiffre1g
                    nouveaucalcul.chiffre2.Text = chiffre2d
                End If
                nouveaucalcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0,1), so 2*Rnd()+1 lies in [1,3) and Int gives 1 or 2.
                ' For example, 0.7 gives 2.4, then 2, so this tile's value comes first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    nouveaucalcul.chiffre1.Text = chiffre2d
                    nouveaucalcul.chiffre2.Text = chiffre1g

                Else
                    nouveaucalcul.chiffre1.Text = chiffre1g
                    nouveaucalcul.chiffre2.Text = chiffre2d
                End If
                nouveaucalcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    nouveaucalcul.chiffre1.Text = chiffre2d
                    nouveaucalcul.chiffre2.Text = chiffre1g
                Else
                    nouveaucalcul.chiffre1.Text = chiffre1g
                    nouveaucalcul.chiffre2.Text = chiffre2d
                End If
                nouveaucalcul.signe1.Text = ":"
            End If
            ' Row 2 pairs the right-hand neighbour's "g" value with this tile's chiffre1d,
            ' following the same operation rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    nouveaucalcul.chiffre3.Text = chiffre3g
                    nouveaucalcul.chiffre4.Text = chiffre1d
                    nouveaucalcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        nouveaucalcul.chiffre3.Text = chiffre3g
                        nouveaucalcul.chiffre4.Text = chiffre1d

                    Else
                        nouveaucalcul.chiffre3.Text = chiffre1d
                        nouveaucalcul.chiffre4.Text = chiffre3g
                    End If
                    nouveaucalcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        nouveaucalcul.chiffre3.Text = chiffre3g
                        nouveaucalcul.chiffre4.Text = chiffre1d

                    Else
                        nouveaucalcul.chiffre3.Text = chiffre1d
                        nouveaucalcul.chiffre4.Text = chiffre3g
                    End If
                    nouveaucalcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        nouveaucalcul.chiffre3.Text = chiffre3g
                        nouveaucalcul.chiffre4.Text = chiffre1d
                    Else
                        nouveaucalcul.chiffre3.Text = chiffre1d
                        nouveaucalcul.chiffre4.Text = chiffre3g
                    End If
                    nouveaucalcul.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbour's "b" value with this tile's chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    nouveaucalcul.chiffre5.Text = chiffre4b
                    nouveaucalcul.chiffre6.Text = chiffre1h
                    nouveaucalcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        nouveaucalcul.chiffre5.Text = chiffre4b
                        nouveaucalcul.chiffre6.Text = chiffre1h
                    Else
                        nouveaucalcul.chiffre5.Text = chiffre1h
                        nouveaucalcul.chiffre6.Text = chiffre4b

                    End If
                    nouveaucalcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        nouveaucalcul.chiffre5.Text = chiffre4b
                        nouveaucalcul.chiffre6.Text = chiffre1h

                    Else
                        nouveaucalcul.chiffre5.Text = chiffre1h
                        nouveaucalcul.chiffre6.Text = chiffre4b
                    End If
                    nouveaucalcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        nouveaucalcul.chiffre5.Text = chiffre4b
                        nouveaucalcul.chiffre6.Text = chiffre1h
                    Else
                        nouveaucalcul.chiffre5.Text = chiffre1h
                        nouveaucalcul.chiffre6.Text = chiffre4b
                    End If
                    nouveaucalcul.signe3.Text = ":"

                End If

            End If

            ' A row with no neighbour shows "/" in both operands and its result, and the result
            ' box is disabled so it cannot be filled in.
            If trd1 = 0 Then
                nouveaucalcul.chiffre3.Text = "/"
                nouveaucalcul.chiffre4.Text = "/"
                nouveaucalcul.resultat2.Text = "/"
                nouveaucalcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                nouveaucalcul.chiffre5.Text = "/"
                nouveaucalcul.chiffre6.Text = "/"
                nouveaucalcul.resultat3.Text = "/"
                nouveaucalcul.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are unused, which leaves row 1
            ' alone.
            If trd1 = 0 And trh1 = 0 Then
                nouveaucalcul.total.Text = "/"
                nouveaucalcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand of an active row gets a multiplier label
            ' built from nombrechiffre. Rows 2 and 3 are labelled only if their neighbour was
            ' found.
            If chiffremultiple = 1 Then
                nouveaucalcul.m1.Text = nombrechiffre & " x"
                nouveaucalcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    nouveaucalcul.m3.Text = nombrechiffre & " x"
                    nouveaucalcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    nouveaucalcul.m5.Text = nombrechiffre & " x"
                    nouveaucalcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, reached only when the first did not snap: place the tile 30 px to the
        ' left of a placed tile, with the candidate's "g" side facing it.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle36_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This mirrors the first test around ctrl.Left − 30. For a
                                ' candidate at Left 100, Top 200, this tile at Left 62, Top 204
                                ' gives 62−70=−8 and 4, so it snaps to Left 70, Top 200.
                                If triangle36_2.Top - ctrl.Top <= 10 And (triangle36_2.Top - ctrl.Top >= -10) And (triangle36_2.Left - (ctrl.Left - 30) <= 10 And (triangle36_2.Left - (ctrl.Left - 30) >= -10)) Then
                                    ' Codes 3 or 4 are accepted for the "g" side. Any other code
                                    ' sends the tile home and skips the below attempt.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle36_2.Top = ctrl.Top
                                        triangle36_2.Left = ctrl.Left - 30
                                        triangle36_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path. Nothing else in
                                        ' this handler reads it.
                                        gauche = 1

                                    Else
                                        triangle36_2.Top = triangle36_1.Top
                                        triangle36_2.Left = triangle36_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second neighbour on this path: a placed tile exactly 30 px to the left, whose "d"
            ' side must carry code 2 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle36_2.Left - 30 = ctrl2.Left And triangle36_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is shared with the third placement, which
                                            ' fills it in the same way for its left neighbour.
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle36_2.Top = triangle36_1.Top
                                            triangle36_2.Left = triangle36_1.Left
                                            triangle36_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Third neighbour: a placed tile exactly 53 px above, checked the same way as in the
            ' first placement and written to the same chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle36_2.Top - 53 = ctrl3.Top And triangle36_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle36_2.Top = triangle36_1.Top
                                            triangle36_2.Left = triangle36_1.Left
                                            triangle36_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap rejection is repeated after this placement and uses the same exclusion
            ' of the tile's own name.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle36_2.Top = ctrl4.Top And triangle36_2.Left = ctrl4.Left And ctrl4.Name <> "triangle36_2" Then
                                    triangle36_2.Enabled = True
                                    triangle36_2.Top = triangle36_1.Top
                                    triangle36_2.Left = triangle36_1.Left
                                    triangle36_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' On this path, row 1 pairs the candidate's "g" value chiffre2g with this tile's
            ' chiffre1d, because the candidate lies to the right.
            If trg2 = 1 Then
                Dim nouveaucalcul As New calculseul
                nouveaucalcul.Show()
                If operation = 1 Then
                    nouveaucalcul.chiffre1.Text = chiffre2g
                    nouveaucalcul.chiffre2.Text = chiffre1d

                    nouveaucalcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        nouveaucalcul.chiffre1.Text = chiffre2g
                        nouveaucalcul.chiffre2.Text = chiffre1d
                    Else
                        nouveaucalcul.chiffre1.Text = chiffre1d
                        nouveaucalcul.chiffre2.Text = chiffre2g
                    End If
                    nouveaucalcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        nouveaucalcul.chiffre1.Text = chiffre2g
                        nouveaucalcul.chiffre2.Text = chiffre1d
                    Else
                        nouveaucalcul.chiffre1.Text = chiffre1d
                        nouveaucalcul.chiffre2.Text = chiffre2g
                    End If
                    nouveaucalcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        nouveaucalcul.chiffre1.Text = chiffre2g
                        nouveaucalcul.chiffre2.Text = chiffre1d

                    Else
                        nouveaucalcul.chiffre1.Text = chiffre1d
                        nouveaucalcul.chiffre2.Text = chiffre2g
                    End If
                    nouveaucalcul.signe1.Text = ":"

                End If
                ' Row 2 pairs the left neighbour's chiffre3d with this tile's chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        nouveaucalcul.chiffre3.Text = chiffre3d
                        nouveaucalcul.chiffre4.Text = chiffre1g
                        nouveaucalcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            nouveaucalcul.chiffre3.Text = chiffre3d
                            nouveaucalcul.chiffre4.Text = chiffre1g

                        Else
                            nouveaucalcul.chiffre3.Text = chiffre1g
                            nouveaucalcul.chiffre4.Text = chiffre3d
                        End If
                        nouveaucalcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            nouveaucalcul.chiffre3.Text = chiffre3d
                            nouveaucalcul.chiffre4.Text = chiffre1g

                        Else
                            nouveaucalcul.chiffre3.Text = chiffre1g
                            nouveaucalcul.chiffre4.Text = chiffre3d
                        End If
                        nouveaucalcul.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            nouveaucalcul.chiffre3.Text = chiffre3d
                            nouveaucalcul.chiffre4.Text = chiffre1g

                        Else
                            nouveaucalcul.chiffre3.Text = chiffre1g
                            nouveaucalcul.chiffre4.Text = chiffre3d
                        End If
                        nouveaucalcul.signe2.Text = ":"


                    End If
                End If
                ' Row 3 is built in the same way as in the first placement, from chiffre4b and
                ' chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        nouveaucalcul.chiffre5.Text = chiffre4b
                        nouveaucalcul.chiffre6.Text = chiffre1h
                        nouveaucalcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            nouveaucalcul.chiffre5.Text = chiffre4b
                            nouveaucalcul.chiffre6.Text = chiffre1h
                        Else
                            nouveaucalcul.chiffre5.Text = chiffre1h
                            nouveaucalcul.chiffre6.Text = chiffre4b

                        End If
                        nouveaucalcul.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            nouveaucalcul.chiffre5.Text = chiffre4b
                            nouveaucalcul.chiffre6.Text = chiffre1h
                        Else
                            nouveaucalcul.chiffre5.Text = chiffre1h
                            nouveaucalcul.chiffre6.Text = chiffre4b
                        End If
                        nouveaucalcul.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            nouveaucalcul.chiffre5.Text = chiffre4b
                            nouveaucalcul.chiffre6.Text = chiffre1h

                        Else
                            nouveaucalcul.chiffre5.Text = chiffre1h
                            nouveaucalcul.chiffre6.Text = chiffre4b
                        End If
                        nouveaucalcul.signe3.Text = ":"

                    End If
                End If

                ' Unused rows are marked with "/" exactly as in the first placement.
                If trd2 = 0 Then
                    nouveaucalcul.chiffre3.Text = "/"
                    nouveaucalcul.chiffre4.Text = "/"
                    nouveaucalcul.resultat2.Text = "/"
                    nouveaucalcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    nouveaucalcul.chiffre5.Text = "/"
                    nouveaucalcul.chiffre6.Text = "/"
                    nouveaucalcul.resultat3.Text = "/"
                    nouveaucalcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    nouveaucalcul.total.Text = "/"
                    nouveaucalcul.total.Enabled = False
                End If
                ' Multiplier labels follow the trd2 and trh2 flags of this path.
                If chiffremultiple = 1 Then
                    nouveaucalcul.m1.Text = nombrechiffre & " x"
                    nouveaucalcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        nouveaucalcul.m3.Text = nombrechiffre & " x"
                        nouveaucalcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        nouveaucalcul.m5.Text = nombrechiffre & " x"
                        nouveaucalcul.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If

        ' Third attempt, reached only when neither side placement snapped: hang the tile 53 px
        ' below a placed tile, with the candidate's "b" side facing it.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle36_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The tolerance is again ±10 px. For a candidate at Top 100, Left
                                ' 50, this tile at Top 158, Left 45 gives 158−100−53=5 and −5, so
                                ' it snaps to Top 153, Left 50.
                                If triangle36_2.Top - ctrl.Top - 53 <= 10 And (triangle36_2.Top - ctrl.Top - 53 >= -10) And (triangle36_2.Left - ctrl.Left <= 10 And (triangle36_2.Left - ctrl.Left >= -10)) Then
                                    ' Codes 1 or 4 are accepted for the "b" side. A mismatch sends
                                    ' the tile home and ends the handler.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle36_2.Top = ctrl.Top + 53
                                        triangle36_2.Left = ctrl.Left
                                        triangle36_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle36_2.Top = triangle36_1.Top
                                        triangle36_2.Left = triangle36_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second neighbour: a placed tile exactly 30 px to the left whose "d" side carries
            ' code 2 or 4. Its value goes to chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle36_2.Left - 30 = ctrl2.Left And triangle36_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle36_2.Top = triangle36_1.Top
                                            triangle36_2.Left = triangle36_1.Left
                                            triangle36_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Third neighbour on this path: a placed tile exactly 30 px to the right, whose "g"
            ' side carries code 3 or 4. Here trh3 marks that right-hand neighbour, not a tile
            ' above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle36_2.Left + 30 = ctrl3.Left And triangle36_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' chiffre4g is written only on this path and is read
                                            ' only by row 3 of this placement's form.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle36_2.Top = triangle36_1.Top
                                            triangle36_2.Left = triangle36_1.Left
                                            triangle36_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap rejection runs a third time, after this placement.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle36_2.Top = ctrl4.Top And triangle36_2.Left = ctrl4.Left And ctrl4.Name <> "triangle36_2" Then
                                    triangle36_2.Enabled = True
                                    triangle36_2.Top = triangle36_1.Top
                                    triangle36_2.Left = triangle36_1.Left
                                    triangle36_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the upper tile's chiffre2b with this tile's chiffre1h, because the
            ' contact is on this tile's upper side.
            If trg3 = 1 Then
                Dim nouveaucalcul As New calculseul
                nouveaucalcul.Show()
                If operation = 1 Then
                    nouveaucalcul.chiffre1.Text = chiffre2b
                    nouveaucalcul.chiffre2.Text = chiffre1h

                    nouveaucalcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        nouveaucalcul.chiffre1.Text = chiffre2b
                        nouveaucalcul.chiffre2.Text = chiffre1h
                    Else
                        nouveaucalcul.chiffre1.Text = chiffre1h
                        nouveaucalcul.chiffre2.Text = chiffre2b
                    End If
                    nouveaucalcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        nouveaucalcul.chiffre1.Text = chiffre2b
                        nouveaucalcul.chiffre2.Text = chiffre1h
                    Else
                        nouveaucalcul.chiffre1.Text = chiffre1h
                        nouveaucalcul.chiffre2.Text = chiffre2b
                    End If
                    nouveaucalcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        nouveaucalcul.chiffre1.Text = chiffre2b
                        nouveaucalcul.chiffre2.Text = chiffre1h

                    Else
                        nouveaucalcul.chiffre1.Text = chiffre1h
                        nouveaucalcul.chiffre2.Text = chiffre2b
                    End If
                    nouveaucalcul.signe1.Text = ":"

                End If
                ' Row 2 pairs the left neighbour's chiffre3d with chiffre1g, the same pairing as
                ' in the second placement.
                If trd3 = 1 Then
                    If operation = 1 Then
                        nouveaucalcul.chiffre3.Text = chiffre3d
                        nouveaucalcul.chiffre4.Text = chiffre1g
                        nouveaucalcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            nouveaucalcul.chiffre3.Text = chiffre3d
                            nouveaucalcul.chiffre4.Text = chiffre1g
                        Else
                            nouveaucalcul.chiffre3.Text = chiffre1g
                            nouveaucalcul.chiffre4.Text = chiffre3d
                        End If
                        nouveaucalcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            nouveaucalcul.chiffre3.Text = chiffre3d
                            nouveaucalcul.chiffre4.Text = chiffre1g
                        Else
                            nouveaucalcul.chiffre3.Text = chiffre1g
                            nouveaucalcul.chiffre4.Text = chiffre3d
                        End If
                        nouveaucalcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            nouveaucalcul.chiffre3.Text = chiffre3d
                            nouveaucalcul.chiffre4.Text = chiffre1g
                        Else
                            nouveaucalcul.chiffre3.Text = chiffre1g
                            nouveaucalcul.chiffre4.Text = chiffre3d
                        End If
                        nouveaucalcul.signe2.Text = ":"
                    End If
                End If

                ' Row 3 pairs the right neighbour's chiffre4g with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        nouveaucalcul.chiffre5.Text = chiffre4g
                        nouveaucalcul.chiffre6.Text = chiffre1d
                        nouveaucalcul.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then
                            nouveaucalcul.chiffre5.Text = chiffre4g
                            nouveaucalcul.chiffre6.Text = chiffre1d
                        Else
                            nouveaucalcul.chiffre5.Text = chiffre1d
                            nouveaucalcul.chiffre6.Text = chiffre4g
                        End If
                        nouveaucalcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            nouveaucalcul.chiffre5.Text = chiffre4g
                            nouveaucalcul.chiffre6.Text = chiffre1d
                        Else
                            nouveaucalcul.chiffre5.Text = chiffre1d
                            nouveaucalcul.chiffre6.Text = chiffre4g
                        End If
                        nouveaucalcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            nouveaucalcul.chiffre5.Text = chiffre4g
                            nouveaucalcul.chiffre6.Text = chiffre1d
                        Else
                            nouveaucalcul.chiffre5.Text = chiffre1d
                            nouveaucalcul.chiffre6.Text = chiffre4g
                        End If
                        nouveaucalcul.signe3.Text = ":"
                    End If
                End If

                ' Rows without a neighbour are marked with "/", and the total box is disabled when
                ' neither extra row exists.
                If trd3 = 0 Then
                    nouveaucalcul.chiffre3.Text = "/"
                    nouveaucalcul.chiffre4.Text = "/"
                    nouveaucalcul.resultat2.Text = "/"
                    nouveaucalcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    nouveaucalcul.chiffre5.Text = "/"
                    nouveaucalcul.chiffre6.Text = "/"
                    nouveaucalcul.resultat3.Text = "/"
                    nouveaucalcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    nouveaucalcul.total.Text = "/"
                    nouveaucalcul.total.Enabled = False
                End If
                ' Multiplier labels here follow the trd3 and trh3 flags.
                If chiffremultiple = 1 Then
                    nouveaucalcul.m1.Text = nombrechiffre & " x"
                    nouveaucalcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        nouveaucalcul.m3.Text = nombrechiffre & " x"
                        nouveaucalcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        nouveaucalcul.m5.Text = nombrechiffre & " x"
                        nouveaucalcul.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If


        End If

        ' None of the three attempts snapped, so the tile returns to triangle36_1's position. It
        ' stays enabled because no path disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle36_2.Top = triangle36_1.Top
            triangle36_2.Left = triangle36_1.Left
        End If

        ' The counter rises by one for each accepted drop. Every rejection left earlier through
        ' Exit Sub, so a rejected drop never reaches this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
