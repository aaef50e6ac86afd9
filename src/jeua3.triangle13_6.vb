' Handles the release of the draggable triangle13_6 piece on Panel1. A right-button release swaps
' it for triangle13_1. Any other release tries to dock it against pieces already placed
' (disabled), in up to three arrangements tried in turn: the found piece to its left, to its
' right, or above it. Each arrangement runs only if the earlier ones failed. A docking needs a
' compatible couleur, read right after couleur_triangle runs on couleur1. Each touching edge's
' number is read from chiffred, chiffreg or chiffreb right after chiffrage runs on chiffre. After
' docking, the extra neighbours are checked and an exact overlap with a placed even-suffix piece
' undoes the move. A new calculseul window then gets one to three number pairs and the sign chosen
' by operation.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Apart from the right-button swap, the handler always ends one of two ways: the piece stays
    ''' docked and disabled, or it is moved back onto triangle13_1's Top and Left. The counter at
    ''' the end is reached only when no early Return fired.
    ''' </summary>
    Private Sub triangle13_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle13_6.MouseUpEvent

        ' A right-button release hides this piece and shows triangle13_1, brought to the front.
        ' The handler returns here, so the checks below do not run.
        If e.button = 2 Then
            triangle13_6.Visible = False
            triangle13_1.Visible = True
            triangle13_1.BringToFront()
            Return

        End If

        ' Only the left button clears _mouseDown. Other buttons that are not 2 still run the
        ' docking checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags start at 0 on every release. trg1, trg2 and trg3 mark which arrangement
        ' docked. The trd and trh flags with the same number mark the extra neighbours found for
        ' it. Every later If block and window row depends on these values.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers for this piece's own edges. Each calculseul row pairs one of
        ' them with the number chiffrage returned for a neighbour's touching edge.
        chiffre1g = 4
        chiffre1d = 7
        chiffre1h = 9

        ' First arrangement: search the placed odd-suffix pieces (triangle1_1 up to triangle61_5)
        ' for one whose Left + 30 matches the drop, so this piece sits on its right. Each
        ' candidate name is matched by a full pass over Panel1's controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' For example, a = 13 and b = 5 build "triangle13_5".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is one already placed. The dropped piece must also be
                        ' higher than socle1's Top minus triangle1_1's Height. Drops at or below
                        ' that line never dock in this loop.
                        If ctrl.Enabled = False And triangle13_6.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle13_5 gives couleur1 = "coul13_5d". That value feeds
                            ' couleur_triangle, and couleur is tested only inside the position
                            ' check below.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The snap tolerance is ±10 px on both axes, measured against the
                            ' found Top and the found Left + 30. Example: a found piece at Left
                            ' 200, Top 100 and a drop at Left 236, Top 95 give differences of 6
                            ' and −5, both inside the range.
                            If triangle13_6.Top - ctrl.Top <= 10 And triangle13_6.Top - ctrl.Top >= -10 And triangle13_6.Left - (ctrl.Left + 30) <= 10 And triangle13_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' This d edge accepts only couleur 1 or 4. Every edge check in
                                ' this handler accepts 4: the g edges also take 2 and the b edges
                                ' also take 3.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) + "d"
                                    ' chiffre is set just before chiffrage runs, and chiffred is
                                    ' copied right after it. Keep the three lines together in this
                                    ' order.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece snaps to the exact offset. The neighbour tests
                                    ' that follow compare with = and no tolerance, so they depend
                                    ' on this snapped position.
                                    triangle13_6.Top = ctrl.Top
                                    triangle13_6.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed, which is the same test
                                    ' these searches apply to other pieces.
                                    triangle13_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' An incompatible couleur sends the piece back to
                                    ' triangle13_1's position and ends the handler, so no window
                                    ' opens and the counter is unchanged.
                                    triangle13_6.Top = triangle13_1.Top
                                    triangle13_6.Left = triangle13_1.Left
                                    Return
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a
        ' Once snapped, look for a placed piece exactly 30 px to the right on the same Top and
        ' check that piece's g edge.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle13_6.Left + 30 = ctrl2.Left And triangle13_6.Top = ctrl2.Top Then
                                    ' The neighbour needs couleur 2 or 4. chiffre3g then holds its
                                    ' number for the second window row.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A clash must undo the snap: the piece goes back to
                                        ' triangle13_1's position and is enabled again, because
                                        ' docking had disabled it.
                                        triangle13_6.Top = triangle13_1.Top
                                        triangle13_6.Left = triangle13_1.Left
                                        triangle13_6.Enabled = True
                                        Return

                                    End If
                                End If

                            End If

                        End If


                    Next ctrl2
                Next d
            Next c
        End If
        ' Next, a placed piece exactly 53 px higher at the same Left is checked on its b edge. A
        ' match fills the third row through chiffre4b and trh1.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle13_6.Top - 53 = ctrl3.Top And triangle13_6.Left = ctrl3.Left Then
                                    ' Only couleur 3 or 4 passes; any other value undoes the snap
                                    ' as above.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle13_6.Top = triangle13_1.Top
                                        triangle13_6.Left = triangle13_1.Left
                                        triangle13_6.Enabled = True
                                        Return

                                    End If
                                End If

                            End If
                        End If

                    Next ctrl3
                Next g
            Next f
        End If
        ' This overlap test runs whether or not the first arrangement docked. If a placed
        ' even-suffix piece (_2, _4 or _6) already has exactly this Top and Left, the drop is
        ' refused.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle13_6 is itself an even-suffix piece and is disabled once
                            ' docked. Without the name test it would always match itself.
                            If triangle13_6.Top = ctrl4.Top And triangle13_6.Left = ctrl4.Left And ctrl4.Name <> "triangle13_6" Then
                                triangle13_6.Enabled = True

                                ' A refused drop returns before the window and the counter, even
                                ' if trg1 and its neighbour flags were already set.
                                triangle13_6.Top = triangle13_1.Top
                                triangle13_6.Left = triangle13_1.Left
                                triangle13_6.Enabled = True
                                Return

                            End If
                        End If
                    End If

                Next ctrl4
            Next i

        Next h
        ' Opens a new calculseul window for the first arrangement. Row 1 pairs chiffre2d with
        ' chiffre1g, row 2 pairs chiffre3g with chiffre1d, and row 3 pairs chiffre4b with
        ' chiffre1h.
        If trg1 = 1 Then
            Dim C1 As New calculseul
            C1.Show()

            ' operation chooses the sign: 1 gives +, 2 gives -, 3 gives x and 4 gives :. For 2 and
            ' 4, the value that compares greater is shown first. Any other operation value leaves
            ' that row's numbers and sign as they were.
            If operation = 1 Then
                C1.chiffre1.Text = chiffre2d
                C1.chiffre2.Text = chiffre1g
                C1.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    C1.chiffre1.Text = chiffre2d
                    C1.chiffre2.Text = chiffre1g
                Else
                    C1.chiffre1.Text = chiffre1g
                    C1.chiffre2.Text = chiffre2d
                End If
                C1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the system timer before each draw.
                Randomize()
                ' Picks 1 or 2 with even chance. Rnd() lies in [0, 1), so 2 * Rnd() + 1 lies in
                ' [1, 3) and Int yields 1 or 2. For example, Rnd() = 0.7 gives 2.4 and mul = 2.
                ' mul only decides which number is shown first.
                mul = Int((2 - 1 + 1) * Rnd() + 1)
                If mul = 1 Then
                    C1.chiffre1.Text = chiffre2d
                    C1.chiffre2.Text = chiffre1g
                Else
                    C1.chiffre1.Text = chiffre1g
                    C1.chiffre2.Text = chiffre2d
                End If

                C1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    C1.chiffre1.Text = chiffre2d
                    C1.chiffre2.Text = chiffre1g
                Else
                    C1.chiffre1.Text = chiffre1g
                    C1.chiffre2.Text = chiffre2d
                End If

                C1.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour was found; otherwise it is
            ' blanked further down.
            If trd1 = 1 Then
                If operation = 1 Then
                    C1.chiffre3.Text = chiffre3g
                    C1.chiffre4.Text = chiffre1d
                    C1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        C1.chiffre3.Text = chiffre3g
                        C1.chiffre4.Text = chiffre1d
                    Else
                        C1.chiffre3.Text = chiffre1d
                        C1.chiffre4.Text = chiffre3g

                    End If

                    C1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        C1.chiffre3.Text = chiffre3g
                        C1.chiffre4.Text = chiffre1d
                    Else
                        C1.chiffre3.Text = chiffre1d
                        C1.chiffre4.Text = chiffre3g
                    End If

                    C1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        C1.chiffre3.Text = chiffre3g
                        C1.chiffre4.Text = chiffre1d
                    Else
                        C1.chiffre3.Text = chiffre1d
                        C1.chiffre4.Text = chiffre3g
                    End If

                    C1.signe2.Text = ":"
                End If

            End If
            ' Row 3 is filled only when the piece 53 px above was found.
            If trh1 = 1 Then
                If operation = 1 Then
                    C1.chiffre5.Text = chiffre4b
                    C1.chiffre6.Text = chiffre1h
                    C1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        C1.chiffre5.Text = chiffre4b
                        C1.chiffre6.Text = chiffre1h
                    Else
                        C1.chiffre5.Text = chiffre1h
                        C1.chiffre6.Text = chiffre4b
                    End If

                    C1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        C1.chiffre5.Text = chiffre4b
                        C1.chiffre6.Text = chiffre1h
                    Else
                        C1.chiffre5.Text = chiffre1h
                        C1.chiffre6.Text = chiffre4b
                    End If

                    C1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        C1.chiffre5.Text = chiffre4b
                        C1.chiffre6.Text = chiffre1h
                    Else
                        C1.chiffre5.Text = chiffre1h
                        C1.chiffre6.Text = chiffre4b
                    End If

                    C1.signe3.Text = ":"
                End If

            End If
            ' A row with no neighbour shows / in both numbers and in its result, and its result
            ' control is disabled.
            If trd1 = 0 Then
                C1.chiffre3.Text = "/"
                C1.chiffre4.Text = "/"
                C1.resultat2.Text = "/"
                C1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                C1.chiffre5.Text = "/"
                C1.chiffre6.Text = "/"
                C1.resultat3.Text = "/"
                C1.resultat3.Enabled = False
            End If
            ' The total is blanked only when both extra rows are missing, which leaves a single
            ' operation in the window.
            If trd1 = 0 And trh1 = 0 Then
                C1.total.Text = "/"
                C1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each shown number gets the label nombrechiffre & " x";
            ' for example, nombrechiffre = 3 gives "3 x". Labels of missing rows are left
            ' unchanged.
            If chiffremultiple = 1 Then
                C1.m1.Text = nombrechiffre & " x"
                C1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    C1.m3.Text = nombrechiffre & " x"
                    C1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    C1.m5.Text = nombrechiffre & " x"
                    C1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' The second arrangement is tried only if the first did not dock. This piece snaps 30 px
        ' left of the found piece, whose g edge must match, and row 1 pairs it with chiffre1d.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle13_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Same ±10 px window, but against the found Left − 30. Example: a
                                ' found piece at Left 200 puts the target at 170, so a drop with
                                ' Left 160 to 180 qualifies when Top is within 10.
                                If triangle13_6.Top - ctrl.Top <= 10 And triangle13_6.Top - ctrl.Top >= -10 And triangle13_6.Left - (ctrl.Left - 30) <= 10 And triangle13_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle13_6.Top = ctrl.Top
                                        triangle13_6.Left = ctrl.Left - 30
                                        triangle13_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this arrangement and is not
                                        ' cleared by this handler.
                                        gauche = 1
                                    Else
                                        triangle13_6.Top = triangle13_1.Top
                                        triangle13_6.Left = triangle13_1.Left
                                        Return

                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' With the piece snapped, the neighbour exactly 30 px to its left on the same Top must
            ' pass the d edge check (couleur 1 or 4) to fill row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle13_6.Left - 30 = ctrl2.Left And triangle13_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle13_6.Top = triangle13_1.Top
                                            triangle13_6.Left = triangle13_1.Left
                                            triangle13_6.Enabled = True
                                            Return

                                        End If
                                    End If

                                End If

                            End If


                        Next ctrl2
                    Next d
                Next c
            End If
            ' As in the first arrangement, the piece exactly 53 px above is checked on its b edge,
            ' and chiffre4b is reused for the third row.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle13_6.Top - 53 = ctrl3.Top And triangle13_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle13_6.Top = triangle13_1.Top
                                            triangle13_6.Left = triangle13_1.Left
                                            triangle13_6.Enabled = True
                                            Return

                                        End If
                                    End If

                                End If
                            End If

                        Next ctrl3
                    Next g
                Next f
            End If
            ' The same overlap test against placed even-suffix pieces, now at the snapped position
            ' if the second arrangement docked.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle13_6.Top = ctrl4.Top And triangle13_6.Left = ctrl4.Left And ctrl4.Name <> "triangle13_6" Then
                                    triangle13_6.Enabled = True

                                    triangle13_6.Top = triangle13_1.Top
                                    triangle13_6.Left = triangle13_1.Left
                                    triangle13_6.Enabled = True
                                    Return

                                End If
                            End If
                        End If

                    Next ctrl4
                Next i

            Next h
            ' Window for the second arrangement: row 1 pairs chiffre2g with chiffre1d, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4b with chiffre1h. Signs and
            ' ordering follow the same rules as the first window.
            If trg2 = 1 Then
                Dim C2 As New calculseul
                C2.Show()

                If operation = 1 Then
                    C2.chiffre1.Text = chiffre2g
                    C2.chiffre2.Text = chiffre1d
                    C2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        C2.chiffre1.Text = chiffre2g
                        C2.chiffre2.Text = chiffre1d
                    Else
                        C2.chiffre1.Text = chiffre1d
                        C2.chiffre2.Text = chiffre2g
                    End If
                    C2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        C2.chiffre1.Text = chiffre2g
                        C2.chiffre2.Text = chiffre1d
                    Else
                        C2.chiffre1.Text = chiffre1d
                        C2.chiffre2.Text = chiffre2g
                    End If

                    C2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        C2.chiffre1.Text = chiffre2g
                        C2.chiffre2.Text = chiffre1d
                    Else
                        C2.chiffre1.Text = chiffre1d
                        C2.chiffre2.Text = chiffre2g
                    End If

                    C2.signe1.Text = ":"
                End If

                ' Row 2 is filled only when the left-hand neighbour matched on its d edge.
                If trd2 = 1 Then
                    If operation = 1 Then
                        C2.chiffre3.Text = chiffre3d
                        C2.chiffre4.Text = chiffre1g
                        C2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            C2.chiffre3.Text = chiffre3d
                            C2.chiffre4.Text = chiffre1g
                        Else
                            C2.chiffre3.Text = chiffre1g
                            C2.chiffre4.Text = chiffre3d
                        End If
                        C2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            C2.chiffre3.Text = chiffre3d
                            C2.chiffre4.Text = chiffre1g
                        Else
                            C2.chiffre3.Text = chiffre1g
                            C2.chiffre4.Text = chiffre3d
                        End If

                        C2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            C2.chiffre3.Text = chiffre3d
                            C2.chiffre4.Text = chiffre1g
                        Else
                            C2.chiffre3.Text = chiffre1g
                            C2.chiffre4.Text = chiffre3d
                        End If

                        C2.signe2.Text = ":"
                    End If

                End If
                ' Row 3 is filled only when the piece above matched on its b edge.
                If trh2 = 1 Then
                    If operation = 1 Then
                        C2.chiffre5.Text = chiffre4b
                        C2.chiffre6.Text = chiffre1h
                        C2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            C2.chiffre5.Text = chiffre4b
                            C2.chiffre6.Text = chiffre1h
                        Else
                            C2.chiffre5.Text = chiffre1h
                            C2.chiffre6.Text = chiffre4b
                        End If

                        C2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            C2.chiffre5.Text = chiffre4b
                            C2.chiffre6.Text = chiffre1h
                        Else
                            C2.chiffre5.Text = chiffre1h
                            C2.chiffre6.Text = chiffre4b
                        End If

                        C2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            C2.chiffre5.Text = chiffre4b
                            C2.chiffre6.Text = chiffre1h
                        Else
                            C2.chiffre5.Text = chiffre1h
                            C2.chiffre6.Text = chiffre4b
                        End If

                        C2.signe3.Text = ":"
                    End If

                End If
                ' Missing rows and the total are blanked exactly as in the first window.
                If trd2 = 0 Then
                    C2.chiffre3.Text = "/"
                    C2.chiffre4.Text = "/"
                    C2.resultat2.Text = "/"
                    C2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    C2.chiffre5.Text = "/"
                    C2.chiffre6.Text = "/"
                    C2.resultat3.Text = "/"
                    C2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    C2.total.Text = "/"
                    C2.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule as the first window and cover only
                ' the rows that were found.
                If chiffremultiple = 1 Then
                    C2.m1.Text = nombrechiffre & " x"
                    C2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        C2.m3.Text = nombrechiffre & " x"
                        C2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        C2.m5.Text = nombrechiffre & " x"
                        C2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' The third arrangement runs only when neither side arrangement docked. The found piece is
        ' above, so this piece snaps 53 px below it at the same Left, and the found piece's b edge
        ' is checked.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle13_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The tolerance applies to Top − found Top − 53 and to the Left
                                ' difference. Example: a found Top of 100 and a drop Top of 150
                                ' give −3, inside ±10, and the piece snaps to Top 153.
                                If triangle13_6.Top - ctrl.Top - 53 <= 10 And triangle13_6.Top - ctrl.Top - 53 >= -10 And triangle13_6.Left - ctrl.Left <= 10 And triangle13_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()

                                        chiffre2b = chiffreb
                                        triangle13_6.Top = ctrl.Top + 53
                                        triangle13_6.Left = ctrl.Left
                                        triangle13_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle13_6.Top = triangle13_1.Top
                                        triangle13_6.Left = triangle13_1.Left
                                        Return

                                    End If
                                End If


                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' The neighbours here are the pieces exactly 30 px to each side on the same Top. The
            ' left one is checked on its d edge for row 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle13_6.Left - 30 = ctrl2.Left And triangle13_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle13_6.Top = triangle13_1.Top
                                            triangle13_6.Left = triangle13_1.Left
                                            triangle13_6.Enabled = True
                                            Return

                                        End If
                                    End If

                                End If

                            End If


                        Next ctrl2
                    Next d
                Next c
            End If
            ' Row 3 here comes from the right-hand neighbour's g edge, where the other two
            ' arrangements use the piece above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle13_6.Left + 30 = ctrl3.Left And triangle13_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle13_6.Top = triangle13_1.Top
                                            triangle13_6.Left = triangle13_1.Left
                                            triangle13_6.Enabled = True
                                            Return

                                        End If
                                    End If

                                End If
                            End If

                        Next ctrl3
                    Next g
                Next f
            End If
            ' The same overlap test at the snapped position before the window opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle13_6.Top = ctrl4.Top And triangle13_6.Left = ctrl4.Left And ctrl4.Name <> "triangle13_6" Then
                                    triangle13_6.Enabled = True

                                    triangle13_6.Top = triangle13_1.Top
                                    triangle13_6.Left = triangle13_1.Left
                                    triangle13_6.Enabled = True
                                    Return

                                End If
                            End If
                        End If

                    Next ctrl4
                Next i

            Next h
            ' Window for the third arrangement: row 1 pairs chiffre2b with chiffre1h, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim C3 As New calculseul
                C3.Show()

                If operation = 1 Then
                    C3.chiffre1.Text = chiffre2b
                    C3.chiffre2.Text = chiffre1h
                    C3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        C3.chiffre1.Text = chiffre2b
                        C3.chiffre2.Text = chiffre1h
                    Else
                        C3.chiffre1.Text = chiffre1h
                        C3.chiffre2.Text = chiffre2b
                    End If
                    C3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        C3.chiffre1.Text = chiffre2b
                        C3.chiffre2.Text = chiffre1h
                    Else
                        C3.chiffre1.Text = chiffre1h
                        C3.chiffre2.Text = chiffre2b
                    End If

                    C3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        C3.chiffre1.Text = chiffre2b
                        C3.chiffre2.Text = chiffre1h
                    Else
                        C3.chiffre1.Text = chiffre1h
                        C3.chiffre2.Text = chiffre2b
                    End If

                    C3.signe1.Text = ":"
                End If

                ' Row 2 is filled only when the left-hand neighbour matched on its d edge.
                If trd3 = 1 Then
                    If operation = 1 Then
                        C3.chiffre3.Text = chiffre3d
                        C3.chiffre4.Text = chiffre1g
                        C3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            C3.chiffre3.Text = chiffre3d
                            C3.chiffre4.Text = chiffre1g
                        Else
                            C3.chiffre3.Text = chiffre1g
                            C3.chiffre4.Text = chiffre3d
                        End If
                        C3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            C3.chiffre3.Text = chiffre3d
                            C3.chiffre4.Text = chiffre1g
                        Else
                            C3.chiffre3.Text = chiffre1g
                            C3.chiffre4.Text = chiffre3d
                        End If

                        C3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            C3.chiffre3.Text = chiffre3d
                            C3.chiffre4.Text = chiffre1g
                        Else
                            C3.chiffre3.Text = chiffre1g
                            C3.chiffre4.Text = chiffre3d
                        End If

                        C3.signe2.Text = ":"
                    End If

                End If
                ' Row 3 is filled only when the right-hand neighbour matched on its g edge.
                If trh3 = 1 Then
                    If operation = 1 Then
                        C3.chiffre5.Text = chiffre4g
                        C3.chiffre6.Text = chiffre1d
                        C3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            C3.chiffre5.Text = chiffre4g
                            C3.chiffre6.Text = chiffre1d
                        Else
                            C3.chiffre5.Text = chiffre1d
                            C3.chiffre6.Text = chiffre4g
                        End If

                        C3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
                        If mul = 1 Then
                            C3.chiffre5.Text = chiffre4g
                            C3.chiffre6.Text = chiffre1d
                        Else
                            C3.chiffre5.Text = chiffre1d
                            C3.chiffre6.Text = chiffre4g
                        End If

                        C3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            C3.chiffre5.Text = chiffre4g
                            C3.chiffre6.Text = chiffre1d
                        Else
                            C3.chiffre5.Text = chiffre1d
                            C3.chiffre6.Text = chiffre4g
                        End If

                        C3.signe3.Text = ":"
                    End If

                End If
                ' Missing rows and the total are blanked as in the other two windows.
                If trd3 = 0 Then
                    C3.chiffre3.Text = "/"
                    C3.chiffre4.Text = "/"
                    C3.resultat2.Text = "/"
                    C3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    C3.chiffre5.Text = "/"
                    C3.chiffre6.Text = "/"
                    C3.resultat3.Text = "/"
                    C3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    C3.total.Text = "/"
                    C3.total.Enabled = False
                End If

                ' These labels follow the same nombrechiffre rule as the other windows.
                If chiffremultiple = 1 Then
                    C3.m1.Text = nombrechiffre & " x"
                    C3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        C3.m3.Text = nombrechiffre & " x"
                        C3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        C3.m5.Text = nombrechiffre & " x"
                        C3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' No arrangement docked, so the piece goes back to triangle13_1's position. Enabled is not
        ' touched here because nothing on this path disabled the piece.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle13_6.Top = triangle13_1.Top
            triangle13_6.Left = triangle13_1.Left
        End If
        ' At most one of the three flags can be 1, since each later arrangement runs only after
        ' the earlier ones failed. A successful drop therefore adds exactly 1 to compteurtriangle,
        ' which is then shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
    End Sub

End Class
