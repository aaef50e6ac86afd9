' Handles the release of the draggable piece triangle22_2 on Panel1. A right release swaps it for
' triangle22_3; any other release tries to dock it against pieces already fixed, which are the
' disabled controls. Three layouts are tried in turn: to the right of a fixed piece, to its left,
' then below it. The first layout that snaps fixes the piece and probes two further neighbours;
' each probe writes couleur1 or chiffre, calls couleur_triangle or chiffrage, then reads couleur
' or chiffred/chiffreg/chiffreb, so that order matters. A wrong colour or an overlap sends the
' piece back to triangle22_1's spot, while a dock opens a calculseul window and bumps the counter.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle22_2. Its results go to shared fields, to the
    ''' piece's position and Enabled state, to a new calculseul window and to compteur. Every Exit
    ''' Sub in it happens before a window is opened and before the counter changes, so a rejected
    ''' drop leaves no trace beyond the moved piece.
    ''' </summary>
    Private Sub triangle22_2_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle22_2.MouseUpEvent
        ' The right button hides this piece and shows triangle22_3 in its place. The checks below do
        ' not run for triangle22_2 after a right release.
        If e.button = 2 Then
            triangle22_2.Visible = False
            triangle22_3.Visible = True
            ' BringToFront raises triangle22_3 above the other controls of its parent, so the
            ' swapped-in piece is not drawn under pieces already on the board.
            triangle22_3.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. A release of a button that is neither left nor
        ' right still runs every placement check below, with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags describe what this release achieved. trg1, trg2 and trg3 mark which of
        ' the three layouts snapped, and the matching trd and trh flags mark the two extra
        ' neighbours found for that layout. They must start at 0 because the layout branches, the
        ' window filling and the counter test at the end all read them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the numbers on this piece's own three sides. Each is later paired with the
        ' facing side of a neighbour: chiffre1g with a neighbour's d side, chiffre1d with a
        ' neighbour's g side and chiffre1h with a neighbour's b side. The same pairing holds in
        ' all three layouts.
        chiffre1g = 6
        chiffre1d = 2
        chiffre1h = 5

        'triangle du haut, à gauche du nombre calcul
        For a = 1 To 61
            ' Anchor candidates are only the controls named triangle<a>_<b> with a from 1 to 61
            ' and b odd (1, 3 or 5). That leaves triangle22_2 itself out, since its suffix is
            ' even.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' Each name is looked up by scanning all of Panel1.Controls, so one full pass does
                ' 183 such scans. A name with no matching control is skipped without error.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count, that is pieces already fixed on the board.
                        ' The drop must also be higher than socle1's top by more than the height
                        ' of triangle1_1. A drop at or below that line never snaps in any layout
                        ' and ends at the reset near the end.
                        If ctrl.Enabled = False And triangle22_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle7_3 gives coul7_3d. The final letter selects which side of
                            ' the anchor is read. couleur_triangle runs for every fixed anchor,
                            ' even one far from the drop, but couleur is only used once the
                            ' proximity test passes.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This is a snap window of plus or minus 10 pixels around the spot
                            ' just right of the anchor, at anchor.Left + 30 and the same Top.
                            ' Example: an anchor at Left 100, Top 200 and a drop at Left 135, Top
                            ' 195 give offsets 5 and -5. Both are in range, so the piece is
                            ' snapped to Left 130, Top 200.
                            If triangle22_2.Top - ctrl.Top <= 10 And triangle22_2.Top - ctrl.Top >= -10 And triangle22_2.Left - (ctrl.Left + 30) <= 10 And triangle22_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's d side is accepted when couleur is 1 or 4. The
                                ' value 4 is accepted by the d, g and b checks alike in this
                                ' handler, and any other value rejects the drop.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from chiffre, and the number for a d side is
                                    ' read from chiffred right after the call. It is kept in
                                    ' chiffre2d because the window code further down needs it
                                    ' after later chiffrage calls.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping puts the piece exactly on the grid. The neighbour
                                    ' probes below rely on this, because they compare positions
                                    ' with = rather than with a tolerance. Disabling the piece
                                    ' gives it the same fixed state that the anchor scans look
                                    ' for.
                                    triangle22_2.Top = ctrl.Top
                                    triangle22_2.Left = ctrl.Left + 30
                                    triangle22_2.Enabled = False
                                    ' trg1 enables the neighbour probes and the window for this
                                    ' layout, and it skips the other two layouts. The scan itself
                                    ' keeps running over the remaining names after a snap.
                                    trg1 = 1

                                Else
                                    ' The piece is close enough but the colour is wrong. It
                                    ' returns to triangle22_1's position and the handler leaves
                                    ' before any window or counter change.
                                    triangle22_2.Top = triangle22_1.Top
                                    triangle22_2.Left = triangle22_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next b
        Next a
        ' Right-neighbour probe. A fixed piece must sit exactly 30 pixels further right on the
        ' same Top, for example at Left 160 when this piece snapped to Left 130.
        If trg1 = 1 Then
            'triangle du haut, à droite du nombre calcul
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The neighbour's g side must show couleur 3 or 4. Its number goes
                                ' to chiffre3g and is paired with chiffre1d in the second row of
                                ' the window.
                                If triangle22_2.Left + 30 = ctrl2.Left And triangle22_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' A neighbour in the exact spot with the wrong colour
                                        ' undoes the snap. The piece goes back to triangle22_1's
                                        ' spot and is enabled again so it can be dragged once
                                        ' more.
                                        triangle22_2.Top = triangle22_1.Top
                                        triangle22_2.Left = triangle22_1.Left

                                        triangle22_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next d
            Next c
        End If
        ' Upper-neighbour probe. A fixed piece must sit exactly 53 pixels higher at the same Left,
        ' for example Top 147 when this piece is at Top 200.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' The grid step is 53 pixels vertically and 30 horizontally,
                                ' matching the offsets the snap tests use.
                                If triangle22_2.Top - 53 = ctrl3.Top And triangle22_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' The b-side number found here is paired with chiffre1h in
                                        ' the third row of the window.
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle22_2.Top = triangle22_1.Top
                                        triangle22_2.Left = triangle22_1.Left

                                        triangle22_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next g
            Next f
        End If
        ' Overlap guard. The even suffixes 2, 4 and 6 are the other pieces of this kind, and a
        ' fixed one at exactly the same Top and Left means the spot is taken. The guard runs
        ' whether or not the piece snapped, and before the window can open.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle22_2 is itself in the even
                            ' list. Once snapped, it is disabled and sits at its own position, so
                            ' without this test it would always match itself.
                            If triangle22_2.Top = ctrl4.Top And triangle22_2.Left = ctrl4.Left And ctrl4.Name <> "triangle22_2" Then
                                'remise à sa place du premier triangle
                                triangle22_2.Enabled = True
                                triangle22_2.Top = triangle22_1.Top
                                triangle22_2.Left = triangle22_1.Left
                                triangle22_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next i
        Next h
        ' One calculseul window is created per successful drop and shown before its fields are
        ' filled. chiffre1, chiffre2 and signe1 hold the pair from the snap anchor, while rows 2
        ' and 3 are filled only when the matching neighbour was found.
        If trg1 = 1 Then
            'lancement du calcul
            Dim fenetreCalcul As New calculseul()
            fenetreCalcul.Show()
            ' operation chooses the sign: 1 gives +, 2 gives -, 3 gives x and 4 gives :. Any other
            ' value leaves chiffre1, chiffre2 and signe1 as the window created them. For + the
            ' anchor's number is placed first.
            If operation = 1 Then
                fenetreCalcul.chiffre1.Text = chiffre2d
                fenetreCalcul.chiffre2.Text = chiffre1g
                fenetreCalcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The greater number goes first. Example: an anchor number of 3 against this
                ' piece's 6 gives 6 - 3. On a tie, the piece's own number goes first.
                If chiffre2d > chiffre1g Then
                    fenetreCalcul.chiffre1.Text = chiffre2d
                    fenetreCalcul.chiffre2.Text = chiffre1g

                Else
                    fenetreCalcul.chiffre1.Text = chiffre1g
                    fenetreCalcul.chiffre2.Text = chiffre2d

                End If
                fenetreCalcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer, and Int(2 * Rnd() + 1) yields 1 or 2 because
                ' Rnd stays below 1. The two factors of a product therefore appear in either
                ' order.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    fenetreCalcul.chiffre1.Text = chiffre2d
                    fenetreCalcul.chiffre2.Text = chiffre1g
                Else
                    fenetreCalcul.chiffre1.Text = chiffre1g
                    fenetreCalcul.chiffre2.Text = chiffre2d
                End If
                fenetreCalcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    fenetreCalcul.chiffre1.Text = chiffre2d
                    fenetreCalcul.chiffre2.Text = chiffre1g

                Else
                    fenetreCalcul.chiffre1.Text = chiffre1g
                    fenetreCalcul.chiffre2.Text = chiffre2d
                End If
                fenetreCalcul.signe1.Text = ":"
            End If

            ' Second row: the right neighbour's g number against chiffre1d, under the same
            ' operation rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    fenetreCalcul.chiffre3.Text = chiffre3g
                    fenetreCalcul.chiffre4.Text = chiffre1d
                    fenetreCalcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        fenetreCalcul.chiffre3.Text = chiffre3g
                        fenetreCalcul.chiffre4.Text = chiffre1d

                    Else
                        fenetreCalcul.chiffre3.Text = chiffre1d
                        fenetreCalcul.chiffre4.Text = chiffre3g
                    End If
                    fenetreCalcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetreCalcul.chiffre3.Text = chiffre3g
                        fenetreCalcul.chiffre4.Text = chiffre1d
                    Else
                        fenetreCalcul.chiffre3.Text = chiffre1d
                        fenetreCalcul.chiffre4.Text = chiffre3g
                    End If
                    fenetreCalcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        fenetreCalcul.chiffre3.Text = chiffre3g
                        fenetreCalcul.chiffre4.Text = chiffre1d

                    Else
                        fenetreCalcul.chiffre3.Text = chiffre1d
                        fenetreCalcul.chiffre4.Text = chiffre3g
                    End If
                    fenetreCalcul.signe2.Text = ":"
                End If
            End If
            ' Third row: the upper neighbour's b number against chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    fenetreCalcul.chiffre5.Text = chiffre4b
                    fenetreCalcul.chiffre6.Text = chiffre1h
                    fenetreCalcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        fenetreCalcul.chiffre5.Text = chiffre4b
                        fenetreCalcul.chiffre6.Text = chiffre1h

                    Else
                        fenetreCalcul.chiffre5.Text = chiffre1h
                        fenetreCalcul.chiffre6.Text = chiffre4b
                    End If
                    fenetreCalcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetreCalcul.chiffre5.Text = chiffre4b
                        fenetreCalcul.chiffre6.Text = chiffre1h
                    Else
                        fenetreCalcul.chiffre5.Text = chiffre1h
                        fenetreCalcul.chiffre6.Text = chiffre4b
                    End If
                    fenetreCalcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        fenetreCalcul.chiffre5.Text = chiffre4b
                        fenetreCalcul.chiffre6.Text = chiffre1h

                    Else
                        fenetreCalcul.chiffre5.Text = chiffre1h
                        fenetreCalcul.chiffre6.Text = chiffre4b
                    End If
                    fenetreCalcul.signe3.Text = ":"
                End If
            End If
            ' A missing neighbour shows "/" in both operands and the result of its row. That row's
            ' result field is disabled.
            If trd1 = 0 Then
                fenetreCalcul.chiffre3.Text = "/"
                fenetreCalcul.chiffre4.Text = "/"
                fenetreCalcul.resultat2.Text = "/"
                fenetreCalcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                fenetreCalcul.chiffre5.Text = "/"
                fenetreCalcul.chiffre6.Text = "/"
                fenetreCalcul.resultat3.Text = "/"
                fenetreCalcul.resultat3.Enabled = False
            End If
            ' With neither neighbour present, only the first row is live, and the total field is
            ' marked and disabled the same way.
            If trd1 = 0 And trh1 = 0 Then
                fenetreCalcul.total.Text = "/"
                fenetreCalcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each row in use gets nombrechiffre followed by " x" in
            ' both of its m labels. Rows shown as "/" keep their m labels unchanged.
            If chiffremultiple = 1 Then
                fenetreCalcul.m1.Text = nombrechiffre & " x"
                fenetreCalcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    fenetreCalcul.m3.Text = nombrechiffre & " x"
                    fenetreCalcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    fenetreCalcul.m5.Text = nombrechiffre & " x"
                    fenetreCalcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second layout, tried only when the first did not snap. The piece goes to the left of an
        ' anchor at anchor.Left - 30, and the anchor's g side must show couleur 3 or 4.
        If trg1 = 0 Then
            'triangle du haut, à droite du nombre calcul
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle22_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 100, Top 200 and a drop at Left 64,
                                ' Top 208 give offsets -6 and 8. The piece therefore snaps to Left
                                ' 70, Top 200.
                                If triangle22_2.Top - ctrl.Top <= 10 And triangle22_2.Top - ctrl.Top >= -10 And triangle22_2.Left - (ctrl.Left - 30) <= 10 And triangle22_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle22_2.Top = ctrl.Top
                                        triangle22_2.Left = ctrl.Left - 30
                                        triangle22_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this branch, and this handler
                                        ' never clears it.
                                        gauche = 1

                                    Else
                                        triangle22_2.Top = triangle22_1.Top
                                        triangle22_2.Left = triangle22_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next b
            Next a
            ' Left-neighbour probe. A fixed piece must sit exactly 30 pixels further left on the
            ' same Top with its d side showing couleur 1 or 4. Its number goes to chiffre3d and is
            ' paired with chiffre1g.
            If trg2 = 1 Then
                'triangle du haut, à gauche du nombre calcul
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle22_2.Left - 30 = ctrl2.Left And triangle22_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle22_2.Top = triangle22_1.Top
                                            triangle22_2.Left = triangle22_1.Left

                                            triangle22_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next d
                Next c
            End If
            ' Upper-neighbour probe, the same test as in the first layout. It writes the same
            ' chiffre4b field, but only one layout reaches this point per release, so the two uses
            ' do not mix.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle22_2.Top - 53 = ctrl3.Top And triangle22_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle22_2.Top = triangle22_1.Top
                                            triangle22_2.Left = triangle22_1.Left

                                            triangle22_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next g
                Next f
            End If
            ' Overlap guard for this layout. It also runs when nothing snapped, so a drop exactly
            ' on a fixed piece of this kind is sent back.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle22_2.Top = ctrl4.Top And triangle22_2.Left = ctrl4.Left And ctrl4.Name <> "triangle22_2" Then
                                    'remise à sa place du premier triangle
                                    triangle22_2.Enabled = True
                                    triangle22_2.Top = triangle22_1.Top
                                    triangle22_2.Left = triangle22_1.Left
                                    triangle22_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h
            ' The window is filled as in the first layout. The first row is the anchor's g number
            ' against chiffre1d, and the second row is the left neighbour's d number against
            ' chiffre1g.
            If trg2 = 1 Then
                'lancement du calcul
                Dim fenetreCalcul As New calculseul()
                fenetreCalcul.Show()
                If operation = 1 Then
                    fenetreCalcul.chiffre1.Text = chiffre2g
                    fenetreCalcul.chiffre2.Text = chiffre1d
                    fenetreCalcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        fenetreCalcul.chiffre1.Text = chiffre2g
                        fenetreCalcul.chiffre2.Text = chiffre1d

                    Else
                        fenetreCalcul.chiffre1.Text = chiffre1d
                        fenetreCalcul.chiffre2.Text = chiffre2g
                    End If
                    fenetreCalcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetreCalcul.chiffre1.Text = chiffre2g
                        fenetreCalcul.chiffre2.Text = chiffre1d

                    Else
                        fenetreCalcul.chiffre1.Text = chiffre1d
                        fenetreCalcul.chiffre2.Text = chiffre2g
                    End If
                    fenetreCalcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        fenetreCalcul.chiffre1.Text = chiffre2g
                        fenetreCalcul.chiffre2.Text = chiffre1d

                    Else
                        fenetreCalcul.chiffre1.Text = chiffre1d
                        fenetreCalcul.chiffre2.Text = chiffre2g
                    End If
                    fenetreCalcul.signe1.Text = ":"
                End If
                ' The second row holds chiffre3d, which came from the left neighbour; it keeps the
                ' larger-first order for - and :.
                If trd2 = 1 Then
                    If operation = 1 Then
                        fenetreCalcul.chiffre3.Text = chiffre3d
                        fenetreCalcul.chiffre4.Text = chiffre1g
                        fenetreCalcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetreCalcul.chiffre3.Text = chiffre3d
                            fenetreCalcul.chiffre4.Text = chiffre1g

                        Else
                            fenetreCalcul.chiffre3.Text = chiffre1g
                            fenetreCalcul.chiffre4.Text = chiffre3d
                        End If
                        fenetreCalcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetreCalcul.chiffre3.Text = chiffre3d
                            fenetreCalcul.chiffre4.Text = chiffre1g

                        Else
                            fenetreCalcul.chiffre3.Text = chiffre1g
                            fenetreCalcul.chiffre4.Text = chiffre3d
                        End If
                        fenetreCalcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetreCalcul.chiffre3.Text = chiffre3d
                            fenetreCalcul.chiffre4.Text = chiffre1g

                        Else
                            fenetreCalcul.chiffre3.Text = chiffre1g
                            fenetreCalcul.chiffre4.Text = chiffre3d
                        End If
                        fenetreCalcul.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        fenetreCalcul.chiffre5.Text = chiffre4b
                        fenetreCalcul.chiffre6.Text = chiffre1h
                        fenetreCalcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            fenetreCalcul.chiffre5.Text = chiffre4b
                            fenetreCalcul.chiffre6.Text = chiffre1h

                        Else
                            fenetreCalcul.chiffre5.Text = chiffre1h
                            fenetreCalcul.chiffre6.Text = chiffre4b
                        End If
                        fenetreCalcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetreCalcul.chiffre5.Text = chiffre4b
                            fenetreCalcul.chiffre6.Text = chiffre1h
                        Else
                            fenetreCalcul.chiffre5.Text = chiffre1h
                            fenetreCalcul.chiffre6.Text = chiffre4b
                        End If
                        fenetreCalcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            fenetreCalcul.chiffre5.Text = chiffre4b
                            fenetreCalcul.chiffre6.Text = chiffre1h

                        Else
                            fenetreCalcul.chiffre5.Text = chiffre1h
                            fenetreCalcul.chiffre6.Text = chiffre4b
                        End If
                        fenetreCalcul.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour are marked and disabled exactly as in the first layout.
                If trd2 = 0 Then
                    fenetreCalcul.chiffre3.Text = "/"
                    fenetreCalcul.chiffre4.Text = "/"
                    fenetreCalcul.resultat2.Text = "/"
                    fenetreCalcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    fenetreCalcul.chiffre5.Text = "/"
                    fenetreCalcul.chiffre6.Text = "/"
                    fenetreCalcul.resultat3.Text = "/"
                    fenetreCalcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    fenetreCalcul.total.Text = "/"
                    fenetreCalcul.total.Enabled = False
                End If
                ' Same m-label rule as in the first layout, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    fenetreCalcul.m1.Text = nombrechiffre & " x"
                    fenetreCalcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        fenetreCalcul.m3.Text = nombrechiffre & " x"
                        fenetreCalcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        fenetreCalcul.m5.Text = nombrechiffre & " x"
                        fenetreCalcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' Third layout, tried only when neither side layout snapped. The piece goes directly below
        ' an anchor at anchor.Top + 53 and the same Left, and the anchor's b side must show
        ' couleur 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle22_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: an anchor at Top 200, Left 100 and a drop at Top 258,
                                ' Left 95 give 258 - 200 - 53 = 5 and 95 - 100 = -5. The piece
                                ' therefore snaps to Top 253, Left 100.
                                If triangle22_2.Top - ctrl.Top - 53 <= 10 And triangle22_2.Top - ctrl.Top - 53 >= -10 And triangle22_2.Left - ctrl.Left <= 10 And triangle22_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle22_2.Top = ctrl.Top + 53
                                        triangle22_2.Left = ctrl.Left
                                        triangle22_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle22_2.Top = triangle22_1.Top
                                        triangle22_2.Left = triangle22_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next b
            Next a
            ' With the piece below an anchor, the spot above is the anchor itself, so the two
            ' probes look sideways. The piece 30 pixels to the left must show couleur 1 or 4 on
            ' its d side, and its number feeds chiffre3d.
            If trg3 = 1 Then
                'triangle du haut, à gauche du nombre calcul
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle22_2.Left - 30 = ctrl2.Left And triangle22_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle22_2.Top = triangle22_1.Top
                                            triangle22_2.Left = triangle22_1.Left

                                            triangle22_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next d
                Next c
            End If
            ' Right-neighbour probe for this layout. The g side must show couleur 3 or 4, and the
            ' number lands in chiffre4g, paired with chiffre1d in the third row.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle22_2.Left + 30 = ctrl3.Left And triangle22_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle22_2.Top = triangle22_1.Top
                                            triangle22_2.Left = triangle22_1.Left

                                            triangle22_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next g
                Next f
            End If
            ' Overlap guard for this layout, with the same self-exclusion as before.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle22_2.Top = ctrl4.Top And triangle22_2.Left = ctrl4.Left And ctrl4.Name <> "triangle22_2" Then
                                    'remise à sa place du premier triangle
                                    triangle22_2.Enabled = True
                                    triangle22_2.Top = triangle22_1.Top
                                    triangle22_2.Left = triangle22_1.Left
                                    triangle22_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h
            ' The first row here is the anchor's b number against chiffre1h. The second is the
            ' left neighbour against chiffre1g, and the third is the right neighbour against
            ' chiffre1d.
            If trg3 = 1 Then
                'lancement du calcul
                Dim fenetreCalcul As New calculseul()
                fenetreCalcul.Show()
                If operation = 1 Then
                    fenetreCalcul.chiffre1.Text = chiffre2b
                    fenetreCalcul.chiffre2.Text = chiffre1h
                    fenetreCalcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        fenetreCalcul.chiffre1.Text = chiffre2b
                        fenetreCalcul.chiffre2.Text = chiffre1h

                    Else
                        fenetreCalcul.chiffre1.Text = chiffre1h
                        fenetreCalcul.chiffre2.Text = chiffre2b
                    End If
                    fenetreCalcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetreCalcul.chiffre1.Text = chiffre2b
                        fenetreCalcul.chiffre2.Text = chiffre1h

                    Else
                        fenetreCalcul.chiffre1.Text = chiffre1h
                        fenetreCalcul.chiffre2.Text = chiffre2b
                    End If
                    fenetreCalcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        fenetreCalcul.chiffre1.Text = chiffre2b
                        fenetreCalcul.chiffre2.Text = chiffre1h

                    Else
                        fenetreCalcul.chiffre1.Text = chiffre1h
                        fenetreCalcul.chiffre2.Text = chiffre2b
                    End If
                    fenetreCalcul.signe1.Text = ":"
                End If
                ' The second row uses the left neighbour's d number, as in the second layout.
                If trd3 = 1 Then
                    If operation = 1 Then
                        fenetreCalcul.chiffre3.Text = chiffre3d
                        fenetreCalcul.chiffre4.Text = chiffre1g
                        fenetreCalcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetreCalcul.chiffre3.Text = chiffre3d
                            fenetreCalcul.chiffre4.Text = chiffre1g

                        Else
                            fenetreCalcul.chiffre3.Text = chiffre1g
                            fenetreCalcul.chiffre4.Text = chiffre3d
                        End If
                        fenetreCalcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetreCalcul.chiffre3.Text = chiffre3d
                            fenetreCalcul.chiffre4.Text = chiffre1g

                        Else
                            fenetreCalcul.chiffre3.Text = chiffre1g
                            fenetreCalcul.chiffre4.Text = chiffre3d
                        End If
                        fenetreCalcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetreCalcul.chiffre3.Text = chiffre3d
                            fenetreCalcul.chiffre4.Text = chiffre1g

                        Else
                            fenetreCalcul.chiffre3.Text = chiffre1g
                            fenetreCalcul.chiffre4.Text = chiffre3d
                        End If
                        fenetreCalcul.signe2.Text = ":"
                    End If
                End If
                ' The third row pairs the right neighbour's g number with chiffre1d instead of the
                ' b-side pairing used by the other two layouts.
                If trh3 = 1 Then
                    If operation = 1 Then
                        fenetreCalcul.chiffre5.Text = chiffre4g
                        fenetreCalcul.chiffre6.Text = chiffre1d
                        fenetreCalcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            fenetreCalcul.chiffre5.Text = chiffre4g
                            fenetreCalcul.chiffre6.Text = chiffre1d

                        Else
                            fenetreCalcul.chiffre5.Text = chiffre1d
                            fenetreCalcul.chiffre6.Text = chiffre4g
                        End If
                        fenetreCalcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetreCalcul.chiffre5.Text = chiffre4g
                            fenetreCalcul.chiffre6.Text = chiffre1d
                        Else
                            fenetreCalcul.chiffre5.Text = chiffre1d
                            fenetreCalcul.chiffre6.Text = chiffre4g
                        End If
                        fenetreCalcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            fenetreCalcul.chiffre5.Text = chiffre4g
                            fenetreCalcul.chiffre6.Text = chiffre1d

                        Else
                            fenetreCalcul.chiffre5.Text = chiffre1d
                            fenetreCalcul.chiffre6.Text = chiffre4g
                        End If
                        fenetreCalcul.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour are marked and disabled exactly as in the first layout.
                If trd3 = 0 Then
                    fenetreCalcul.chiffre3.Text = "/"
                    fenetreCalcul.chiffre4.Text = "/"
                    fenetreCalcul.resultat2.Text = "/"
                    fenetreCalcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    fenetreCalcul.chiffre5.Text = "/"
                    fenetreCalcul.chiffre6.Text = "/"
                    fenetreCalcul.resultat3.Text = "/"
                    fenetreCalcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    fenetreCalcul.total.Text = "/"
                    fenetreCalcul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    fenetreCalcul.m1.Text = nombrechiffre & " x"
                    fenetreCalcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        fenetreCalcul.m3.Text = nombrechiffre & " x"
                        fenetreCalcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        fenetreCalcul.m5.Text = nombrechiffre & " x"
                        fenetreCalcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No layout snapped, either because no fixed piece was within 10 pixels or because the
        ' drop was too low. The piece goes back to triangle22_1's position, and its Enabled state
        ' is left alone because nothing on this path disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle22_2.Top = triangle22_1.Top
            triangle22_2.Left = triangle22_1.Left
        End If

        ' Only a completed dock is counted. This handler never resets compteurtriangle, so
        ' compteur shows the running total of docks.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
    End Sub
End Class
