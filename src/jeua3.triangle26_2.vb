' Handles the release of the draggable piece triangle26_2 on Panel1 and decides whether it can be
' placed next to triangles already fixed there. A right release swaps it for triangle26_3. Any
' other release tries three placements in order: to the right of a disabled odd-suffixed triangle,
' then to its left, then below it. Later placements run only if the earlier ones did not snap.
' Each placement reads values through couleur_triangle and chiffrage via the shared couleur1,
' chiffre, couleur and chiffred/chiffreg/chiffreb fields, then checks further touching neighbours
' and overlap. It finally opens a calculseul form with up to three operations chosen by operation,
' while rejected drops send the piece back to triangle26_1's position.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' e.button is 2 for a right release and 1 for a left release; other values skip both branches
    ''' and still run the placement logic.
    ''' </summary>
    Private Sub triangle26_2_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle26_2.MouseUpEvent
        ' The right-button branch exits, so the drop checks below do not run for right releases.
        If e.button = 2 Then
            ' The swap hides this piece and shows triangle26_3 on top of the other controls. No
            ' position, placement flag or counter is changed on this path.
            triangle26_2.Visible = False
            triangle26_3.Visible = True
            triangle26_3.BringToFront()
            Exit Sub

        End If
        ' Only a left release clears _mouseDown. Releases with any other non-right button run the
        ' same placement checks with the flag left unchanged.
        If e.button = 1 Then
            _mouseDown = False

        End If
        ' All nine flags restart at zero on every release, so nothing from an earlier drop leaks
        ' in. trg1, trg2 and trg3 record which placement attempt snapped, and trd and trh record
        ' whether the second and third form rows were found for that attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' The piece's own three values are reset on every release and paired with neighbour values
        ' when the form is filled. chiffre1g is always paired with a value read through a 'd'
        ' name, chiffre1d with a 'g' name and chiffre1h with a 'b' name.
        chiffre1g = 4
        chiffre1d = 5
        chiffre1h = 8




        ' First attempt: build every name from triangle1_1 to triangle61_5 with an odd suffix and
        ' look each one up among Panel1's controls. Built names with no matching control simply
        ' never pass the name test.
        For a = 1 To 61


            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b

                ' Panel1.Controls is walked in full for each built name, so a name shared by
                ' several controls would be processed once per match.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then


                        ' Only disabled triangles act as anchors, and only while the piece's Top
                        ' is above the line socle1.Top minus triangle1_1.Height. For example, with
                        ' socle1.Top 500 and a height of 50, the Top must be less than 450.
                        If ctrl.Enabled = False And triangle26_2.Top < (socle1.Top - triangle1_1.Height) Then


                            ' Mid from position 9 drops the eight-letter prefix "triangle", so
                            ' triangle12_3 gives coul12_3d. couleur_triangle runs for every
                            ' disabled anchor, but its couleur result is only used when the
                            ' position test below passes.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"


                            Call couleur_triangle()


                            ' Snap test with a 10-pixel tolerance on both axes around the spot 30
                            ' pixels right of the anchor. An anchor at Top 100, Left 200 targets
                            ' (100, 230): a piece at Top 105, Left 238 passes (differences 5 and
                            ' 8), while Left 241 fails (difference 11).
                            If (triangle26_2.Top - ctrl.Top <= 10 And triangle26_2.Top - ctrl.Top >= -10) And (triangle26_2.Left - (ctrl.Left + 30) <= 10 And triangle26_2.Left - (ctrl.Left + 30) >= -10) Then

                                ' Only couleur 1 or 4 accepts this pairing. Any other value
                                ' returns the piece to triangle26_1's coordinates and ends the
                                ' handler before the counter update at the end.
                                If couleur = 1 Or couleur = 4 Then

                                    ' chiffre is given the same coul name before chiffrage is
                                    ' called, and the value is then taken from chiffred into
                                    ' chiffre2d for row one of the form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()

                                    chiffre2d = chiffred

                                    ' The piece is moved onto the exact target and disabled,
                                    ' making it a fixed piece. The neighbour checks below depend
                                    ' on this exact position because they compare coordinates with
                                    ' no tolerance.
                                    triangle26_2.Top = ctrl.Top
                                    triangle26_2.Left = ctrl.Left + 30


                                    triangle26_2.Enabled = False

                                    trg1 = 1
                                Else
                                    ' Rejection here only restores the coordinates; Enabled is
                                    ' left as it is, whereas the later reject paths also set it
                                    ' back to True.
                                    triangle26_2.Top = triangle26_1.Top
                                    triangle26_2.Left = triangle26_1.Left

                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' Second row of the first attempt: look for a disabled odd-suffixed triangle exactly 30
        ' pixels right of the snapped piece, on the same Top. A neighbour off by even one pixel is
        ' ignored and the row stays empty.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls


                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then





                                ' The neighbour is read through its 'g' name, so triangle27_1
                                ' would give coul27_1g.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                Call couleur_triangle()


                                If (triangle26_2.Left + 30 = ctrl2.Left) And triangle26_2.Top = ctrl2.Top Then


                                    ' Couleur 3 or 4 accepts the neighbour. Its value goes from
                                    ' chiffreg into chiffre3g, and trd1 marks row two of the form
                                    ' as present.
                                    If couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()


                                        chiffre3g = chiffreg

                                        trd1 = 1



                                    Else
                                        ' A mismatched neighbour undoes the whole placement. The
                                        ' piece returns to triangle26_1's position and is enabled
                                        ' again because the snap had disabled it, and the handler
                                        ' exits before any flag set so far is read.
                                        triangle26_2.Top = triangle26_1.Top
                                        triangle26_2.Left = triangle26_1.Left

                                        triangle26_2.Enabled = True

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next


                Next
            Next
        End If

        ' Third row: a disabled triangle whose Top is exactly 53 less than the piece's, at the
        ' same Left. For a piece at Top 153, Left 230, the neighbour must sit at Top 100, Left
        ' 230.
        If trg1 = 1 Then
            For f = 1 To 61

                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                Call couleur_triangle()


                                If (triangle26_2.Top - 53 = ctrl3.Top And triangle26_2.Left = ctrl3.Left) Then

                                    ' Below-neighbour rule: couleur 2 or 4 is accepted, the value
                                    ' is taken from chiffreb into chiffre4b, and trh1 marks row
                                    ' three as present.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()


                                        chiffre4b = chiffreb

                                        trh1 = 1
                                    Else
                                        triangle26_2.Top = triangle26_1.Top
                                        triangle26_2.Left = triangle26_1.Left

                                        triangle26_2.Enabled = True

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check against disabled even-suffixed triangles (suffix 2, 4 or 6) at exactly the
        ' piece's coordinates. It runs even when no snap happened, so a drop onto such a triangle
        ' is sent back before the other two attempts are tried.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes the piece itself. The piece belongs to this
                            ' even range and, after a snap, is disabled at exactly these
                            ' coordinates.
                            If triangle26_2.Top = ctrl4.Top And triangle26_2.Left = ctrl4.Left And ctrl4.Name <> "triangle26_2" Then
                                triangle26_2.Enabled = True
                                triangle26_2.Top = triangle26_1.Top
                                triangle26_2.Left = triangle26_1.Left

                                triangle26_2.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Opens a new calculseul form for the right-of placement. The form is shown first and its
        ' controls are filled afterwards. Row one always pairs chiffre2d with chiffre1g, and rows
        ' two and three are filled only when trd1 or trh1 is set.
        If trg1 = 1 Then
            Dim ouh As New calculseul

            ouh.Show()

            ' operation picks the sign for every row: 1 gives '+', 2 gives '-', 3 gives 'x' and 4
            ' gives ':'. Any other value leaves the operand and sign fields of all rows untouched
            ' by this handler.
            If operation = 1 Then
                ouh.chiffre1.Text = chiffre2d
                ouh.chiffre2.Text = chiffre1g
                ouh.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For '-' and ':', the value that compares greater goes into the first operand. On
                ' a tie the Else branch puts chiffre1g first, and chiffre2d 3 with chiffre1g 4
                ' gives 4 - 3.
                If chiffre2d > chiffre1g Then
                    ouh.chiffre1.Text = chiffre2d
                    ouh.chiffre2.Text = chiffre1g
                Else
                    ouh.chiffre1.Text = chiffre1g
                    ouh.chiffre2.Text = chiffre2d
                End If
                ouh.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Randomize reseeds the generator from the system timer. Because Rnd returns a
                ' value in [0, 1), Int(2 * Rnd() + 1) is 1 or 2: Rnd 0.7 gives Int(2.4) = 2, so
                ' chiffre1g is shown first.
                Randomize()

                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then
                    ouh.chiffre1.Text = chiffre2d
                    ouh.chiffre2.Text = chiffre1g


                Else
                    ouh.chiffre1.Text = chiffre1g
                    ouh.chiffre2.Text = chiffre2d

                End If
                ouh.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    ouh.chiffre1.Text = chiffre2d
                    ouh.chiffre2.Text = chiffre1g
                Else
                    ouh.chiffre1.Text = chiffre1g
                    ouh.chiffre2.Text = chiffre2d
                End If
                ouh.signe1.Text = ":"
            End If
            ' Row two pairs chiffre3g with chiffre1d under the same sign and ordering rules as row
            ' one.
            If trd1 = 1 Then

                If operation = 1 Then
                    ouh.chiffre3.Text = chiffre3g
                    ouh.chiffre4.Text = chiffre1d
                    ouh.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        ouh.chiffre3.Text = chiffre3g
                        ouh.chiffre4.Text = chiffre1d
                    Else
                        ouh.chiffre3.Text = chiffre1d
                        ouh.chiffre4.Text = chiffre3g
                    End If
                    ouh.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int(2 * Rnd() + 1)

                    ' Each row makes its own random draw, so for 'x' the rows can end up in
                    ' different orders.
                    If mul = 1 Then
                        ouh.chiffre3.Text = chiffre3g
                        ouh.chiffre4.Text = chiffre1d


                    Else
                        ouh.chiffre3.Text = chiffre1d
                        ouh.chiffre4.Text = chiffre3g


                    End If

                    ouh.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        ouh.chiffre3.Text = chiffre3g
                        ouh.chiffre4.Text = chiffre1d
                    Else
                        ouh.chiffre3.Text = chiffre1d
                        ouh.chiffre4.Text = chiffre3g
                    End If
                    ouh.signe2.Text = ":"
                End If
            End If
            ' Row three pairs chiffre4b with chiffre1h, again with the same rules.
            If trh1 = 1 Then

                If operation = 1 Then
                    ouh.chiffre5.Text = chiffre4b
                    ouh.chiffre6.Text = chiffre1h
                    ouh.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        ouh.chiffre5.Text = chiffre4b
                        ouh.chiffre6.Text = chiffre1h
                    Else
                        ouh.chiffre5.Text = chiffre1h
                        ouh.chiffre6.Text = chiffre4b
                    End If
                    ouh.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        ouh.chiffre5.Text = chiffre4b
                        ouh.chiffre6.Text = chiffre1h


                    Else
                        ouh.chiffre5.Text = chiffre1h
                        ouh.chiffre6.Text = chiffre4b

                    End If

                    ouh.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        ouh.chiffre5.Text = chiffre4b
                        ouh.chiffre6.Text = chiffre1h
                    Else
                        ouh.chiffre5.Text = chiffre1h
                        ouh.chiffre6.Text = chiffre4b
                    End If
                    ouh.signe3.Text = ":"
                End If

            End If


            ' A row with no neighbour shows '/' in both operands and in its result box, and that
            ' result box is disabled.
            If trd1 = 0 Then

                ouh.chiffre3.Text = "/"
                ouh.chiffre4.Text = "/"
                ouh.resultat2.Text = "/"
                ouh.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                ouh.chiffre5.Text = "/"
                ouh.chiffre6.Text = "/"
                ouh.resultat3.Text = "/"
                ouh.resultat3.Enabled = False
            End If

            ' When both extra rows are missing, the total box is also set to '/' and disabled.
            If trd1 = 0 And trh1 = 0 Then
                ouh.total.Text = "/"
                ouh.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each operand of a filled row gets a label made from
            ' nombrechiffre followed by " x". The m3 to m6 labels of empty rows are not set here.
            If chiffremultiple = 1 Then
                ouh.m1.Text = nombrechiffre & " x"
                ouh.m2.Text = nombrechiffre & " x"


                If trd1 = 1 Then
                    ouh.m3.Text = nombrechiffre & " x"
                    ouh.m4.Text = nombrechiffre & " x"
                End If


                If trh1 = 1 Then
                    ouh.m5.Text = nombrechiffre & " x"
                    ouh.m6.Text = nombrechiffre & " x"
                End If

            End If


        End If


        ' Second attempt, run only when the right-of snap did not happen: the piece may go 30
        ' pixels left of a disabled anchor. The anchor is read through its 'g' name and accepted
        ' with couleur 3 or 4, storing the value in chiffre2g.
        If trg1 = 0 Then
            For a = 1 To 61


                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And triangle26_2.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                Call couleur_triangle()


                                ' Same 10-pixel tolerance, now around ctrl.Left - 30. An anchor at
                                ' Left 200 targets 170, so a piece at Left 162 passes with a
                                ' difference of -8.
                                If (triangle26_2.Top - ctrl.Top <= 10 And triangle26_2.Top - ctrl.Top >= -10) And (triangle26_2.Left - (ctrl.Left - 30) <= 10 And triangle26_2.Left - (ctrl.Left - 30) >= -10) Then

                                    If couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()

                                        chiffre2g = chiffreg

                                        triangle26_2.Top = ctrl.Top
                                        triangle26_2.Left = ctrl.Left - 30


                                        triangle26_2.Enabled = False

                                        trg2 = 1
                                        ' gauche is set to 1 only on this left-of snap and is not
                                        ' read anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle26_2.Top = triangle26_1.Top
                                        triangle26_2.Left = triangle26_1.Left

                                        ' As in the first attempt, this reject restores only the
                                        ' coordinates and exits before the counter update.
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Second row of this attempt: a neighbour exactly 30 pixels left of the piece on the
            ' same Top. It is read through its 'd' name and accepted with couleur 1 or 4, filling
            ' chiffre3d and trd2.
            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls


                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()


                                    If (triangle26_2.Left - 30 = ctrl2.Left) And triangle26_2.Top = ctrl2.Top Then


                                        If couleur = 1 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()


                                            chiffre3d = chiffred

                                            trd2 = 1


                                        Else
                                            triangle26_2.Top = triangle26_1.Top
                                            triangle26_2.Left = triangle26_1.Left

                                            triangle26_2.Enabled = True

                                            ' A mismatched left neighbour undoes the left-of
                                            ' placement and re-enables the piece, as in the first
                                            ' attempt.
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If


            ' Same below-neighbour test as in the first attempt: exactly 53 pixels above, 'b'
            ' name, couleur 2 or 4. It fills chiffre4b and trh2 and shares chiffre4b with the
            ' first attempt, which did not run on this path.
            If trg2 = 1 Then
                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                    Call couleur_triangle()


                                    If (triangle26_2.Top - 53 = ctrl3.Top And triangle26_2.Left = ctrl3.Left) Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()


                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else
                                            triangle26_2.Top = triangle26_1.Top
                                            triangle26_2.Left = triangle26_1.Left

                                            triangle26_2.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated against this attempt's snapped coordinates, and on
            ' overlap the placement is undone before any form opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle26_2.Top = ctrl4.Top And triangle26_2.Left = ctrl4.Left And ctrl4.Name <> "triangle26_2" Then
                                    triangle26_2.Enabled = True
                                    triangle26_2.Top = triangle26_1.Top
                                    triangle26_2.Left = triangle26_1.Left

                                    triangle26_2.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the left-of placement, pairing chiffre2g with chiffre1d, chiffre3d with
            ' chiffre1g and chiffre4b with chiffre1h, with the same sign and ordering rules.
            If trg2 = 1 Then
                Dim ouh As New calculseul

                ouh.Show()


                If operation = 1 Then
                    ouh.chiffre1.Text = chiffre2g
                    ouh.chiffre2.Text = chiffre1d
                    ouh.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For '-' and ':', a tie between chiffre2g and chiffre1d puts chiffre1d first.
                    If chiffre2g > chiffre1d Then
                        ouh.chiffre1.Text = chiffre2g
                        ouh.chiffre2.Text = chiffre1d
                    Else
                        ouh.chiffre1.Text = chiffre1d
                        ouh.chiffre2.Text = chiffre2g
                    End If
                    ouh.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        ouh.chiffre1.Text = chiffre2g
                        ouh.chiffre2.Text = chiffre1d


                    Else
                        ouh.chiffre1.Text = chiffre1d
                        ouh.chiffre2.Text = chiffre2g

                    End If

                    ouh.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        ouh.chiffre1.Text = chiffre2g
                        ouh.chiffre2.Text = chiffre1d
                    Else
                        ouh.chiffre1.Text = chiffre1d
                        ouh.chiffre2.Text = chiffre2g
                    End If
                    ouh.signe1.Text = ":"
                End If


                ' Row two is filled only when the left neighbour was accepted, that is when trd2
                ' is set.
                If trd2 = 1 Then

                    If operation = 1 Then
                        ouh.chiffre3.Text = chiffre3d
                        ouh.chiffre4.Text = chiffre1g
                        ouh.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            ouh.chiffre3.Text = chiffre3d
                            ouh.chiffre4.Text = chiffre1g
                        Else
                            ouh.chiffre3.Text = chiffre1g
                            ouh.chiffre4.Text = chiffre3d
                        End If
                        ouh.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            ouh.chiffre3.Text = chiffre3d
                            ouh.chiffre4.Text = chiffre1g


                        Else
                            ouh.chiffre3.Text = chiffre1g
                            ouh.chiffre4.Text = chiffre3d


                        End If

                        ouh.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            ouh.chiffre3.Text = chiffre3d
                            ouh.chiffre4.Text = chiffre1g
                        Else
                            ouh.chiffre3.Text = chiffre1g
                            ouh.chiffre4.Text = chiffre3d
                        End If
                        ouh.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then

                    If operation = 1 Then
                        ouh.chiffre5.Text = chiffre4b
                        ouh.chiffre6.Text = chiffre1h
                        ouh.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            ouh.chiffre5.Text = chiffre4b
                            ouh.chiffre6.Text = chiffre1h
                        Else
                            ouh.chiffre5.Text = chiffre1h
                            ouh.chiffre6.Text = chiffre4b
                        End If
                        ouh.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            ouh.chiffre5.Text = chiffre4b
                            ouh.chiffre6.Text = chiffre1h


                        Else
                            ouh.chiffre5.Text = chiffre1h
                            ouh.chiffre6.Text = chiffre4b

                        End If

                        ouh.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            ouh.chiffre5.Text = chiffre4b
                            ouh.chiffre6.Text = chiffre1h
                        Else
                            ouh.chiffre5.Text = chiffre1h
                            ouh.chiffre6.Text = chiffre4b
                        End If
                        ouh.signe3.Text = ":"
                    End If

                End If

                ' Empty-row handling follows the same rule as in the first attempt, keyed on trd2
                ' and trh2.
                If trd2 = 0 Then

                    ouh.chiffre3.Text = "/"
                    ouh.chiffre4.Text = "/"
                    ouh.resultat2.Text = "/"
                    ouh.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    ouh.chiffre5.Text = "/"
                    ouh.chiffre6.Text = "/"
                    ouh.resultat3.Text = "/"
                    ouh.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    ouh.total.Text = "/"
                    ouh.total.Enabled = False
                End If
                ' Labels follow the same rule, keyed on this attempt's flags.
                If chiffremultiple = 1 Then
                    ouh.m1.Text = nombrechiffre & " x"
                    ouh.m2.Text = nombrechiffre & " x"


                    If trd2 = 1 Then
                        ouh.m3.Text = nombrechiffre & " x"
                        ouh.m4.Text = nombrechiffre & " x"
                    End If


                    If trh2 = 1 Then
                        ouh.m5.Text = nombrechiffre & " x"
                        ouh.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If

        End If

        ' Third attempt, only when neither side snap happened: the piece may go 53 pixels below a
        ' disabled odd-suffixed anchor. The anchor is read through its 'b' name and accepted with
        ' couleur 2 or 4.
        If trg1 = 0 And trg2 = 0 Then


            For a = 1 To 61


                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle26_2.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                Call couleur_triangle()


                                ' Tolerance test on the offset from (ctrl.Top + 53, ctrl.Left). An
                                ' anchor at Top 100, Left 200 targets Top 153, so a piece at Top
                                ' 160, Left 195 passes (differences 7 and -5).
                                If (triangle26_2.Top - ctrl.Top - 53 <= 10 And triangle26_2.Top - ctrl.Top - 53 >= -10) And (triangle26_2.Left - ctrl.Left <= 10 And triangle26_2.Left - ctrl.Left >= -10) Then

                                    If couleur = 2 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()

                                        chiffre2b = chiffreb

                                        ' The piece snaps exactly below the anchor and is
                                        ' disabled. trg3 then enables the two side-neighbour
                                        ' checks that follow.
                                        triangle26_2.Top = ctrl.Top + 53
                                        triangle26_2.Left = ctrl.Left


                                        triangle26_2.Enabled = False

                                        trg3 = 1

                                    Else
                                        triangle26_2.Top = triangle26_1.Top
                                        triangle26_2.Left = triangle26_1.Left

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Left neighbour at exactly piece.Left - 30 on the same Top, read through its 'd' name
            ' with couleur 1 or 4. It fills chiffre3d and trd3.
            If trg3 = 1 Then

                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls


                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()


                                    If (triangle26_2.Left - 30 = ctrl2.Left) And triangle26_2.Top = ctrl2.Top Then


                                        If couleur = 1 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()


                                            chiffre3d = chiffred

                                            trd3 = 1


                                        Else
                                            triangle26_2.Top = triangle26_1.Top
                                            triangle26_2.Left = triangle26_1.Left

                                            triangle26_2.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If


            ' Right neighbour at exactly piece.Left + 30, read through its 'g' name with couleur 3
            ' or 4. It fills chiffre4g and trh3; this attempt has no neighbour check above or
            ' below the piece.
            If trg3 = 1 Then
                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    Call couleur_triangle()


                                    If (triangle26_2.Left + 30 = ctrl3.Left) And triangle26_2.Top = ctrl3.Top Then


                                        If couleur = 3 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()


                                            chiffre4g = chiffreg

                                            trh3 = 1


                                        Else
                                            triangle26_2.Top = triangle26_1.Top
                                            triangle26_2.Left = triangle26_1.Left

                                            triangle26_2.Enabled = True

                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Overlap check for the below placement, using the same exact-coordinate rule and the
            ' same exclusion of the piece itself.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle26_2.Top = ctrl4.Top And triangle26_2.Left = ctrl4.Left And ctrl4.Name <> "triangle26_2" Then
                                    triangle26_2.Enabled = True
                                    triangle26_2.Top = triangle26_1.Top
                                    triangle26_2.Left = triangle26_1.Left

                                    triangle26_2.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the below placement, pairing chiffre2b with chiffre1h, chiffre3d with
            ' chiffre1g and chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim ouh As New calculseul


                ouh.Show()


                If operation = 1 Then
                    ouh.chiffre1.Text = chiffre2b
                    ouh.chiffre2.Text = chiffre1h
                    ouh.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        ouh.chiffre1.Text = chiffre2b
                        ouh.chiffre2.Text = chiffre1h
                    Else
                        ouh.chiffre1.Text = chiffre1h
                        ouh.chiffre2.Text = chiffre2b
                    End If
                    ouh.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        ouh.chiffre1.Text = chiffre2b
                        ouh.chiffre2.Text = chiffre1h


                    Else
                        ouh.chiffre1.Text = chiffre1h
                        ouh.chiffre2.Text = chiffre2b

                    End If

                    ouh.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        ouh.chiffre1.Text = chiffre2b
                        ouh.chiffre2.Text = chiffre1h
                    Else
                        ouh.chiffre1.Text = chiffre1h
                        ouh.chiffre2.Text = chiffre2b
                    End If
                    ouh.signe1.Text = ":"
                End If


                ' Row two of this form uses the left-neighbour value, and row three below uses the
                ' right-neighbour value.
                If trd3 = 1 Then

                    If operation = 1 Then
                        ouh.chiffre3.Text = chiffre3d
                        ouh.chiffre4.Text = chiffre1g
                        ouh.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            ouh.chiffre3.Text = chiffre3d
                            ouh.chiffre4.Text = chiffre1g
                        Else
                            ouh.chiffre3.Text = chiffre1g
                            ouh.chiffre4.Text = chiffre3d
                        End If
                        ouh.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            ouh.chiffre3.Text = chiffre3d
                            ouh.chiffre4.Text = chiffre1g


                        Else
                            ouh.chiffre3.Text = chiffre1g
                            ouh.chiffre4.Text = chiffre3d


                        End If

                        ouh.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            ouh.chiffre3.Text = chiffre3d
                            ouh.chiffre4.Text = chiffre1g
                        Else
                            ouh.chiffre3.Text = chiffre1g
                            ouh.chiffre4.Text = chiffre3d
                        End If
                        ouh.signe2.Text = ":"
                    End If
                End If


                If trh3 = 1 Then

                    If operation = 1 Then
                        ouh.chiffre5.Text = chiffre4g
                        ouh.chiffre6.Text = chiffre1d
                        ouh.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            ouh.chiffre5.Text = chiffre4g
                            ouh.chiffre6.Text = chiffre1d
                        Else
                            ouh.chiffre5.Text = chiffre1d
                            ouh.chiffre6.Text = chiffre4g
                        End If
                        ouh.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            ouh.chiffre5.Text = chiffre4g
                            ouh.chiffre6.Text = chiffre1d


                        Else
                            ouh.chiffre5.Text = chiffre1d
                            ouh.chiffre6.Text = chiffre4g

                        End If

                        ouh.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            ouh.chiffre5.Text = chiffre4g
                            ouh.chiffre6.Text = chiffre1d
                        Else
                            ouh.chiffre5.Text = chiffre1d
                            ouh.chiffre6.Text = chiffre4g
                        End If
                        ouh.signe3.Text = ":"
                    End If
                End If


                ' Empty rows are marked and disabled by the same rule as before, keyed on trd3 and
                ' trh3.
                If trd3 = 0 Then

                    ouh.chiffre3.Text = "/"
                    ouh.chiffre4.Text = "/"
                    ouh.resultat2.Text = "/"
                    ouh.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    ouh.chiffre5.Text = "/"
                    ouh.chiffre6.Text = "/"
                    ouh.resultat3.Text = "/"
                    ouh.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    ouh.total.Text = "/"
                    ouh.total.Enabled = False
                End If

                ' Labels follow the same rule, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    ouh.m1.Text = nombrechiffre & " x"
                    ouh.m2.Text = nombrechiffre & " x"


                    If trd3 = 1 Then
                        ouh.m3.Text = nombrechiffre & " x"
                        ouh.m4.Text = nombrechiffre & " x"
                    End If


                    If trh3 = 1 Then
                        ouh.m5.Text = nombrechiffre & " x"
                        ouh.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If

        End If


        ' No attempt snapped and none exited early, so the piece goes back to triangle26_1's
        ' position. Enabled is not touched and the counter stays unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle26_2.Top = triangle26_1.Top
            triangle26_2.Left = triangle26_1.Left


        End If

        ' Any successful placement adds one to compteurtriangle and shows it in compteur. Every
        ' reject path exits earlier and never reaches this step.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

    End Sub
End Class
