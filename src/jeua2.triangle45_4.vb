' Handles the mouse release on the draggable triangle45_4 piece in Panel1, which is either snapped
' beside or below an already placed triangle or sent back to triangle45_1's position. Up to three
' passes run in order: the piece to the right of an anchor, then to its left, then below it. Each
' later pass runs only if the earlier ones found no anchor. A placed piece is one whose Enabled is
' False. After a snap, the handler checks the neighbouring pieces and runs an overlap test, then
' opens a calculseul window with one to three arithmetic rows built from the matched side values.
' It then increments the shared compteurtriangle counter.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub triangle45_4_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle45_4.MouseUpEvent
        ' Right button (2) swaps this piece for triangle45_5 and brings that one to the front. The
        ' drop checks below do not run for triangle45_4.
        If e.button = 2 Then
            triangle45_4.Visible = False
            triangle45_5.Visible = True
            triangle45_5.BringToFront()
            Exit Sub
        End If
        ' Every button other than 2 goes on to the placement code below; only button 1 also clears
        ' _mouseDown, so a release with any other button leaves that flag as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine flags record what this drop matched: trg1, trg2 and trg3 mark an anchor found
        ' in passes one, two and three. The trd and trh flags mark the extra neighbours each pass
        ' found. They are cleared on every release so a result from an earlier drop never carries
        ' into this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed values for this piece's three sides. Each exercise row pairs one of them with the
        ' value read from the touching side of a neighbour.
        chiffre1g = 8
        chiffre1d = 2
        chiffre1h = 2
        ' First pass builds the 183 names triangle1_1 through triangle61_5 with odd second indices
        ' only. For each name it scans the whole Panel1.Controls collection for a control with
        ' that name, so names with no matching control simply produce no work.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces. The drop must also be
                        ' higher than socle1.Top minus one triangle height, so a piece released
                        ' near the base never snaps in this pass.
                        If ctrl.Enabled = False And triangle45_4.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' "triangle12_3" gives "12_3" and couleur1 becomes "coul12_3d".
                            ' couleur_triangle is then called, and the test below reads couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Capture zone of 10 pixels each way around the spot 30 pixels right
                            ' of the anchor. Example: anchor Left 100, Top 200, and the piece
                            ' dropped at Left 135, Top 195 gives 135-130=5 and 195-200=-5, so the
                            ' piece snaps to Left 130, Top 200.
                            If (triangle45_4.Top - ctrl.Top <= 10 And triangle45_4.Top - ctrl.Top >= -10) And ((triangle45_4.Left - (ctrl.Left + 30) <= 10) And (triangle45_4.Left - (ctrl.Left + 30) >= -10)) Then
                                ' Inside the zone, only anchor colour 2 or 4 is accepted. Any
                                ' other colour sends the piece back to triangle45_1 and leaves the
                                ' handler, with no window and no counter increment. Enabled is not
                                ' touched because the piece has not been disabled yet.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre names the side to read and chiffrage is called. The
                                    ' value left in chiffred is kept as chiffre2d, the left
                                    ' operand source for row one of the exercise.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle45_4.Top = ctrl.Top
                                    triangle45_4.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, the same state the
                                    ' searches look for in other pieces. The loop keeps running
                                    ' after a snap, so later names are compared with the snapped
                                    ' position, and a second match would overwrite chiffre2d.
                                    triangle45_4.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle45_4.Top = triangle45_1.Top
                                    triangle45_4.Left = triangle45_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Runs only after a first-pass snap, so exact equality is used with no tolerance. It looks
        ' for a placed piece whose Left is exactly 30 pixels right of this one on the same Top.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If (triangle45_4.Left + 30) = ctrl2.Left And triangle45_4.Top = ctrl2.Top Then
                                    ' Any colour from 1 to 4 on that neighbour's side is accepted.
                                    ' Otherwise the snap is undone: the piece moves back, is
                                    ' re-enabled because the snap had disabled it, and the handler
                                    ' exits before any window opens.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' Stored as chiffre3g, the neighbour value for row two of
                                        ' the first exercise; trd1 switches that row on.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle45_4.Top = triangle45_1.Top
                                        triangle45_4.Left = triangle45_1.Left
                                        triangle45_4.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Looks for a placed piece exactly 53 pixels higher at the same Left. That is the piece
        ' sitting directly above, and its side colour must be 1 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If (triangle45_4.Top - 53) = ctrl3.Top And triangle45_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is also written by the second pass, and row
                                        ' three of both the first and second exercises reads it.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle45_4.Top = triangle45_1.Top
                                        triangle45_4.Left = triangle45_1.Left
                                        triangle45_4.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'Tour des formes
        For h = 1 To 61
            ' Overlap test over the even-indexed names triangle1_2 to triangle61_6. That range
            ' includes triangle45_4 itself (h=45, i=4), so the name check excludes it. A placed
            ' even-indexed piece at exactly the same Top and Left sends this piece back. This test
            ' runs before the window code, so a rejected drop opens no window.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle45_4.Top = ctrl4.Top And triangle45_4.Left = ctrl4.Left And ctrl4.Name <> "triangle45_4" Then
                                ' Enabled is set to True both before and after the move, so the
                                ' piece is free again after the return.
                                triangle45_4.Enabled = True
                                triangle45_4.Top = triangle45_1.Top
                                triangle45_4.Left = triangle45_1.Left
                                triangle45_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Each successful first-pass drop creates and shows a new calculseul window, then fills
        ' its fields. Row one is always filled; rows two and three are filled only when their
        ' neighbour flags are set.
        If trg1 = 1 Then
            Dim c1 As New calculseul
            c1.Show()
            ' operation picks the sign. With 1 (+) the neighbour value comes first. With 2 (-) and
            ' 4 (:) the larger value comes first, so chiffre2d 5 and chiffre1g 8 give "8 - 5".
            ' With 3 (x) the order is random. Any other value leaves row one's text unset.
            If operation = 1 Then
                c1.chiffre1.Text = chiffre2d
                c1.chiffre2.Text = chiffre1g
                c1.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    c1.chiffre1.Text = chiffre2d
                    c1.chiffre2.Text = chiffre1g
                Else
                    c1.chiffre1.Text = chiffre1g
                    c1.chiffre2.Text = chiffre2d
                End If
                c1.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Randomize reseeds from the system timer. Rnd returns a value from 0 up to but
                ' not including 1, so Int(2*Rnd()+1) is 1 or 2; 1 keeps the neighbour value first
                ' and 2 swaps it.
                Randomize()
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then
                    c1.chiffre1.Text = chiffre2d
                    c1.chiffre2.Text = chiffre1g
                Else
                    c1.chiffre1.Text = chiffre1g
                    c1.chiffre2.Text = chiffre2d
                End If
                c1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    c1.chiffre1.Text = chiffre2d
                    c1.chiffre2.Text = chiffre1g
                Else
                    c1.chiffre1.Text = chiffre1g
                    c1.chiffre2.Text = chiffre2d
                End If
                c1.signe1.Text = ":"
            End If
            ' Row two pairs the right neighbour's side value, chiffre3g, with this piece's
            ' chiffre1d, using the same four sign rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    c1.chiffre3.Text = chiffre3g
                    c1.chiffre4.Text = chiffre1d
                    c1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        c1.chiffre3.Text = chiffre3g
                        c1.chiffre4.Text = chiffre1d
                    Else
                        c1.chiffre3.Text = chiffre1d
                        c1.chiffre4.Text = chiffre3g
                    End If
                    c1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        c1.chiffre3.Text = chiffre3g
                        c1.chiffre4.Text = chiffre1d
                    Else
                        c1.chiffre3.Text = chiffre1d
                        c1.chiffre4.Text = chiffre3g
                    End If
                    c1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        c1.chiffre3.Text = chiffre3g
                        c1.chiffre4.Text = chiffre1d
                    Else
                        c1.chiffre3.Text = chiffre1d
                        c1.chiffre4.Text = chiffre3g
                    End If
                    c1.signe2.Text = ":"
                End If
            End If
            ' Row three pairs the upper piece's value, chiffre4b, with this piece's chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    c1.chiffre5.Text = chiffre4b
                    c1.chiffre6.Text = chiffre1h
                    c1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        c1.chiffre5.Text = chiffre4b
                        c1.chiffre6.Text = chiffre1h
                    Else
                        c1.chiffre5.Text = chiffre1h
                        c1.chiffre6.Text = chiffre4b
                    End If
                    c1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        c1.chiffre5.Text = chiffre4b
                        c1.chiffre6.Text = chiffre1h
                    Else
                        c1.chiffre5.Text = chiffre1h
                        c1.chiffre6.Text = chiffre4b
                    End If
                    c1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        c1.chiffre5.Text = chiffre4b
                        c1.chiffre6.Text = chiffre1h
                    Else
                        c1.chiffre5.Text = chiffre1h
                        c1.chiffre6.Text = chiffre4b
                    End If
                    c1.signe3.Text = ":"
                End If
            End If
            ' A row with no matching neighbour shows "/" in both operand boxes and its result box,
            ' and that result box is disabled, so answers can be typed only for rows that exist.
            If trd1 = 0 Then
                c1.chiffre3.Text = "/"
                c1.chiffre4.Text = "/"
                c1.resultat2.Text = "/"
                c1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                c1.chiffre5.Text = "/"
                c1.chiffre6.Text = "/"
                c1.resultat3.Text = "/"
                c1.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both optional rows are missing, which leaves a
            ' single-row exercise.
            If trd1 = 0 And trh1 = 0 Then
                c1.total.Text = "/"
                c1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the operand labels of each active row get nombrechiffre
            ' followed by " x". For example, nombrechiffre 3 gives "3 x". Rows shown as "/" keep
            ' their labels unchanged.
            If chiffremultiple = 1 Then
                c1.m1.Text = nombrechiffre & " " & "x"
                c1.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    c1.m3.Text = nombrechiffre & " " & "x"
                    c1.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    c1.m5.Text = nombrechiffre & " " & "x"
                    c1.m6.Text = nombrechiffre & " " & "x"
                End If
            End If
        End If

        ' Second pass, reached only when the first found no anchor. It mirrors the first: the
        ' piece is placed 30 pixels left of a placed anchor, and the anchor's other side is read.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle45_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Target Left is the anchor's Left minus 30. Example: anchor Left
                                ' 100 gives target 70, and a drop at Left 78 differs by 8, which
                                ' is inside the 10-pixel zone.
                                If (triangle45_4.Top - ctrl.Top <= 10 And triangle45_4.Top - ctrl.Top >= -10) And ((triangle45_4.Left - (ctrl.Left - 30) <= 10) And (triangle45_4.Left - (ctrl.Left - 30) >= -10)) Then
                                    ' The anchor's side accepts any colour from 1 to 4, the same
                                    ' set the first pass allows for a right-hand neighbour.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle45_4.Top = ctrl.Top
                                        triangle45_4.Left = ctrl.Left - 30
                                        triangle45_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this pass and is not cleared at
                                        ' the start of this handler, so it stays 1 after later
                                        ' drops.
                                        gauche = 1
                                    Else
                                        triangle45_4.Top = triangle45_1.Top
                                        triangle45_4.Left = triangle45_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After the snap, a placed piece exactly 30 pixels further left with colour 2 or 4 on
            ' its side becomes row two (chiffre3d). A wrong colour undoes the snap and exits.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle45_4.Left - 30) = ctrl2.Left And triangle45_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle45_4.Top = triangle45_1.Top
                                            triangle45_4.Left = triangle45_1.Left
                                            triangle45_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Same check for the piece directly above as in the first pass. It overwrites the
            ' shared chiffre4b and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If (triangle45_4.Top - 53) = ctrl3.Top And triangle45_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle45_4.Top = triangle45_1.Top
                                            triangle45_4.Left = triangle45_1.Left
                                            triangle45_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap test is repeated for the second-pass position; on a hit the piece
            ' returns before any window opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle45_4.Top = ctrl4.Top And triangle45_4.Left = ctrl4.Left And ctrl4.Name <> "triangle45_4" Then
                                    triangle45_4.Enabled = True
                                    triangle45_4.Top = triangle45_1.Top
                                    triangle45_4.Left = triangle45_1.Left
                                    triangle45_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The second-pass window pairs chiffre2g with chiffre1d in row one, chiffre3d with
            ' chiffre1g in row two, and chiffre4b with chiffre1h in row three. The sign and order
            ' rules match the first window.
            If trg2 = 1 Then
                Dim c2 As New calculseul
                c2.Show()
                If operation = 1 Then
                    c2.chiffre1.Text = chiffre2g
                    c2.chiffre2.Text = chiffre1d
                    c2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        c2.chiffre1.Text = chiffre2g
                        c2.chiffre2.Text = chiffre1d
                    Else
                        c2.chiffre1.Text = chiffre1d
                        c2.chiffre2.Text = chiffre2g
                    End If
                    c2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        c2.chiffre1.Text = chiffre2g
                        c2.chiffre2.Text = chiffre1d
                    Else
                        c2.chiffre1.Text = chiffre1d
                        c2.chiffre2.Text = chiffre2g
                    End If
                    c2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        c2.chiffre1.Text = chiffre2g
                        c2.chiffre2.Text = chiffre1d
                    Else
                        c2.chiffre1.Text = chiffre1d
                        c2.chiffre2.Text = chiffre2g
                    End If
                    c2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        c2.chiffre3.Text = chiffre3d
                        c2.chiffre4.Text = chiffre1g
                        c2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            c2.chiffre3.Text = chiffre3d
                            c2.chiffre4.Text = chiffre1g
                        Else
                            c2.chiffre3.Text = chiffre1g
                            c2.chiffre4.Text = chiffre3d
                        End If
                        c2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            c2.chiffre3.Text = chiffre3d
                            c2.chiffre4.Text = chiffre1g
                        Else
                            c2.chiffre3.Text = chiffre1g
                            c2.chiffre4.Text = chiffre3d
                        End If
                        c2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            c2.chiffre3.Text = chiffre3d
                            c2.chiffre4.Text = chiffre1g
                        Else
                            c2.chiffre3.Text = chiffre1g
                            c2.chiffre4.Text = chiffre3d
                        End If
                        c2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        c2.chiffre5.Text = chiffre4b
                        c2.chiffre6.Text = chiffre1h
                        c2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            c2.chiffre5.Text = chiffre4b
                            c2.chiffre6.Text = chiffre1h
                        Else
                            c2.chiffre5.Text = chiffre1h
                            c2.chiffre6.Text = chiffre4b
                        End If
                        c2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            c2.chiffre5.Text = chiffre4b
                            c2.chiffre6.Text = chiffre1h
                        Else
                            c2.chiffre5.Text = chiffre1h
                            c2.chiffre6.Text = chiffre4b
                        End If
                        c2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            c2.chiffre5.Text = chiffre4b
                            c2.chiffre6.Text = chiffre1h
                        Else
                            c2.chiffre5.Text = chiffre1h
                            c2.chiffre6.Text = chiffre4b
                        End If
                        c2.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    c2.chiffre3.Text = "/"
                    c2.chiffre4.Text = "/"
                    c2.resultat2.Text = "/"
                    c2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    c2.chiffre5.Text = "/"
                    c2.chiffre6.Text = "/"
                    c2.resultat3.Text = "/"
                    c2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    c2.total.Text = "/"
                    c2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    c2.m1.Text = nombrechiffre & " " & "x"
                    c2.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        c2.m3.Text = nombrechiffre & " " & "x"
                        c2.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        c2.m5.Text = nombrechiffre & " " & "x"
                        c2.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If

            End If
        End If


        ' Third pass, reached only when neither side placement matched. It puts the piece directly
        ' below a placed anchor.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle45_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Capture zone around the spot 53 pixels below the anchor at the
                                ' same Left. Example: anchor Top 200 gives target 253, and a drop
                                ' at Top 260 leaves 260-200-53=7, which is inside the zone, so Top
                                ' snaps to 253.
                                If (triangle45_4.Top - ctrl.Top - 53 <= 10 And triangle45_4.Top - ctrl.Top - 53 >= -10) And (triangle45_4.Left - ctrl.Left <= 10 And triangle45_4.Left - ctrl.Left >= -10) Then
                                    ' Only colour 1 or 4 on the anchor's side is accepted. That is
                                    ' the same set the earlier passes require for the piece above.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle45_4.Top = ctrl.Top + 53
                                        triangle45_4.Left = ctrl.Left
                                        triangle45_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle45_4.Top = triangle45_1.Top
                                        triangle45_4.Left = triangle45_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' After the snap, a placed piece exactly 30 pixels to the left with colour 2 or 4 on
            ' its side supplies row two as chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle45_4.Left - 30) = ctrl2.Left And triangle45_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle45_4.Top = triangle45_1.Top
                                            triangle45_4.Left = triangle45_1.Left
                                            triangle45_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' A placed piece exactly 30 pixels to the right with any colour from 1 to 4 supplies
            ' row three as chiffre4g. In this pass row three comes from a side neighbour, not from
            ' a piece above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle45_4.Left + 30) = ctrl3.Left And triangle45_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle45_4.Top = triangle45_1.Top
                                            triangle45_4.Left = triangle45_1.Left
                                            triangle45_4.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The overlap test is repeated for the third-pass position; a hit returns the piece
            ' and exits before the window.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle45_4.Top = ctrl4.Top And triangle45_4.Left = ctrl4.Left And ctrl4.Name <> "triangle45_4" Then
                                    triangle45_4.Enabled = True
                                    triangle45_4.Top = triangle45_1.Top
                                    triangle45_4.Left = triangle45_1.Left
                                    triangle45_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' The third-pass window pairs chiffre2b with chiffre1h in row one, chiffre3d with
            ' chiffre1g in row two, and chiffre4g with chiffre1d in row three.
            If trg3 = 1 Then
                Dim c3 As New calculseul
                c3.Show()
                If operation = 1 Then
                    c3.chiffre1.Text = chiffre2b
                    c3.chiffre2.Text = chiffre1h
                    c3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        c3.chiffre1.Text = chiffre2b
                        c3.chiffre2.Text = chiffre1h
                    Else
                        c3.chiffre1.Text = chiffre1h
                        c3.chiffre2.Text = chiffre2b
                    End If
                    c3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        c3.chiffre1.Text = chiffre2b
                        c3.chiffre2.Text = chiffre1h
                    Else
                        c3.chiffre1.Text = chiffre1h
                        c3.chiffre2.Text = chiffre2b
                    End If
                    c3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        c3.chiffre1.Text = chiffre2b
                        c3.chiffre2.Text = chiffre1h
                    Else
                        c3.chiffre1.Text = chiffre1h
                        c3.chiffre2.Text = chiffre2b
                    End If
                    c3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        c3.chiffre3.Text = chiffre3d
                        c3.chiffre4.Text = chiffre1g
                        c3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            c3.chiffre3.Text = chiffre3d
                            c3.chiffre4.Text = chiffre1g
                        Else
                            c3.chiffre3.Text = chiffre1g
                            c3.chiffre4.Text = chiffre3d
                        End If
                        c3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            c3.chiffre3.Text = chiffre3d
                            c3.chiffre4.Text = chiffre1g
                        Else
                            c3.chiffre3.Text = chiffre1g
                            c3.chiffre4.Text = chiffre3d
                        End If
                        c3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            c3.chiffre3.Text = chiffre3d
                            c3.chiffre4.Text = chiffre1g
                        Else
                            c3.chiffre3.Text = chiffre1g
                            c3.chiffre4.Text = chiffre3d
                        End If
                        c3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        c3.chiffre5.Text = chiffre4g
                        c3.chiffre6.Text = chiffre1d
                        c3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            c3.chiffre5.Text = chiffre4g
                            c3.chiffre6.Text = chiffre1d
                        Else
                            c3.chiffre5.Text = chiffre1d
                            c3.chiffre6.Text = chiffre4g
                        End If
                        c3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            c3.chiffre5.Text = chiffre4g
                            c3.chiffre6.Text = chiffre1d
                        Else
                            c3.chiffre5.Text = chiffre1d
                            c3.chiffre6.Text = chiffre4g
                        End If
                        c3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            c3.chiffre5.Text = chiffre4g
                            c3.chiffre6.Text = chiffre1d
                        Else
                            c3.chiffre5.Text = chiffre1d
                            c3.chiffre6.Text = chiffre4g
                        End If
                        c3.signe3.Text = ":"
                    End If
                End If

                If trd3 = 0 Then
                    c3.chiffre3.Text = "/"
                    c3.chiffre4.Text = "/"
                    c3.resultat2.Text = "/"
                    c3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    c3.chiffre5.Text = "/"
                    c3.chiffre6.Text = "/"
                    c3.resultat3.Text = "/"
                    c3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    c3.total.Text = "/"
                    c3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    c3.m1.Text = nombrechiffre & " " & "x"
                    c3.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        c3.m3.Text = nombrechiffre & " " & "x"
                        c3.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        c3.m5.Text = nombrechiffre & " " & "x"
                        c3.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If

            End If
        End If

        ' No anchor was found in any pass, so the piece goes back to triangle45_1's position. It
        ' stays enabled because no pass disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle45_4.Top = triangle45_1.Top
            triangle45_4.Left = triangle45_1.Left
        End If
        ' The counter rises by one per accepted drop and is shown in compteur. Rejected drops
        ' leave through an earlier Exit Sub and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
