' Handles the release of the draggable tile triangle43_2 over a board of controls named
' triangleN_M inside Panel1. A right click swaps it for triangle43_3; otherwise the handler tries
' to snap the tile beside a tile already fixed on the board. Three anchor searches run in order:
' dropped to the right of a placed tile, then to its left, then under it. The first search that
' matches fixes and disables the tile, then looks for further touching tiles on its other sides.
' Each contact pairs this tile's own value for that side with the neighbour's value from
' couleur_triangle and chiffrage, and the pairs become up to three arithmetic rows in a new
' calculseul form chosen by operation. An occupied slot, a refused colour code or no contact sends
' the tile back to triangle43_1's position, while a completed placement increments
' compteurtriangle.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub triangle43_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle43_2.MouseUpEvent
        ' A right click swaps this tile for triangle43_3 and does not run the placement logic below.
        If e.button = 2 Then
            triangle43_2.Visible = False
            triangle43_3.Visible = True
            ' BringToFront raises triangle43_3 above the other controls in its container, so the
            ' swapped-in tile is not drawn beneath board tiles; triangle43_2's Top and Left are
            ' left as they were.
            triangle43_3.BringToFront()
            Exit Sub
        End If
        ' Button 1 ends the drag by clearing _mouseDown. A button value other than 1 or 2 skips
        ' this but still runs every placement check below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Nine flags record which contacts this drop made: trg for the anchor, trd and trh for the
        ' two further sides, with suffix 1, 2 or 3 naming the anchor search (right of, left of,
        ' below a placed tile). They are cleared on every release because the later branches and
        ' the final counter test read them.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This tile's own side values, judged by how the code pairs them: g faces left, d faces
        ' right, h faces up. For example, a placed tile on the left whose d value is 5 gives the
        ' pair 5 and 3 in the calculation window.
        chiffre1g = 3
        chiffre1d = 4
        chiffre1h = 3

        ' First anchor search: the tile was dropped about 30 px to the right of a placed tile.
        ' Only odd-suffixed names (_1, _3, _5) are candidate anchors, and for each name the whole
        ' of Panel1.Controls is walked, so this pass makes 61 × 3 = 183 scans of the panel.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already fixed on the board, because a
                        ' successful placement sets Enabled to False. The drop must also lie above
                        ' socle1's top by more than one tile height (triangle1_1.Height), so
                        ' releases on or just above that area are never anchored.
                        If ctrl.Enabled = False And triangle43_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the eight-letter prefix "triangle", so
                            ' for candidate "triangle7_3" couleur1 becomes "coul7_3d".
                            ' couleur_triangle runs with that key before couleur is tested, and
                            ' this happens for every placed candidate, even one far from the drop.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' A tolerance window of ±10 px on both axes around the slot to the
                            ' right of the anchor. Example: anchor at Left 200, Top 100; a drop at
                            ' Left 235, Top 95 gives 235 - 230 = 5 and 95 - 100 = -5, both inside
                            ' the window, so the tile snaps to Left 230, Top 100.
                            If triangle43_2.Top - ctrl.Top <= 10 And triangle43_2.Top - ctrl.Top >= -10 And triangle43_2.Left - (ctrl.Left + 30) <= 10 And triangle43_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Codes 1 and 4 accept a contact on the anchor's d side. Any other
                                ' code sends the tile home at once, even if a later candidate
                                ' would have matched, because Exit Sub ends the whole handler.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre must be set to the same key before chiffrage runs,
                                    ' since chiffred is read right after it and copied into
                                    ' chiffre2d for row 1.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates matters because the later side
                                    ' and overlap searches compare positions with = rather than a
                                    ' window. Disabling the tile marks it as placed for future
                                    ' drops. The loops keep going after a match, and later
                                    ' candidates are tested against the snapped position.
                                    triangle43_2.Top = ctrl.Top
                                    triangle43_2.Left = ctrl.Left + 30
                                    triangle43_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' This rejection returns the tile to triangle43_1's
                                    ' coordinates, which serve as its home position everywhere in
                                    ' this handler; Enabled is not changed here.
                                    triangle43_2.Top = triangle43_1.Top
                                    triangle43_2.Left = triangle43_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With the anchor on the left, look for a placed odd tile exactly 30 px to the right whose
        ' g side meets this tile's d side. Its value goes to chiffre3g and is paired later with
        ' chiffre1d.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle43_2.Left + 30 = ctrl2.Left And triangle43_2.Top = ctrl2.Top Then
                                    ' Codes 2 and 4 accept a g-side contact. A mismatch undoes the
                                    ' whole placement. It re-enables the tile as well as moving it
                                    ' home, because the anchor step had already disabled it.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle43_2.Top = triangle43_1.Top
                                        triangle43_2.Left = triangle43_1.Left
                                        triangle43_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Look for a placed odd tile directly above whose b side meets this tile's h side. Codes 1
        ' to 4 are accepted, and any other code rejects the drop.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                ' This is an exact test, not a window, because the tile already
                                ' sits on the anchor's grid. A neighbour above must be exactly 53
                                ' px higher at the same Left; for example, a tile at Top 153 needs
                                ' a placed tile at Top 100.
                                If triangle43_2.Top - 53 = ctrl3.Top And triangle43_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle43_2.Top = triangle43_1.Top
                                        triangle43_2.Left = triangle43_1.Left
                                        triangle43_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check against the even-suffixed tiles (_2, _4, _6), the same family as this one.
        ' If a placed even tile sits at exactly this Top and Left, the slot is taken and the drop
        ' is undone. The name test stops the tile from matching itself once it is disabled. This
        ' check runs whether or not the anchor search matched.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle43_2.Top = ctrl4.Top And triangle43_2.Left = ctrl4.Left And ctrl4.Name <> "triangle43_2" Then
                                triangle43_2.Enabled = True
                                triangle43_2.Top = triangle43_1.Top
                                triangle43_2.Left = triangle43_1.Left
                                triangle43_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The calculation window is built only once the tile is anchored. Show is modeless and
        ' returns at once, so the labels filled below still appear on the open form.
        If trg1 = 1 Then
            ' A new calculseul instance is created for each successful placement, and nothing in
            ' this handler closes earlier ones.
            Dim calculseul1 As New calculseul
            calculseul1.Show()

            ' Row 1 pairs the anchor's d value with this tile's g value. operation picks the sign:
            ' 1 keeps the order, 2 and 4 put the larger number first so subtraction and division
            ' start from the bigger value, and 3 orders them at random. Any other operation value
            ' leaves row 1 unset here.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' When the two values are equal, the Else branch applies and chiffre1g is shown
                ' first. With chiffre2d = 2 and chiffre1g = 3, the row reads 3 - 2.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2, each about half
                ' the time. A 1 keeps the neighbour's value first and a 2 puts this tile's value
                ' first. Randomize reseeds from the system timer before each draw.
                Call Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand contact was found. It pairs chiffre3g with
            ' this tile's d value (4) under the same ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Call Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"
                End If

            End If
            ' Row 3 uses the contact above: the neighbour's b value against this tile's h value
            ' (3), with the same ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Call Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If

            ' Rows without a contact show "/" in both operands and their result box, and that box
            ' is disabled. When both extra rows are absent, the total box gets the same treatment.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand of a present row gets the prefix
            ' nombrechiffre followed by " x". Rows marked "/" keep their m labels untouched.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' Second anchor search, tried only when the first found no anchor: the tile was dropped
        ' about 30 px to the left of a placed odd tile whose g side must meet this tile's d side.
        ' The window is the same ±10 px, now centred on ctrl.Left - 30.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle43_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Example: anchor at Left 200, Top 100; a drop at Left 162, Top
                                ' 108 gives 162 - 170 = -8 and 8, both inside the window, so the
                                ' tile snaps to Left 170, Top 100.
                                If triangle43_2.Top - ctrl.Top <= 10 And triangle43_2.Top - ctrl.Top >= -10 And triangle43_2.Left - (ctrl.Left - 30) <= 10 And triangle43_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Codes 2 and 4 accept the g side here, mirroring the 1-or-4
                                    ' rule for the d side in the first search. gauche is set to 1
                                    ' only on this path, and nothing in this handler reads it.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle43_2.Top = ctrl.Top
                                        triangle43_2.Left = ctrl.Left - 30
                                        triangle43_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle43_2.Top = triangle43_1.Top
                                        triangle43_2.Left = triangle43_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the anchor on the right, the second contact is a placed tile exactly 30 px to
            ' the left. Its d value goes to chiffre3d and is paired later with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle43_2.Left - 30 = ctrl2.Left And triangle43_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle43_2.Top = triangle43_1.Top
                                            triangle43_2.Left = triangle43_1.Left
                                            triangle43_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same contact-above test as in the first search. It writes into the same
            ' chiffre4b variable but sets trh2 instead of trh1.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle43_2.Top - 53 = ctrl3.Top And triangle43_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle43_2.Top = triangle43_1.Top
                                            triangle43_2.Left = triangle43_1.Left
                                            triangle43_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check from the first search, run again at the position left by this
            ' search.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle43_2.Top = ctrl4.Top And triangle43_2.Left = ctrl4.Left And ctrl4.Name <> "triangle43_2" Then
                                    triangle43_2.Enabled = True
                                    triangle43_2.Top = triangle43_1.Top
                                    triangle43_2.Left = triangle43_1.Left
                                    triangle43_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The rows mirror the first search with the sides swapped: row 1 pairs chiffre2g with
            ' chiffre1d, row 2 pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4b with
            ' chiffre1h.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()

                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For subtraction, a left anchor with chiffre2g = 6 against chiffre1d = 4
                    ' reads 6 - 4. A tie falls to the Else branch and shows chiffre1d first.
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Call Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Call Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"
                    End If

                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Call Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If

                ' As in the first search, each row without a contact is blanked with "/" and its
                ' result box disabled.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third anchor search, run only when neither side search found an anchor: the tile was
        ' dropped about 53 px below a placed odd tile. The anchor's b side meets this tile's h
        ' side, and codes 1 to 4 are all accepted.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle43_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' The window is centred 53 px below the anchor. Example: anchor at
                                ' Left 200, Top 100; a drop at Left 204, Top 160 gives 160 - 100 -
                                ' 53 = 7 and 204 - 200 = 4, so the tile snaps to Left 200, Top
                                ' 153.
                                If triangle43_2.Top - ctrl.Top - 53 <= 10 And triangle43_2.Top - ctrl.Top - 53 >= -10 And triangle43_2.Left - ctrl.Left <= 10 And triangle43_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle43_2.Top = ctrl.Top + 53
                                        triangle43_2.Left = ctrl.Left
                                        triangle43_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' As in the other anchor searches, a refused code sends
                                        ' the tile home without touching Enabled and ends the
                                        ' handler.
                                        triangle43_2.Top = triangle43_1.Top
                                        triangle43_2.Left = triangle43_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the anchor above, no contact above is searched. Instead, trd3 records a placed
            ' tile 30 px to the left (its d value against chiffre1g) and trh3 records one 30 px to
            ' the right (its g value against chiffre1d).
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle43_2.Left - 30 = ctrl2.Left And triangle43_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle43_2.Top = triangle43_1.Top
                                            triangle43_2.Left = triangle43_1.Left
                                            triangle43_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right-hand contact for this search is stored in chiffre4g rather than chiffre3g,
            ' because row 3 of the window shows it.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle43_2.Left + 30 = ctrl3.Left And triangle43_2.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle43_2.Top = triangle43_1.Top
                                            triangle43_2.Left = triangle43_1.Left
                                            triangle43_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check once more, at the position left by the third search.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle43_2.Top = ctrl4.Top And triangle43_2.Left = ctrl4.Left And ctrl4.Name <> "triangle43_2" Then
                                    triangle43_2.Enabled = True
                                    triangle43_2.Top = triangle43_1.Top
                                    triangle43_2.Left = triangle43_1.Left
                                    triangle43_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the anchor's b value with chiffre1h, row 2 pairs the left neighbour with
            ' chiffre1g, and row 3 pairs the right neighbour with chiffre1d, each under the same
            ' operation rules as the other windows.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()

                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Call Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Call Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = ":"
                    End If

                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Call Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If

                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No search found an anchor, so the tile goes back to triangle43_1's coordinates; its
        ' Enabled state is not changed on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle43_2.Top = triangle43_1.Top
            triangle43_2.Left = triangle43_1.Left
        End If
        ' A flag is still 1 here only after a completed placement, because every rejection after
        ' an anchor match leaves through Exit Sub. The running count is then written into
        ' compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
