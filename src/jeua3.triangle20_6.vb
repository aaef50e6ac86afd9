' Handles the release of the draggable piece triangle20_6 on this form. The piece tries to snap
' beside or below a piece already placed; on success, each pair of touching numbers is written
' into a new calculseul form for the user to work out. A placed piece is marked by Enabled =
' False, and every scan here finds pieces by rebuilding their names and walking Panel1.Controls,
' so that flag is the shared record of what is on the board. Three placement tries run in a fixed
' order (right of an anchor, left of it, below it), each gated on the earlier ones failing, and
' each is followed by neighbour checks, an overlap check and the form fill. Values move through
' fields shared with couleur_triangle and chiffrage: couleur1 or chiffre is always set just before
' the call, and couleur or chiffreg, chiffred or chiffreb is read just after.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Ends in one of two states. In the first, the piece has snapped to a position copied from an
    ''' anchor and is disabled, a calculseul form is shown and the counter is raised. In the second,
    ''' it is sent back to triangle20_1's position and left enabled so it can be dragged again. Any
    ''' undo path leaves with Exit Sub before the form or counter code is reached.
    ''' </summary>
    Private Sub triangle20_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle20_6.MouseUpEvent
        ' Right button swaps this piece for triangle20_1 and brings it to the front. The placement
        ' checks below do not run afterwards.
        If e.button = 2 Then
            Me.triangle20_6.Visible = False
            Me.triangle20_1.Visible = True
            Me.triangle20_1.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown; any button other than 1 or 2 reaches the
        ' placement checks with the flag unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are not declared here, so they keep values between drops and must be cleared
        ' first. trg1 to trg3 record which of the three tries snapped, and the trd and trh flags
        ' record whether the second and third neighbour pairs were found. Stale values would fill
        ' rows of the form with pairs from an earlier drop.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own numbers on its three sides. The form fills below pair chiffre1g with a
        ' neighbour's d value, chiffre1d with a neighbour's g value and chiffre1h with a
        ' neighbour's b value.
        chiffre1g = 1
        chiffre1d = 7
        chiffre1h = 7
        ' First try: put this piece directly right of a placed piece. Names triangle1_1 to
        ' triangle61_5 with suffix 1, 3 or 5 are built and compared with every control in Panel1;
        ' a name with no control simply matches nothing. That is 183 names, each checked against
        ' the whole panel.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces serve as anchors. The drop must also leave this
                        ' piece's top above socle1's top by more than triangle1_1's height, so a
                        ' drop down near socle1 never snaps in this try.
                        If ctrl.Enabled = False And triangle20_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 skips the eight letters of "triangle", leaving
                            ' the number suffix, and a side letter is appended. For triangle5_3
                            ' this gives coul5_3d.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs between setting couleur1 and testing couleur,
                            ' so these three steps must stay in this order.
                            Call couleur_triangle()
                            ' Snap window of plus or minus 10 px around the spot 30 px right of
                            ' the anchor at the same top. Example: an anchor at Top 100, Left 200
                            ' targets (100, 230). A drop at Top 106, Left 224 differs by 6 and -6
                            ' and snaps; a drop at Left 241 differs by 11 and does not.
                            If (triangle20_6.Top - ctrl.Top <= 10) And (triangle20_6.Top - ctrl.Top >= -10) And (triangle20_6.Left - (ctrl.Left + 30) <= 10) And (triangle20_6.Left - (ctrl.Left + 30) >= -10) Then
                                ' Here the anchor's d side is accepted for couleur 2 or 4. The
                                ' other tests accept 1 or 4 for g sides and 3 or 4 for b sides, so
                                ' a couleur of 4 passes every side test.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage runs with chiffre just set, and its chiffred
                                    ' result is copied at once into chiffre2d, before a later call
                                    ' can overwrite it.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Top and Left are copied from the anchor rather than kept
                                    ' from the drop. The neighbour and overlap checks that follow
                                    ' can therefore use exact equality instead of the 10 px
                                    ' window.
                                    triangle20_6.Top = ctrl.Top
                                    triangle20_6.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. The loop does not stop
                                    ' after a snap, so it goes on testing the remaining anchors
                                    ' against the new position.
                                    triangle20_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A drop inside the window of an anchor whose side is refused
                                    ' sends the piece back to triangle20_1's spot and ends the
                                    ' handler, so no form opens and the counter is unchanged.
                                    triangle20_6.Top = triangle20_1.Top
                                    triangle20_6.Left = triangle20_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Runs only after a snap: a placed piece exactly 30 px to the right at the same top is a
        ' neighbour whose g side faces this piece's chiffre1d.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The key ends in g, so couleur_triangle and chiffrage are asked
                                ' about that neighbour's g side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                ' If nothing sits exactly there, trd1 stays 0 and row two of the
                                ' form is blanked with "/".
                                If (triangle20_6.Left + 30) = ctrl2.Left And triangle20_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A neighbour with a refused side undoes the snap. The
                                        ' piece goes back to triangle20_1's position and is
                                        ' re-enabled, so the Enabled tests no longer count it as
                                        ' placed and it can be dragged again.
                                        triangle20_6.Top = triangle20_1.Top
                                        triangle20_6.Left = triangle20_1.Left
                                        triangle20_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third check for this try: a placed piece exactly 53 px above at the same left, whose b
        ' side faces chiffre1h. Finding it sets trh1 and fills row three.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                If (triangle20_6.Top - 53) = ctrl3.Top And triangle20_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        ' The found value is kept in chiffre4b, the same field the
                                        ' second try's above-neighbour check writes; only one
                                        ' try's values are used per drop.
                                        trh1 = 1
                                    Else
                                        triangle20_6.Top = triangle20_1.Top
                                        triangle20_6.Left = triangle20_1.Left
                                        triangle20_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check against placed pieces with suffix 2, 4 or 6. If one sits at exactly this
        ' piece's position, the drop is undone. The name test excludes triangle20_6 itself,
        ' because after a snap it is disabled at its own position and would always match. The
        ' check runs even when nothing snapped, so an enabled piece resting exactly on a placed
        ' one is also sent back.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If (triangle20_6.Top = ctrl4.Top) And (triangle20_6.Left = ctrl4.Left) And ctrl4.Name <> "triangle20_6" Then
                                ' Re-enabling makes this piece count as unplaced again for the
                                ' Enabled tests. Leaving here skips both the form and the counter.
                                triangle20_6.Enabled = True
                                triangle20_6.Top = triangle20_1.Top
                                triangle20_6.Left = triangle20_1.Left
                                triangle20_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Result form for the first try. Each row shows one pair of touching numbers with the sign
        ' for operation: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any other value leaves the
        ' rows as calculseul creates them.
        If trg1 = 1 Then
            ' A new calculseul is created and shown for each successful drop, and it is filled
            ' after Show, while already open. Nothing here closes earlier ones.
            Dim vl20 As New calculseul
            vl20.Show()
            If operation = 1 Then
                ' Row one pairs the anchor's value with this piece's chiffre1g. For addition the
                ' anchor's value always goes first.
                vl20.chiffre1.Text = chiffre2d
                vl20.chiffre2.Text = chiffre1g
                vl20.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger of the two values first. For example, an anchor
                ' value of 3 against chiffre1g of 1 shows 3 - 1 either way round.
                If chiffre2d > chiffre1g Then
                    vl20.chiffre1.Text = chiffre2d
                    vl20.chiffre2.Text = chiffre1g
                Else
                    vl20.chiffre1.Text = chiffre1g
                    vl20.chiffre2.Text = chiffre2d
                End If
                vl20.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds, and since Rnd is at least 0 and below 1, Int(2 * Rnd() + 1)
                ' is 1 or 2. A Rnd of 0.73 gives Int(2.46) = 2, which puts chiffre1g first; a Rnd
                ' of 0.2 gives 1 and keeps the anchor's value first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    vl20.chiffre1.Text = chiffre2d
                    vl20.chiffre2.Text = chiffre1g
                Else
                    vl20.chiffre1.Text = chiffre1g
                    vl20.chiffre2.Text = chiffre2d
                End If
                vl20.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction, with ":" as its sign.
                If chiffre2d > chiffre1g Then
                    vl20.chiffre1.Text = chiffre2d
                    vl20.chiffre2.Text = chiffre1g
                Else
                    vl20.chiffre1.Text = chiffre1g
                    vl20.chiffre2.Text = chiffre2d
                End If
                vl20.signe1.Text = ":"
            End If
            ' Row two pairs the right-hand neighbour's chiffre3g with chiffre1d, using the same
            ' rules for each operation as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    vl20.chiffre3.Text = chiffre3g
                    vl20.chiffre4.Text = chiffre1d
                    vl20.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        vl20.chiffre3.Text = chiffre3g
                        vl20.chiffre4.Text = chiffre1d
                    Else
                        vl20.chiffre3.Text = chiffre1d
                        vl20.chiffre4.Text = chiffre3g
                    End If
                    vl20.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        vl20.chiffre3.Text = chiffre3g
                        vl20.chiffre4.Text = chiffre1d
                    Else
                        vl20.chiffre3.Text = chiffre1d
                        vl20.chiffre4.Text = chiffre3g
                    End If
                    vl20.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        vl20.chiffre3.Text = chiffre3g
                        vl20.chiffre4.Text = chiffre1d
                    Else
                        vl20.chiffre3.Text = chiffre1d
                        vl20.chiffre4.Text = chiffre3g
                    End If
                    vl20.signe2.Text = ":"
                End If
            End If
            ' Row three pairs the neighbour above, chiffre4b, with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    vl20.chiffre5.Text = chiffre4b
                    vl20.chiffre6.Text = chiffre1h
                    vl20.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        vl20.chiffre5.Text = chiffre4b
                        vl20.chiffre6.Text = chiffre1h
                    Else
                        vl20.chiffre5.Text = chiffre1h
                        vl20.chiffre6.Text = chiffre4b
                    End If
                    vl20.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        vl20.chiffre5.Text = chiffre4b
                        vl20.chiffre6.Text = chiffre1h
                    Else
                        vl20.chiffre5.Text = chiffre1h
                        vl20.chiffre6.Text = chiffre4b
                    End If
                    vl20.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        vl20.chiffre5.Text = chiffre4b
                        vl20.chiffre6.Text = chiffre1h
                    Else
                        vl20.chiffre5.Text = chiffre1h
                        vl20.chiffre6.Text = chiffre4b
                    End If
                    vl20.signe3.Text = ":"
                End If
            End If
            ' A row without a neighbour shows "/" in both numbers and in its result box, and the
            ' box is disabled so no answer can be typed there.
            If trd1 = 0 Then
                vl20.chiffre3.Text = "/"
                vl20.chiffre4.Text = "/"
                vl20.resultat2.Text = "/"
                vl20.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                vl20.chiffre5.Text = "/"
                vl20.chiffre6.Text = "/"
                vl20.resultat3.Text = "/"
                vl20.resultat3.Enabled = False
            End If
            ' With neither extra neighbour only row one is in play, so the total box is blanked
            ' and disabled as well. With either neighbour present it stays open.
            If trd1 = 0 And trh1 = 0 Then
                vl20.total.Text = "/"
                vl20.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the two labels of each active row get nombrechiffre
            ' followed by " x"; a nombrechiffre of 3 shows "3 x". Labels of blanked rows are left
            ' as they were.
            If chiffremultiple = 1 Then

                vl20.m1.Text = nombrechiffre & " x"
                vl20.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    vl20.m3.Text = nombrechiffre & " x"
                    vl20.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    vl20.m5.Text = nombrechiffre & " x"
                    vl20.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        ' Second try, reached only if the first did not snap: put this piece 30 px left of a
        ' placed piece, matching the anchor's g side (couleur 1 or 4) against chiffre1d. The
        ' window centres on the anchor's top and its Left minus 30, so an anchor at Left 200
        ' targets Left 170.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle20_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                If (triangle20_6.Top - ctrl.Top <= 10) And (triangle20_6.Top - ctrl.Top >= -10) And (triangle20_6.Left - (ctrl.Left - 30) <= 10) And (triangle20_6.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle20_6.Top = ctrl.Top
                                        ' Snapping to Left minus 30 mirrors the first try's plus
                                        ' 30, so the piece and the anchor touch on the other side.
                                        triangle20_6.Left = ctrl.Left - 30
                                        triangle20_6.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle20_6.Top = triangle20_1.Top
                                        triangle20_6.Left = triangle20_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After this snap, a placed piece exactly 30 px further left offers its d side to
            ' chiffre1g. Finding it sets trd2 and fills row two.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If (triangle20_6.Left - 30) = ctrl2.Left And triangle20_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle20_6.Top = triangle20_1.Top
                                            triangle20_6.Left = triangle20_1.Left
                                            triangle20_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The piece 53 px above is checked as in the first try, its b side paired with
            ' chiffre1h in row three.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If (triangle20_6.Top - 53) = ctrl3.Top And triangle20_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle20_6.Top = triangle20_1.Top
                                            triangle20_6.Left = triangle20_1.Left
                                            triangle20_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check is repeated because this try may have moved the piece; finding an
            ' overlap undoes the snap before the form opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle20_6.Top = ctrl4.Top) And (triangle20_6.Left = ctrl4.Left) And ctrl4.Name <> "triangle20_6" Then
                                    triangle20_6.Enabled = True
                                    triangle20_6.Top = triangle20_1.Top
                                    triangle20_6.Left = triangle20_1.Left
                                    triangle20_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the second try: row one pairs the anchor's chiffre2g with chiffre1d, row
            ' two pairs chiffre3d with chiffre1g, and row three pairs chiffre4b with chiffre1h,
            ' with the same sign and ordering rules as before.
            If trg2 = 1 Then
                Dim vl20 As New calculseul
                vl20.Show()
                If operation = 1 Then
                    vl20.chiffre1.Text = chiffre2g
                    vl20.chiffre2.Text = chiffre1d
                    vl20.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        vl20.chiffre1.Text = chiffre2g
                        vl20.chiffre2.Text = chiffre1d
                    Else
                        vl20.chiffre1.Text = chiffre1d
                        vl20.chiffre2.Text = chiffre2g
                    End If
                    vl20.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        vl20.chiffre1.Text = chiffre2g
                        vl20.chiffre2.Text = chiffre1d
                    Else
                        vl20.chiffre1.Text = chiffre1d
                        vl20.chiffre2.Text = chiffre2g
                    End If
                    vl20.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        vl20.chiffre1.Text = chiffre2g
                        vl20.chiffre2.Text = chiffre1d
                    Else
                        vl20.chiffre1.Text = chiffre1d
                        vl20.chiffre2.Text = chiffre2g
                    End If
                    vl20.signe1.Text = ":"
                End If
                ' Row two is filled only when the left-hand neighbour was found. Otherwise the "/"
                ' blanking below takes over.
                If trd2 = 1 Then
                    If operation = 1 Then
                        vl20.chiffre3.Text = chiffre3d
                        vl20.chiffre4.Text = chiffre1g
                        vl20.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            vl20.chiffre3.Text = chiffre3d
                            vl20.chiffre4.Text = chiffre1g
                        Else
                            vl20.chiffre3.Text = chiffre1g
                            vl20.chiffre4.Text = chiffre3d
                        End If
                        vl20.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            vl20.chiffre3.Text = chiffre3d
                            vl20.chiffre4.Text = chiffre1g
                        Else
                            vl20.chiffre3.Text = chiffre1g
                            vl20.chiffre4.Text = chiffre3d
                        End If
                        vl20.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            vl20.chiffre3.Text = chiffre3d
                            vl20.chiffre4.Text = chiffre1g
                        Else
                            vl20.chiffre3.Text = chiffre1g
                            vl20.chiffre4.Text = chiffre3d
                        End If
                        vl20.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        vl20.chiffre5.Text = chiffre4b
                        vl20.chiffre6.Text = chiffre1h
                        vl20.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            vl20.chiffre5.Text = chiffre4b
                            vl20.chiffre6.Text = chiffre1h
                        Else
                            vl20.chiffre5.Text = chiffre1h
                            vl20.chiffre6.Text = chiffre4b
                        End If
                        vl20.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            vl20.chiffre5.Text = chiffre4b
                            vl20.chiffre6.Text = chiffre1h
                        Else
                            vl20.chiffre5.Text = chiffre1h
                            vl20.chiffre6.Text = chiffre4b
                        End If
                        vl20.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            vl20.chiffre5.Text = chiffre4b
                            vl20.chiffre6.Text = chiffre1h
                        Else
                            vl20.chiffre5.Text = chiffre1h
                            vl20.chiffre6.Text = chiffre4b
                        End If
                        vl20.signe3.Text = ":"
                    End If
                End If
                ' The same blanking as in the first form, driven by this try's flags.
                If trd2 = 0 Then
                    vl20.chiffre3.Text = "/"
                    vl20.chiffre4.Text = "/"
                    vl20.resultat2.Text = "/"
                    vl20.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    vl20.chiffre5.Text = "/"
                    vl20.chiffre6.Text = "/"
                    vl20.resultat3.Text = "/"
                    vl20.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    vl20.total.Text = "/"
                    vl20.total.Enabled = False
                End If
                If chiffremultiple = 1 Then

                    vl20.m1.Text = nombrechiffre & " x"
                    vl20.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        vl20.m3.Text = nombrechiffre & " x"
                        vl20.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        vl20.m5.Text = nombrechiffre & " x"
                        vl20.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third try, only when both side tries failed: put this piece 53 px below a placed piece,
        ' matching the anchor's b side (couleur 3 or 4) against chiffre1h. Example: an anchor at
        ' Top 100, Left 200 targets (153, 200). A drop at Top 160, Left 205 gives 160 - 100 - 53 =
        ' 7 and a Left difference of 5, and snaps.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle20_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                If (triangle20_6.Top - ctrl.Top - 53 <= 10) And (triangle20_6.Top - ctrl.Top - 53 >= -10) And (triangle20_6.Left - ctrl.Left <= 10) And (triangle20_6.Left - ctrl.Left >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        ' Adding 53 puts the piece one row below the anchor, the
                                        ' same 53 px step the above-neighbour checks subtract.
                                        triangle20_6.Top = ctrl.Top + 53
                                        triangle20_6.Left = ctrl.Left
                                        triangle20_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle20_6.Top = triangle20_1.Top
                                        triangle20_6.Left = triangle20_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the piece below its anchor, a placed piece exactly 30 px to the left offers its
            ' d side to chiffre1g, which goes to row two through chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If (triangle20_6.Left - 30) = ctrl2.Left And triangle20_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle20_6.Top = triangle20_1.Top
                                            triangle20_6.Left = triangle20_1.Left
                                            triangle20_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A placed piece exactly 30 px to the right offers its g side to chiffre1d. Here that
            ' pair goes to row three through chiffre4g and trh3, so in this try row three holds a
            ' side pair rather than the piece above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If (triangle20_6.Left + 30) = ctrl3.Left And triangle20_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle20_6.Top = triangle20_1.Top
                                            triangle20_6.Left = triangle20_1.Left
                                            triangle20_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check is repeated for the position set by the third try.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle20_6.Top = ctrl4.Top) And (triangle20_6.Left = ctrl4.Left) And ctrl4.Name <> "triangle20_6" Then
                                    triangle20_6.Enabled = True
                                    triangle20_6.Top = triangle20_1.Top
                                    triangle20_6.Left = triangle20_1.Left
                                    triangle20_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the third try: row one pairs the anchor's chiffre2b with chiffre1h, row two
            ' pairs chiffre3d with chiffre1g, and row three pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim vl20 As New calculseul
                vl20.Show()
                If operation = 1 Then
                    vl20.chiffre1.Text = chiffre2b
                    vl20.chiffre2.Text = chiffre1h
                    vl20.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        vl20.chiffre1.Text = chiffre2b
                        vl20.chiffre2.Text = chiffre1h
                    Else
                        vl20.chiffre1.Text = chiffre1h
                        vl20.chiffre2.Text = chiffre2b
                    End If
                    vl20.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        vl20.chiffre1.Text = chiffre2b
                        vl20.chiffre2.Text = chiffre1h
                    Else
                        vl20.chiffre1.Text = chiffre1h
                        vl20.chiffre2.Text = chiffre2b
                    End If
                    vl20.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        vl20.chiffre1.Text = chiffre2b
                        vl20.chiffre2.Text = chiffre1h
                    Else
                        vl20.chiffre1.Text = chiffre1h
                        vl20.chiffre2.Text = chiffre2b
                    End If
                    vl20.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        vl20.chiffre3.Text = chiffre3d
                        vl20.chiffre4.Text = chiffre1g
                        vl20.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            vl20.chiffre3.Text = chiffre3d
                            vl20.chiffre4.Text = chiffre1g
                        Else
                            vl20.chiffre3.Text = chiffre1g
                            vl20.chiffre4.Text = chiffre3d
                        End If
                        vl20.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            vl20.chiffre3.Text = chiffre3d
                            vl20.chiffre4.Text = chiffre1g
                        Else
                            vl20.chiffre3.Text = chiffre1g
                            vl20.chiffre4.Text = chiffre3d
                        End If
                        vl20.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            vl20.chiffre3.Text = chiffre3d
                            vl20.chiffre4.Text = chiffre1g
                        Else
                            vl20.chiffre3.Text = chiffre1g
                            vl20.chiffre4.Text = chiffre3d
                        End If
                        vl20.signe2.Text = ":"
                    End If
                End If


                If trh3 = 1 Then
                    If operation = 1 Then
                        vl20.chiffre5.Text = chiffre4g
                        vl20.chiffre6.Text = chiffre1d
                        vl20.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            vl20.chiffre5.Text = chiffre4g
                            vl20.chiffre6.Text = chiffre1d
                        Else
                            vl20.chiffre5.Text = chiffre1d
                            vl20.chiffre6.Text = chiffre4g
                        End If
                        vl20.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            vl20.chiffre5.Text = chiffre4g
                            vl20.chiffre6.Text = chiffre1d
                        Else
                            vl20.chiffre5.Text = chiffre1d
                            vl20.chiffre6.Text = chiffre4g
                        End If
                        vl20.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            vl20.chiffre5.Text = chiffre4g
                            vl20.chiffre6.Text = chiffre1d
                        Else
                            vl20.chiffre5.Text = chiffre1d
                            vl20.chiffre6.Text = chiffre4g
                        End If
                        vl20.signe3.Text = ":"
                    End If
                End If
                ' The blanking rules are the same as in the other two forms, here driven by trd3
                ' and trh3.
                If trd3 = 0 Then
                    vl20.chiffre3.Text = "/"
                    vl20.chiffre4.Text = "/"
                    vl20.resultat2.Text = "/"
                    vl20.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    vl20.chiffre5.Text = "/"
                    vl20.chiffre6.Text = "/"
                    vl20.resultat3.Text = "/"
                    vl20.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    vl20.total.Text = "/"
                    vl20.total.Enabled = False
                End If
                ' The chiffremultiple labels follow the same rule, marking only the rows this try
                ' filled.
                If chiffremultiple = 1 Then

                    vl20.m1.Text = nombrechiffre & " x"
                    vl20.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        vl20.m3.Text = nombrechiffre & " x"
                        vl20.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        vl20.m5.Text = nombrechiffre & " x"
                        vl20.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Nothing snapped, so the piece returns to triangle20_1's position. Enabled is not
        ' touched, because only a snap sets it False.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle20_6.Top = triangle20_1.Top
            triangle20_6.Left = triangle20_1.Left
        End If
        ' A set flag here always means a completed placement, since every undo path left earlier
        ' with Exit Sub. compteurtriangle counts these drops, and compteur displays the count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
