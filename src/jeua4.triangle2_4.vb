' Handles the release of the draggable tile triangle2_4 on Panel1. It tries to snap the tile
' against a tile that is already placed, then checks the colour codes of the touching edges, and
' on success opens a new calculseul window filled with one to three arithmetic pairs built from
' the edge values. It relies on many variables declared outside this handler: the trg/trd/trh
' flags, the chiffre values, the couleur1/couleur and chiffre keys, operation and
' compteurtriangle. The order of calls matters: couleur1 is set before couleur_triangle is called
' and couleur is read afterwards, and chiffre is set before chiffrage, after which chiffreg,
' chiffred or chiffreb is read. A rejected drop moves the tile back to triangle2_1's position,
' while an accepted drop disables it and increments the placement counter.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs three snap attempts in a fixed priority. The first puts the tile 30 px to the right of
    ''' an anchor, the second puts it 30 px to the left, and the third puts it 53 px below. The
    ''' second attempt runs only if the first found no anchor, and the third only if neither earlier
    ''' attempt did, so at most one attempt produces a calculseul window. A mouse button other than
    ''' 1 or 2 still runs the placement logic, because only the right button exits early.
    ''' </summary>
    Private Sub triangle2_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle2_4.MouseUpEvent
        ' Only the attempt that snaps creates and shows an instance, so prs stays Nothing on every
        ' rejected drop.
        Dim prs As calculseul
        ' The right button swaps this tile for triangle2_5; the rest of the handler does not run
        ' against triangle2_4.
        If e.button = 2 Then
            triangle2_4.Visible = False
            triangle2_5.Visible = True
            triangle2_5.BringToFront()
            Exit Sub
        End If
        ' Clearing _mouseDown here ends the drag state for the left button only; the placement
        ' checks below run whatever happens in this branch.
        If e.button = 1 Then ' clic gauche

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
        ' These are triangle2_4's own edge values; each row of the calculseul window pairs one of
        ' them with the value read from the matching edge of a neighbour.
        chiffre1g = 2
        chiffre1d = 8
        chiffre1h = 5
        ' Builds each candidate name from 61 numbers and the suffixes 1, 3 and 5, and compares it
        ' with every control in Panel1. Because the suffixes are odd, triangle2_4 (suffix 4) can
        ' never be chosen as its own anchor in this scan.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' For example, a = 12 and b = 3 give "triangle12_3".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled tiles act as anchors, since placed tiles are disabled, and
                        ' only while triangle2_4 sits higher than socle1.Top minus one tile
                        ' height. A drop at or below that line finds no anchor and falls through
                        ' to the reset near the end.
                        If ctrl.Enabled = False And triangle2_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the 8-letter prefix "triangle". For
                            ' example, "triangle12_3" gives "12_3", and the key becomes
                            ' "coul12_3d"; the length of 12 just takes the rest of the string.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' Accepts a drop within 10 px on both axes of the spot 30 px right of
                            ' the anchor. For example, with the anchor at Left 100, Top 200 and
                            ' the tile at Left 135, Top 195, the differences are 5 and -5, so the
                            ' tile snaps to Left 130, Top 200.
                            If triangle2_4.Top - ctrl.Top <= 10 And triangle2_4.Top - ctrl.Top >= -10 And triangle2_4.Left - (ctrl.Left + 30) <= 10 And triangle2_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this anchor edge, only colour codes 2 and 4 are accepted;
                                ' code 4 is also accepted by the other two edge checks below.
                                If couleur = 2 Or couleur = 4 Then
                                    ' The same key now selects the edge value, which chiffrage
                                    ' leaves in chiffred for this edge letter.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping to the exact spot is required because the neighbour
                                    ' and overlap checks below compare positions with strict
                                    ' equality.
                                    triangle2_4.Top = ctrl.Top
                                    triangle2_4.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed. The scan does not
                                    ' stop after a match, so another anchor within 10 px of the
                                    ' new position can snap it again and overwrite chiffre2d.
                                    triangle2_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch on the anchor cancels the whole drop: the
                                    ' tile goes to triangle2_1's position and no window opens.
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

        ' The second neighbour is checked only after an anchor has snapped, using the exact spot
        ' 30 px to the right of the snapped tile and the same Top, with no tolerance.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour is read through its "g" edge key, because its left
                                ' side touches this tile's right side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle2_4.Left + 30 = ctrl2.Left And triangle2_4.Top = ctrl2.Top Then
                                    ' Codes 3 and 4 pass. A mismatch moves the tile back and
                                    ' re-enables it so it can be dragged again, which undoes the
                                    ' snap made by the first scan.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' Stored for the second row of the window, where it is
                                        ' paired with chiffre1d.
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

        ' The third neighbour must sit exactly 53 px above the snapped tile, at the same Left, and
        ' is read through its "b" edge key.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                If triangle2_4.Top - 53 = ctrl3.Top And triangle2_4.Left = ctrl3.Left Then
                                    ' Codes 1 and 4 pass for this edge.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        ' Stored for the third row, where it is paired with
                                        ' chiffre1h.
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

        '------------------------------------------------------
        For h = 1 To 61
            ' Uses the even suffixes 2, 4 and 6, which the anchor scans never visit, to reject a
            ' drop onto a spot an even-suffix tile already occupies exactly. The name guard is
            ' needed because triangle2_4 itself may be disabled by now. This check runs whether or
            ' not an anchor was found.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle2_4.Top = ctrl4.Top And triangle2_4.Left = ctrl4.Left And ctrl4.Name <> "triangle2_4" Then
                                triangle2_4.Enabled = True
                                ' Exiting here also skips the window and the counter update, even
                                ' though trg1 may already be 1.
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
        ' Fills row 1 from the anchor, and rows 2 and 3 only if their flags were set above.
        If trg1 = 1 Then
            ' A new calculseul instance is created and shown on each accepted drop, before its
            ' fields are filled.
            prs = New calculseul
            prs.Show()
            ' operation picks the sign and the operand order; any value other than 1 to 4 leaves
            ' row 1's text as the window set it.
            If operation = 1 Then
                prs.chiffre1.Text = chiffre2d
                prs.chiffre2.Text = chiffre1g
                prs.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. For example, chiffre2d = 1 and
                ' chiffre1g = 2 give "2 - 1". When the values are equal, the Else branch puts the
                ' tile's own value first.
                If chiffre2d > chiffre1g Then
                    prs.chiffre1.Text = chiffre2d
                    prs.chiffre2.Text = chiffre1g
                Else
                    prs.chiffre1.Text = chiffre1g
                    prs.chiffre2.Text = chiffre2d
                End If
                prs.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd() + 1) is 1 or 2; for example, Rnd = 0.73 gives Int(2.46) = 2, which puts
                ' the tile's own value first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    prs.chiffre1.Text = chiffre2d
                    prs.chiffre2.Text = chiffre1g
                Else
                    prs.chiffre1.Text = chiffre1g
                    prs.chiffre2.Text = chiffre2d
                End If
                prs.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    prs.chiffre1.Text = chiffre2d
                    prs.chiffre2.Text = chiffre1g
                Else
                    prs.chiffre1.Text = chiffre1g
                    prs.chiffre2.Text = chiffre2d
                End If
                prs.signe1.Text = ":"
            End If

            ' Row 2 uses the same four operation rules, pairing the right-hand neighbour's value
            ' with chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    prs.chiffre3.Text = chiffre3g
                    prs.chiffre4.Text = chiffre1d
                    prs.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        prs.chiffre3.Text = chiffre3g
                        prs.chiffre4.Text = chiffre1d
                    Else
                        prs.chiffre3.Text = chiffre1d
                        prs.chiffre4.Text = chiffre3g
                    End If
                    prs.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        prs.chiffre3.Text = chiffre3g
                        prs.chiffre4.Text = chiffre1d
                    Else
                        prs.chiffre3.Text = chiffre1d
                        prs.chiffre4.Text = chiffre3g
                    End If
                    prs.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        prs.chiffre3.Text = chiffre3g
                        prs.chiffre4.Text = chiffre1d
                    Else
                        prs.chiffre3.Text = chiffre1d
                        prs.chiffre4.Text = chiffre3g
                    End If
                    prs.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbour's value with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    prs.chiffre5.Text = chiffre4b
                    prs.chiffre6.Text = chiffre1h
                    prs.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        prs.chiffre5.Text = chiffre4b
                        prs.chiffre6.Text = chiffre1h
                    Else
                        prs.chiffre5.Text = chiffre1h
                        prs.chiffre6.Text = chiffre4b
                    End If
                    prs.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        prs.chiffre5.Text = chiffre4b
                        prs.chiffre6.Text = chiffre1h
                    Else
                        prs.chiffre5.Text = chiffre1h
                        prs.chiffre6.Text = chiffre4b
                    End If
                    prs.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        prs.chiffre5.Text = chiffre4b
                        prs.chiffre6.Text = chiffre1h
                    Else
                        prs.chiffre5.Text = chiffre1h
                        prs.chiffre6.Text = chiffre4b
                    End If
                    prs.signe3.Text = ":"
                End If
            End If
            ' Rows with no neighbour show "/" and get a disabled result box, so only the filled
            ' rows take an answer.
            If trd1 = 0 Then
                prs.chiffre3.Text = "/"
                prs.chiffre4.Text = "/"
                prs.resultat2.Text = "/"
                prs.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                prs.chiffre5.Text = "/"
                prs.chiffre6.Text = "/"
                prs.resultat3.Text = "/"
                prs.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing; a single filled
            ' extra row leaves it enabled.
            If trd1 = 0 And trh1 = 0 Then
                prs.total.Text = "/"
                prs.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of a filled row gets the nombrechiffre
            ' prefix; rows 2 and 3 follow their own flags.
            If chiffremultiple = 1 Then
                prs.m1.Text = nombrechiffre & " x"
                prs.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    prs.m3.Text = nombrechiffre & " x"
                    prs.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    prs.m5.Text = nombrechiffre & " x"
                    prs.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If
        ' The second attempt runs only when no anchor snapped on the left, and looks for an anchor
        ' to the right of triangle2_4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle2_4.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor is read through its "g" edge key, because the tile
                                ' touches its left side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' The tolerance window is centred 30 px left of the anchor. For
                                ' example, with the anchor at Left 200 and the tile at Left 176,
                                ' 176 - 170 = 6, so the tile snaps to Left 170.
                                If triangle2_4.Top - ctrl.Top <= 10 And triangle2_4.Top - ctrl.Top >= -10 And triangle2_4.Left - (ctrl.Left - 30) <= 10 And triangle2_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Codes 3 and 4 pass here, the same rule as the "g" edge check
                                    ' in the first attempt.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' This value is paired with chiffre1d in row 1.
                                        chiffre2g = chiffreg
                                        triangle2_4.Top = ctrl.Top
                                        triangle2_4.Left = ctrl.Left - 30
                                        triangle2_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not read in this
                                        ' handler.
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
            ' The second neighbour must sit exactly 30 px to the left and is read through its "d"
            ' edge key, where codes 2 and 4 pass.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle2_4.Left - 30 = ctrl2.Left And triangle2_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            ' Paired with chiffre1g in row 2.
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
            ' The above-neighbour check is the same as in the first attempt; it writes chiffre4b
            ' and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle2_4.Top - 53 = ctrl3.Top And triangle2_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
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
            ' Repeats the exact-overlap rejection for this attempt; it runs even when trg2 is 0,
            ' before the final fallback.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle2_4.Top = ctrl4.Top And triangle2_4.Left = ctrl4.Left And ctrl4.Name <> "triangle2_4" Then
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
            ' Row 1 pairs the right-hand anchor's "g" value with chiffre1d, and row 2 pairs the
            ' left neighbour's value with chiffre1g.
            If trg2 = 1 Then
                prs = New calculseul
                prs.Show()
                If operation = 1 Then
                    prs.chiffre1.Text = chiffre2g
                    prs.chiffre2.Text = chiffre1d
                    prs.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        prs.chiffre1.Text = chiffre2g
                        prs.chiffre2.Text = chiffre1d
                    Else
                        prs.chiffre1.Text = chiffre1d
                        prs.chiffre2.Text = chiffre2g
                    End If
                    prs.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        prs.chiffre1.Text = chiffre2g
                        prs.chiffre2.Text = chiffre1d
                    Else
                        prs.chiffre1.Text = chiffre1d
                        prs.chiffre2.Text = chiffre2g
                    End If
                    prs.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        prs.chiffre1.Text = chiffre2g
                        prs.chiffre2.Text = chiffre1d
                    Else
                        prs.chiffre1.Text = chiffre1d
                        prs.chiffre2.Text = chiffre2g
                    End If
                    prs.signe1.Text = ":"
                End If

                ' Row 2 follows the same sign and ordering rules as row 1.
                If trd2 = 1 Then
                    If operation = 1 Then
                        prs.chiffre3.Text = chiffre3d
                        prs.chiffre4.Text = chiffre1g
                        prs.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            prs.chiffre3.Text = chiffre3d
                            prs.chiffre4.Text = chiffre1g
                        Else
                            prs.chiffre3.Text = chiffre1g
                            prs.chiffre4.Text = chiffre3d
                        End If
                        prs.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            prs.chiffre3.Text = chiffre3d
                            prs.chiffre4.Text = chiffre1g
                        Else
                            prs.chiffre3.Text = chiffre1g
                            prs.chiffre4.Text = chiffre3d
                        End If
                        prs.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            prs.chiffre3.Text = chiffre3d
                            prs.chiffre4.Text = chiffre1g
                        Else
                            prs.chiffre3.Text = chiffre1g
                            prs.chiffre4.Text = chiffre3d
                        End If
                        prs.signe2.Text = ":"
                    End If
                End If
                ' Row 3 again pairs chiffre4b with chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        prs.chiffre5.Text = chiffre4b
                        prs.chiffre6.Text = chiffre1h
                        prs.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            prs.chiffre5.Text = chiffre4b
                            prs.chiffre6.Text = chiffre1h
                        Else
                            prs.chiffre5.Text = chiffre1h
                            prs.chiffre6.Text = chiffre4b
                        End If
                        prs.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            prs.chiffre5.Text = chiffre4b
                            prs.chiffre6.Text = chiffre1h
                        Else
                            prs.chiffre5.Text = chiffre1h
                            prs.chiffre6.Text = chiffre4b
                        End If
                        prs.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            prs.chiffre5.Text = chiffre4b
                            prs.chiffre6.Text = chiffre1h
                        Else
                            prs.chiffre5.Text = chiffre1h
                            prs.chiffre6.Text = chiffre4b
                        End If
                        prs.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked and disabled the same way as in the first attempt.
                If trd2 = 0 Then
                    prs.chiffre3.Text = "/"
                    prs.chiffre4.Text = "/"
                    prs.resultat2.Text = "/"
                    prs.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    prs.chiffre5.Text = "/"
                    prs.chiffre6.Text = "/"
                    prs.resultat3.Text = "/"
                    prs.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    prs.total.Text = "/"
                    prs.total.Enabled = False
                End If
                ' The labels are prefixed only for rows that were filled.
                If chiffremultiple = 1 Then
                    prs.m1.Text = nombrechiffre & " x"
                    prs.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        prs.m3.Text = nombrechiffre & " x"
                        prs.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        prs.m5.Text = nombrechiffre & " x"
                        prs.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        ' The third attempt runs only when neither side anchor snapped, and looks for an anchor
        ' directly above through its "b" edge key.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle2_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' Expects the tile to sit about 53 px below the anchor. For
                                ' example, with the anchor at Top 100 and the tile at Top 150, 150
                                ' - 100 - 53 = -3, which is inside the ±10 window, so the tile
                                ' snaps to Top 153.
                                If triangle2_4.Top - ctrl.Top - 53 <= 10 And triangle2_4.Top - ctrl.Top - 53 >= -10 And triangle2_4.Left - ctrl.Left <= 10 And triangle2_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb

                                        ' After snapping to the anchor's Left and to Top + 53, the
                                        ' side checks below can compare positions exactly.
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
            ' In this attempt, the left neighbour at Left - 30 supplies row 2 through its "d"
            ' edge.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle2_4.Left - 30 = ctrl2.Left And triangle2_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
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
            ' The right neighbour at Left + 30 supplies row 3 through its "g" edge, where codes 3
            ' and 4 pass.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle2_4.Left + 30 = ctrl3.Left And triangle2_4.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            ' Paired with chiffre1d in row 3.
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
            ' Same exact-overlap rejection, run even when trg3 is 0.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle2_4.Top = ctrl4.Top And triangle2_4.Left = ctrl4.Left And ctrl4.Name <> "triangle2_4" Then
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
            ' In this attempt row 1 pairs the upper anchor's "b" value with chiffre1h, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                prs = New calculseul
                prs.Show()
                If operation = 1 Then
                    prs.chiffre1.Text = chiffre2b
                    prs.chiffre2.Text = chiffre1h
                    prs.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        prs.chiffre1.Text = chiffre2b
                        prs.chiffre2.Text = chiffre1h
                    Else
                        prs.chiffre1.Text = chiffre1h
                        prs.chiffre2.Text = chiffre2b
                    End If
                    prs.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        prs.chiffre1.Text = chiffre2b
                        prs.chiffre2.Text = chiffre1h
                    Else
                        prs.chiffre1.Text = chiffre1h
                        prs.chiffre2.Text = chiffre2b
                    End If
                    prs.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        prs.chiffre1.Text = chiffre2b
                        prs.chiffre2.Text = chiffre1h
                    Else
                        prs.chiffre1.Text = chiffre1h
                        prs.chiffre2.Text = chiffre2b
                    End If
                    prs.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        prs.chiffre3.Text = chiffre3d
                        prs.chiffre4.Text = chiffre1g
                        prs.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            prs.chiffre3.Text = chiffre3d
                            prs.chiffre4.Text = chiffre1g
                        Else
                            prs.chiffre3.Text = chiffre1g
                            prs.chiffre4.Text = chiffre3d
                        End If
                        prs.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            prs.chiffre3.Text = chiffre3d
                            prs.chiffre4.Text = chiffre1g
                        Else
                            prs.chiffre3.Text = chiffre1g
                            prs.chiffre4.Text = chiffre3d
                        End If
                        prs.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            prs.chiffre3.Text = chiffre3d
                            prs.chiffre4.Text = chiffre1g
                        Else
                            prs.chiffre3.Text = chiffre1g
                            prs.chiffre4.Text = chiffre3d
                        End If
                        prs.signe2.Text = ":"
                    End If
                End If
                ' Row 3 applies the usual ordering to chiffre4g and chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        prs.chiffre5.Text = chiffre4g
                        prs.chiffre6.Text = chiffre1d
                        prs.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            prs.chiffre5.Text = chiffre4g
                            prs.chiffre6.Text = chiffre1d
                        Else
                            prs.chiffre5.Text = chiffre1d
                            prs.chiffre6.Text = chiffre4g
                        End If
                        prs.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            prs.chiffre5.Text = chiffre4g
                            prs.chiffre6.Text = chiffre1d
                        Else
                            prs.chiffre5.Text = chiffre1d
                            prs.chiffre6.Text = chiffre4g
                        End If
                        prs.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            prs.chiffre5.Text = chiffre4g
                            prs.chiffre6.Text = chiffre1d
                        Else
                            prs.chiffre5.Text = chiffre1d
                            prs.chiffre6.Text = chiffre4g
                        End If
                        prs.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked exactly as in the other attempts.
                If trd3 = 0 Then
                    prs.chiffre3.Text = "/"
                    prs.chiffre4.Text = "/"
                    prs.resultat2.Text = "/"
                    prs.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    prs.chiffre5.Text = "/"
                    prs.chiffre6.Text = "/"
                    prs.resultat3.Text = "/"
                    prs.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    prs.total.Text = "/"
                    prs.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    prs.m1.Text = nombrechiffre & " x"
                    prs.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        prs.m3.Text = nombrechiffre & " x"
                        prs.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        prs.m5.Text = nombrechiffre & " x"
                        prs.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If

        ' No attempt found an anchor, for example after a drop below the socle line or away from
        ' every placed tile, so the tile returns to triangle2_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle2_4.Top = triangle2_1.Top
            triangle2_4.Left = triangle2_1.Left
        End If
        ' The counter rises only when a drop reaches this point with an anchor; every rejection
        ' path before it exits without counting.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
