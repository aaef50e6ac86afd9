' Handles the release of the draggable tile triangle7_4 on Panel1. It tries to dock the tile
' against an already placed tile with suffix _1, _3 or _5, checks the tile's other edges against
' more placed tiles, and opens a calculseul form with one arithmetic row per matched edge. Three
' docking attempts run in order: anchor on the left (tile snapped 30 px right of it), anchor on
' the right (30 px left), and anchor above (53 px below). Each attempt runs only when the earlier
' ones found no anchor. For each candidate, a key of "coul", the control's index and a side letter
' is put in couleur1 for couleur_triangle and then tested through couleur; on a match it is put in
' chiffre for chiffrage, and the neighbour's number is paired with this tile's fixed numbers 5, 3
' and 2. A colour mismatch at an adjacent tile, or an overlap with another placed even-suffixed
' tile, sends the tile back to triangle7_1's position and leaves the handler; a completed dock
' adds one to the compteur tally.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Every Exit Sub below leaves compteurtriangle untouched. The tally at the end therefore
    ''' counts only drops that found an anchor and passed every later colour and overlap check.
    ''' </summary>
    Private Sub triangle7_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle7_4.MouseUpEvent
        ' Button 2 (right) swaps this tile for triangle7_5 and brings that one to the front. The
        ' drop checks below do not run for triangle7_4.
        If e.button = 2 Then
            triangle7_4.Visible = False
            triangle7_5.Visible = True
            triangle7_5.BringToFront()
            Exit Sub


        End If
        ' Only button 1 clears _mouseDown. Any button value other than 1 or 2 still runs all the
        ' docking checks but leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' These flags are not locals, so they keep their values from the previous drop. Clearing
        ' them first stops a stale 1 from opening the calculation form or bumping the counter for
        ' a drop that matched nothing. The trg flags record the anchor found by each attempt; the
        ' trd and trh flags record the two further neighbours checked within that attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this tile's own numbers, reassigned on every drop. Each one is paired with the
        ' number read back from the neighbour touching the matching edge: chiffre1g with a tile on
        ' the left, chiffre1d with a tile on the right, and chiffre1h with a tile above.
        chiffre1g = 5
        chiffre1d = 3
        chiffre1h = 2

        ' The anchor scan builds every name triangle1_1 to triangle61_5 with odd suffixes 1, 3 and
        ' 5 (183 names). It walks all of Panel1's controls for each name, so the cost grows with
        ' names times controls. Names with no matching control are simply skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' A disabled tile counts as placed, which is the same state this handler
                        ' gives triangle7_4 when it docks. The height test requires the dropped
                        ' tile to sit more than one triangle1_1 height above socle1. For example,
                        ' with socle1.Top = 500 and a height of 53, the tile's Top must be below
                        ' 447.
                        If ctrl.Enabled = False And triangle7_4.Top < socle1.Top - triangle1_1.Height Then

                            ' "triangle" is 8 characters long, so Mid from position 9 keeps the
                            ' index part of the name. For triangle12_3 the key becomes
                            ' "coul12_3d".
                            couleur1 = ("coul" & Strings.Mid(triangle, 9, 12) & LCase("d"))

                            ' couleur_triangle is called for every disabled candidate, before the
                            ' distance test. Its result is only acted on when the candidate turns
                            ' out to be adjacent.
                            couleur_triangle()
                            ' The target spot is 30 px right of the candidate at the same height,
                            ' with ±10 px allowed on each axis. With the candidate at Top 200,
                            ' Left 100, the target is (200, 130). A drop at (207, 122) gives
                            ' differences of 7 and -8, so it is accepted.
                            If triangle7_4.Top - ctrl.Top <= 10 And triangle7_4.Top - ctrl.Top >= -10 And triangle7_4.Left - (ctrl.Left + 30) <= 10 And triangle7_4.Left - (ctrl.Left + 30) >= -10 Then

                                ' For an anchor on the left, colour codes 3 and 4 are accepted.
                                ' Code 4 is accepted on every edge tested in this handler.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = ("coul" & Strings.Mid(triangle, 9, 12) & LCase("d"))
                                    chiffrage()

                                    ' The anchor's number is kept in chiffre2d for row 1 of the
                                    ' form. It is read back from chiffred after chiffrage runs
                                    ' with the same key.
                                    chiffre2d = chiffred

                                    ' Snapping to the exact offset matters for the later neighbour
                                    ' scans. They compare positions with strict equality, not with
                                    ' the ±10 tolerance.
                                    triangle7_4.Top = ctrl.Top
                                    triangle7_4.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed. The scan carries on
                                    ' over the remaining names after this.
                                    triangle7_4.Enabled = False
                                    trg1 = 1

                                Else
                                    ' On a colour mismatch the tile jumps back to triangle7_1's
                                    ' position and the handler ends. No flag is kept and no form
                                    ' opens; Enabled is not changed on this path.
                                    triangle7_4.Top = triangle7_1.Top
                                    triangle7_4.Left = triangle7_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next
            Next
        Next
        ' With the anchor on the left, this scan looks for a placed tile whose Left is exactly 30
        ' px past the snapped tile, at the same Top. Its number goes into row 2, paired with
        ' chiffre1d.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                ' The key ends in "g" here, where the anchor scan used "d". The
                                ' neighbour is tested on the opposite side from the anchor.
                                couleur1 = ("coul" & Strings.Mid(triangle2, 9, 12) & LCase("g"))
                                couleur_triangle()
                                ' The test is exact. With triangle7_4 snapped to Left 130, Top
                                ' 200, only a disabled tile at Left 160, Top 200 matches.
                                If triangle7_4.Left + 30 = ctrl2.Left And triangle7_4.Top = ctrl2.Top Then

                                    ' Codes 2 and 4 are accepted for this edge.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = ("coul" & Strings.Mid(triangle2, 9, 12) & LCase("g"))
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The tile was disabled at the snap, so a rejection
                                        ' re-enables it so it can be dragged again. trg1 stays 1,
                                        ' but Exit Sub skips the form and the counter.
                                        triangle7_4.Top = triangle7_1.Top
                                        triangle7_4.Left = triangle7_1.Left
                                        triangle7_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If
        ' This scan looks for a placed tile exactly 53 px above the snapped tile at the same Left.
        ' Its number goes into row 3, paired with chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = ("coul" & Strings.Mid(triangle3, 9, 12) & LCase("b"))
                                couleur_triangle()
                                ' With the tile at Top 200, Left 130, only a disabled tile at Top
                                ' 147, Left 130 matches.
                                If triangle7_4.Top - 53 = ctrl3.Top And triangle7_4.Left = ctrl3.Left Then

                                    ' Codes 1 and 4 are accepted for this edge.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = ("coul" & Strings.Mid(triangle3, 9, 12) & LCase("b"))
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle7_4.Top = triangle7_1.Top
                                        triangle7_4.Left = triangle7_1.Left
                                        triangle7_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If
        ' The overlap check runs even when no anchor was found. It covers the even suffixes 2, 4
        ' and 6. A disabled tile sitting at exactly the same position rejects the drop.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            ' triangle7_4 falls in this name range and is itself disabled after a
                            ' snap. Without the name exclusion it would always match its own
                            ' position and reject every dock.
                            If triangle7_4.Top = ctrl4.Top And triangle7_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle7_4" Then

                                triangle7_4.Enabled = True
                                triangle7_4.Top = triangle7_1.Top
                                triangle7_4.Left = triangle7_1.Left
                                triangle7_4.Enabled = True
                                Exit Sub
                            End If

                        End If

                    End If

                Next
            Next
        Next
        If trg1 = 1 Then

            ' The form opens only when an anchor was found. Show does not block, so the handler
            ' goes on to fill the form's labels after it appears.
            Dim c As New calculseul
            c.Show()



            ' operation picks the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". For addition
            ' the anchor's number always comes first.
            If operation = 1 Then
                c.chiffre1.Text = chiffre2d
                c.chiffre2.Text = chiffre1g
                c.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the greater value by this comparison goes first. With chiffre2d
                ' = 3 and chiffre1g = 5, the test is false and the row reads 5 - 3. Equal values
                ' take the Else branch.
                If chiffre2d > chiffre1g Then
                    c.chiffre1.Text = chiffre2d
                    c.chiffre2.Text = chiffre1g
                Else
                    c.chiffre1.Text = chiffre1g
                    c.chiffre2.Text = chiffre2d
                End If
                c.signe1.Text = "-"
            ElseIf operation = 3 Then

                Randomize()
                ' Rnd returns a value in [0, 1), so 2*Rnd()+1 lies in [1, 3) and Int gives 1 or 2.
                ' For example, Rnd = 0.7 gives 2.4, so mul is 2 and the tile's own number comes
                ' first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    c.chiffre1.Text = chiffre2d
                    c.chiffre2.Text = chiffre1g
                Else
                    c.chiffre1.Text = chiffre1g
                    c.chiffre2.Text = chiffre2d
                End If

                c.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same greater-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    c.chiffre1.Text = chiffre2d
                    c.chiffre2.Text = chiffre1g
                Else
                    c.chiffre1.Text = chiffre1g
                    c.chiffre2.Text = chiffre2d

                End If
                c.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the neighbour on the right was matched, pairing chiffre3g
            ' with chiffre1d under the same operation rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then


                    c.chiffre3.Text = chiffre3g
                    c.chiffre4.Text = chiffre1d
                    c.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        c.chiffre3.Text = chiffre3g
                        c.chiffre4.Text = chiffre1d
                    Else
                        c.chiffre3.Text = chiffre1d
                        c.chiffre4.Text = chiffre3g
                    End If
                    c.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        c.chiffre3.Text = chiffre3g
                        c.chiffre4.Text = chiffre1d
                    Else
                        c.chiffre3.Text = chiffre1d
                        c.chiffre4.Text = chiffre3g
                    End If

                    c.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        c.chiffre3.Text = chiffre3g
                        c.chiffre4.Text = chiffre1d
                    Else
                        c.chiffre3.Text = chiffre1d
                        c.chiffre4.Text = chiffre3g

                    End If
                    c.signe2.Text = ":"
                End If

            End If
            ' Row 3 uses the number from the tile above, chiffre4b, with chiffre1h.
            If trh1 = 1 Then

                If operation = 1 Then

                    c.chiffre5.Text = chiffre4b
                    c.chiffre6.Text = chiffre1h
                    c.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        c.chiffre5.Text = chiffre4b
                        c.chiffre6.Text = chiffre1h
                    Else
                        c.chiffre5.Text = chiffre1h
                        c.chiffre6.Text = chiffre4b
                    End If
                    c.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        c.chiffre5.Text = chiffre4b
                        c.chiffre6.Text = chiffre1h
                    Else
                        c.chiffre5.Text = chiffre1h
                        c.chiffre6.Text = chiffre4b
                    End If

                    c.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        c.chiffre5.Text = chiffre4b
                        c.chiffre6.Text = chiffre1h
                    Else
                        c.chiffre5.Text = chiffre1h
                        c.chiffre6.Text = chiffre4b
                    End If
                    c.signe3.Text = ":"
                End If

            End If
            ' Rows with no matching neighbour show "/" and have their result box disabled, so only
            ' matched edges can be answered.
            If trd1 = 0 Then
                c.chiffre3.Text = "/"
                c.chiffre4.Text = "/"
                c.resultat2.Text = "/"
                c.resultat2.Enabled = False
            End If
            If trh1 = 0 Then

                c.chiffre5.Text = "/"
                c.chiffre6.Text = "/"
                c.resultat3.Text = "/"
                c.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing. With at least one
            ' extra row it stays enabled.
            If trd1 = 0 And trh1 = 0 Then

                c.total.Text = "/"
                c.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row's two labels get nombrechiffre followed
            ' by " x". Labels m3 to m6 are set only for rows that were matched.
            If chiffremultiple = 1 Then
                c.m1.Text = nombrechiffre & " x"
                c.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then

                    c.m3.Text = nombrechiffre & " x"
                    c.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then


                    c.m5.Text = nombrechiffre & " x"
                    c.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' The second attempt runs only if no anchor was found on the left. It tries an anchor on
        ' the right, with the tile snapped 30 px to its left.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle7_4.Top < socle1.Top - triangle1_1.Height Then

                                ' The anchor here is tested on its "g" side, since the tile would
                                ' sit against its left edge.
                                couleur1 = ("coul" & Strings.Mid(triangle, 9, 12) & LCase("g"))
                                couleur_triangle()

                                ' The target is ctrl.Left - 30. With the anchor at Left 100, Top
                                ' 200, a drop near (200, 70) within ±10 px on both axes is
                                ' accepted.
                                If triangle7_4.Top - ctrl.Top <= 10 And triangle7_4.Top - ctrl.Top >= -10 And triangle7_4.Left - (ctrl.Left - 30) <= 10 And triangle7_4.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Codes 2 and 4 are accepted for this edge, the same as the
                                    ' second scan of the first attempt.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = ("coul" & Strings.Mid(triangle, 9, 12) & LCase("g"))
                                        chiffrage()
                                        ' chiffre2g holds the anchor's number for row 1, paired
                                        ' with chiffre1d. gauche is set only in this attempt.
                                        chiffre2g = chiffreg
                                        triangle7_4.Top = ctrl.Top
                                        triangle7_4.Left = ctrl.Left - 30
                                        triangle7_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1

                                    Else
                                        ' As in the first attempt, a mismatch returns the tile
                                        ' without changing Enabled.
                                        triangle7_4.Top = triangle7_1.Top
                                        triangle7_4.Left = triangle7_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' With the anchor on the right, this scan looks for a placed tile exactly 30 px to the
            ' left, tested on its "d" side. Its number becomes chiffre3d for row 2, paired with
            ' chiffre1g.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = ("coul" & Strings.Mid(triangle2, 9, 12) & LCase("d"))
                                    couleur_triangle()
                                    ' With the tile at Left 70, only a disabled tile at Left 40 on
                                    ' the same Top matches.
                                    If triangle7_4.Left - 30 = ctrl2.Left And triangle7_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = ("coul" & Strings.Mid(triangle2, 9, 12) & LCase("d"))
                                            chiffrage()
                                            ' chiffre3d is read back after chiffrage runs with the
                                            ' "d" key of this neighbour.
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle7_4.Top = triangle7_1.Top
                                            triangle7_4.Left = triangle7_1.Left
                                            triangle7_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            ' The tile above is checked exactly as in the first attempt. It fills the same shared
            ' chiffre4b, with trh2 as its flag.
            If trg2 = 1 Then


                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = ("coul" & Strings.Mid(triangle3, 9, 12) & LCase("b"))
                                    couleur_triangle()
                                    If triangle7_4.Top - 53 = ctrl3.Top And triangle7_4.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = ("coul" & Strings.Mid(triangle3, 9, 12) & LCase("b"))
                                            chiffrage()
                                            chiffre4b = chiffreb


                                            trh2 = 1
                                        Else
                                            triangle7_4.Top = triangle7_1.Top
                                            triangle7_4.Left = triangle7_1.Left
                                            triangle7_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap check as before, with the same self-exclusion.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle7_4.Top = ctrl4.Top And triangle7_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle7_4" Then

                                    triangle7_4.Enabled = True
                                    triangle7_4.Top = triangle7_1.Top
                                    triangle7_4.Left = triangle7_1.Left
                                    triangle7_4.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If

                    Next
                Next
            Next
            ' This builds the form for an anchor on the right. Row 1 pairs chiffre2g with
            ' chiffre1d, row 2 pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4b with
            ' chiffre1h.
            If trg2 = 1 Then

                Dim c As New calculseul
                c.Show()


                ' Addition puts the anchor's number first.
                If operation = 1 Then
                    c.chiffre1.Text = chiffre2g
                    c.chiffre2.Text = chiffre1d
                    c.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction and division put the greater value first; multiplication chooses
                    ' the order at random.
                    If chiffre2g > chiffre1d Then
                        c.chiffre1.Text = chiffre2g
                        c.chiffre2.Text = chiffre1d
                    Else
                        c.chiffre1.Text = chiffre1d
                        c.chiffre2.Text = chiffre2g
                    End If
                    c.signe1.Text = "-"
                ElseIf operation = 3 Then


                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        c.chiffre1.Text = chiffre2g
                        c.chiffre2.Text = chiffre1d
                    Else
                        c.chiffre1.Text = chiffre1d
                        c.chiffre2.Text = chiffre2g
                    End If
                    c.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        c.chiffre1.Text = chiffre2g
                        c.chiffre2.Text = chiffre1d
                    Else
                        c.chiffre1.Text = chiffre1d
                        c.chiffre2.Text = chiffre2g
                    End If
                    c.signe1.Text = ":"
                End If

                ' Row 2 is filled only when the neighbour on the left was found.
                If trd2 = 1 Then
                    If operation = 1 Then

                        c.chiffre3.Text = chiffre3d
                        c.chiffre4.Text = chiffre1g
                        c.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            c.chiffre3.Text = chiffre3d
                            c.chiffre4.Text = chiffre1g
                        Else
                            c.chiffre3.Text = chiffre1g
                            c.chiffre4.Text = chiffre3d
                        End If
                        c.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            c.chiffre3.Text = chiffre3d
                            c.chiffre4.Text = chiffre1g
                        Else
                            c.chiffre3.Text = chiffre1g
                            c.chiffre4.Text = chiffre3d
                        End If
                        c.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            c.chiffre3.Text = chiffre3d
                            c.chiffre4.Text = chiffre1g
                        Else
                            c.chiffre3.Text = chiffre1g
                            c.chiffre4.Text = chiffre3d
                        End If
                        c.signe2.Text = ":"
                    End If

                End If
                ' Row 3 is filled only when the tile above was found.
                If trh2 = 1 Then

                    If operation = 1 Then
                        c.chiffre5.Text = chiffre4b
                        c.chiffre6.Text = chiffre1h
                        c.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            c.chiffre5.Text = chiffre4b
                            c.chiffre6.Text = chiffre1h
                        Else
                            c.chiffre5.Text = chiffre1h
                            c.chiffre6.Text = chiffre4b
                        End If
                        c.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            c.chiffre5.Text = chiffre4b
                            c.chiffre6.Text = chiffre1h
                        Else
                            c.chiffre5.Text = chiffre1h
                            c.chiffre6.Text = chiffre4b
                        End If
                        c.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            c.chiffre5.Text = chiffre4b
                            c.chiffre6.Text = chiffre1h
                        Else
                            c.chiffre5.Text = chiffre1h
                            c.chiffre6.Text = chiffre4b
                        End If
                        c.signe3.Text = ":"
                    End If

                End If
                ' Unmatched rows show "/" with their result box disabled, as in the first attempt.
                If trd2 = 0 Then
                    c.chiffre3.Text = "/"
                    c.chiffre4.Text = "/"
                    c.resultat2.Text = "/"
                    c.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    c.chiffre5.Text = "/"
                    c.chiffre6.Text = "/"
                    c.resultat3.Text = "/"
                    c.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    c.total.Text = "/"
                    c.total.Enabled = False
                End If
                ' The multiplier prefix follows the same rule as in the first attempt: m1 and m2
                ' always, m3 to m6 only for matched rows.
                If chiffremultiple = 1 Then
                    c.m1.Text = nombrechiffre & " x"
                    c.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        c.m3.Text = nombrechiffre & " x"
                        c.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        c.m5.Text = nombrechiffre & " x"
                        c.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The third attempt runs only if neither side anchor was found. It hangs the tile 53 px
        ' below a placed tile.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle7_4.Top < socle1.Top - triangle1_1.Height Then

                                ' The anchor is tested on its "b" side, since the tile would sit
                                ' directly beneath it.
                                couleur1 = ("coul" & Strings.Mid(triangle, 9, 12) & LCase("b"))
                                couleur_triangle()
                                ' The target is ctrl.Top + 53 at the same Left. With the anchor at
                                ' Top 200, Left 100, a drop at (260, 95) gives 260-200-53 = 7 and
                                ' -5, both within ±10, so it is accepted.
                                If triangle7_4.Top - ctrl.Top - 53 <= 10 And triangle7_4.Top - ctrl.Top - 53 >= -10 And triangle7_4.Left - ctrl.Left <= 10 And triangle7_4.Left - ctrl.Left >= -10 Then

                                    ' Codes 1 and 4 are accepted for this edge.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = ("coul" & Strings.Mid(triangle, 9, 12) & LCase("b"))
                                        chiffrage()
                                        ' chiffre2b feeds row 1, paired with chiffre1h.
                                        chiffre2b = chiffreb
                                        ' The tile is snapped exactly so the side scans that
                                        ' follow can use strict equality.
                                        triangle7_4.Top = ctrl.Top + 53
                                        triangle7_4.Left = ctrl.Left
                                        triangle7_4.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle7_4.Top = triangle7_1.Top
                                        triangle7_4.Left = triangle7_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' With the anchor above, this scan looks for a tile exactly 30 px to the left, on its
            ' "d" side. Its number becomes chiffre3d for row 2, paired with chiffre1g.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = ("coul" & Strings.Mid(triangle2, 9, 12) & LCase("d"))
                                    couleur_triangle()
                                    If triangle7_4.Left - 30 = ctrl2.Left And triangle7_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = ("coul" & Strings.Mid(triangle2, 9, 12) & LCase("d"))
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle7_4.Top = triangle7_1.Top
                                            triangle7_4.Left = triangle7_1.Left
                                            triangle7_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            ' This scan looks for a tile exactly 30 px to the right, on its "g" side. Its number
            ' becomes chiffre4g for row 3, paired with chiffre1d rather than chiffre1h.
            If trg3 = 1 Then


                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = ("coul" & Strings.Mid(triangle3, 9, 12) & LCase("g"))
                                    couleur_triangle()
                                    ' With the tile at Left 100, only a disabled tile at Left 130
                                    ' on the same Top matches.
                                    If triangle7_4.Left + 30 = ctrl3.Left And triangle7_4.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = ("coul" & Strings.Mid(triangle3, 9, 12) & LCase("g"))
                                            chiffrage()
                                            chiffre4g = chiffreg

                                            trh3 = 1
                                        Else
                                            triangle7_4.Top = triangle7_1.Top
                                            triangle7_4.Left = triangle7_1.Left
                                            triangle7_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap check against even-suffixed placed tiles.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle7_4.Top = ctrl4.Top And triangle7_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle7_4" Then

                                    triangle7_4.Enabled = True
                                    triangle7_4.Top = triangle7_1.Top
                                    triangle7_4.Left = triangle7_1.Left
                                    triangle7_4.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If

                    Next
                Next
            Next
            ' This builds the form for an anchor above. Row 1 pairs chiffre2b with chiffre1h, row
            ' 2 pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then

                Dim c As New calculseul
                c.Show()


                ' Addition puts the anchor's number first.
                If operation = 1 Then
                    c.chiffre1.Text = chiffre2b
                    c.chiffre2.Text = chiffre1h
                    c.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        c.chiffre1.Text = chiffre2b
                        c.chiffre2.Text = chiffre1h
                    Else
                        c.chiffre1.Text = chiffre1h
                        c.chiffre2.Text = chiffre2b
                    End If
                    c.signe1.Text = "-"
                ElseIf operation = 3 Then


                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        c.chiffre1.Text = chiffre2b
                        c.chiffre2.Text = chiffre1h
                    Else
                        c.chiffre1.Text = chiffre1h
                        c.chiffre2.Text = chiffre2b
                    End If

                    c.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        c.chiffre1.Text = chiffre2b
                        c.chiffre2.Text = chiffre1h
                    Else
                        c.chiffre1.Text = chiffre1h
                        c.chiffre2.Text = chiffre2b
                    End If
                    c.signe1.Text = ":"
                End If

                ' Row 2 is filled only when the neighbour on the left was found.
                If trd3 = 1 Then
                    If operation = 1 Then

                        c.chiffre3.Text = chiffre3d
                        c.chiffre4.Text = chiffre1g
                        c.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            c.chiffre3.Text = chiffre3d
                            c.chiffre4.Text = chiffre1g
                        Else
                            c.chiffre3.Text = chiffre1g
                            c.chiffre4.Text = chiffre3d
                        End If
                        c.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            c.chiffre3.Text = chiffre3d
                            c.chiffre4.Text = chiffre1g
                        Else
                            c.chiffre3.Text = chiffre1g
                            c.chiffre4.Text = chiffre3d
                        End If

                        c.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            c.chiffre3.Text = chiffre3d
                            c.chiffre4.Text = chiffre1g
                        Else
                            c.chiffre3.Text = chiffre1g
                            c.chiffre4.Text = chiffre3d

                        End If
                        c.signe2.Text = ":"
                    End If

                End If
                ' Row 3 here holds the neighbour on the right, not a tile above.
                If trh3 = 1 Then

                    If operation = 1 Then

                        c.chiffre5.Text = chiffre4g
                        c.chiffre6.Text = chiffre1d
                        c.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            c.chiffre5.Text = chiffre4g
                            c.chiffre6.Text = chiffre1d
                        Else
                            c.chiffre5.Text = chiffre1d
                            c.chiffre6.Text = chiffre4g
                        End If
                        c.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            c.chiffre5.Text = chiffre4g
                            c.chiffre6.Text = chiffre1d
                        Else
                            c.chiffre5.Text = chiffre1d
                            c.chiffre6.Text = chiffre4g
                        End If

                        c.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            c.chiffre5.Text = chiffre4g
                            c.chiffre6.Text = chiffre1d
                        Else
                            c.chiffre5.Text = chiffre1d
                            c.chiffre6.Text = chiffre4g
                        End If
                        c.signe3.Text = ":"
                    End If

                End If
                ' Unmatched rows show "/" with their result box disabled.
                If trd3 = 0 Then


                    c.chiffre3.Text = "/"
                    c.chiffre4.Text = "/"
                    c.resultat2.Text = "/"
                    c.resultat2.Enabled = False
                End If
                If trh3 = 0 Then

                    c.chiffre5.Text = "/"
                    c.chiffre6.Text = "/"
                    c.resultat3.Text = "/"
                    c.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then

                    c.total.Text = "/"
                    c.total.Enabled = False
                End If
                ' The multiplier prefix follows the same rule as in the other two attempts.
                If chiffremultiple = 1 Then
                    c.m1.Text = nombrechiffre & " x"
                    c.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then


                        c.m3.Text = nombrechiffre & " x"
                        c.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then


                        c.m5.Text = nombrechiffre & " x"
                        c.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' With no anchor found, the tile keeps its dropped position and stays enabled, so it can
        ' be picked up again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle7_4.Top = triangle7_4.Top
            triangle7_4.Left = triangle7_4.Left
        End If
        ' Only a drop that docked and passed every later check reaches this point with a trg flag
        ' set. That drop adds one to compteurtriangle, and the new count is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub
End Class
