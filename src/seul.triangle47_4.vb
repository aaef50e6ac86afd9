' Handles the release of the draggable triangle47_4 piece: it tries to lock the piece onto a slot
' beside or under a piece already placed on Panel1, and either snaps it there or sends it back to
' triangle47_1's position. Each try first looks for an anchor within 10 px of a slot, then for up
' to two more placed pieces touching the snapped piece. Side colours come from couleur_triangle
' and side numbers from chiffrage; both work through shared fields, with couleur1 or chiffre set
' just before the call and couleur, chiffreg, chiffred or chiffreb read just after. The trg, trd
' and trh flags carry which tries and neighbours matched from the scanning stage to the stage that
' builds a calculseul window. That window holds one to three arithmetic exercises, each pairing a
' touching side's number with this piece's own. A colour mismatch or an overlap ends the handler
' early, so the form and the placement counter only follow a snap that has neither.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' On release the piece is tried in three ways, in order: as the right-hand neighbour of an
    ''' anchor, as its left-hand neighbour, then as the piece just below it. The second try runs
    ''' only if the first snapped nothing, and the third only if neither did. A try that finds an
    ''' anchor in range but with a wrong side colour sends the piece back and leaves at once, so no
    ''' later try, exercise form or counter step happens.
    ''' </summary>
    Private Sub triangle47_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle47_4.MouseUpEvent
        ' Button 2 swaps this piece for triangle47_5. The handler leaves here, so the snap checks
        ' below do not run on triangle47_4.
        If e.button = 2 Then

            triangle47_4.Visible = False
            triangle47_5.Visible = True
            triangle47_5.BringToFront()
            Exit Sub

        End If

        ' Only the left button clears _mouseDown. Any other button value except 2 still falls
        ' through to the snap checks, with _mouseDown left as it was.
        If e.button = 1 Then _mouseDown = False

        ' All flags are cleared on every release. trg1, trg2 and trg3 record which of the three
        ' tries snapped the piece, and the matching trd and trh flags record whether that try also
        ' found a second and a third touching neighbour; the exercise stage reads them to decide
        ' how many rows to fill.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the numbers on this piece's own three sides: left 3, right 2, and 7 on the
        ' side facing a piece 53 px above. Each exercise row pairs one of them with the number on
        ' the neighbour side it touches.
        chiffre1g = 3
        chiffre1d = 2
        chiffre1h = 7
        ' The inner loop steps 1, 3, 5, so only pieces with suffix _1, _3 or _5 can be anchors,
        ' and triangle47_4 itself is never a candidate. Each of the 61 x 3 = 183 names is compared
        ' against every control in Panel1.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        'marge auto
                        If ctrl.Enabled = False And triangle47_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the suffix, so triangle12_3 gives coul12_3d, the key for the
                            ' anchor's right-hand side. couleur is read only after
                            ' couleur_triangle has been called with this key.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            Call couleur_triangle()
                            ' Snap window: the piece's top must be within 10 px of the anchor's
                            ' top, and its left within 10 px of anchor.Left + 30, the slot to the
                            ' anchor's right. With an anchor at Left 200, Top 100, a drop at Left
                            ' 236, Top 95 gives 236 - 230 = 6 and 95 - 100 = -5, both in range.
                            If triangle47_4.Top - ctrl.Top <= 10 And triangle47_4.Top - ctrl.Top >= -10 And triangle47_4.Left - (ctrl.Left + 30) <= 10 And triangle47_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's right side must carry colour 2 or 4 to join this
                                ' piece's left side; any other value in range counts as a
                                ' mismatch.
                                If couleur = 2 Or couleur = 4 Then

                                    ' chiffrage is called with the same key; it fetches the
                                    ' anchor's right-side number into chiffred, which is kept as
                                    ' chiffre2d for the first exercise row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece moves to the exact slot and is disabled, which
                                    ' also makes it count as a placed piece. The scan does not
                                    ' stop here, so a later anchor in range can move the piece
                                    ' again and replace chiffre2d.
                                    triangle47_4.Top = ctrl.Top
                                    triangle47_4.Left = ctrl.Left + 30
                                    triangle47_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Colour mismatch: the piece goes back to triangle47_1's
                                    ' position and the handler ends. All tr flags stay 0 and the
                                    ' counter is unchanged.
                                    triangle47_4.Top = triangle47_1.Top
                                    triangle47_4.Left = triangle47_1.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If

                Next
            Next
        Next


        'marge auto
        If trg1 = 1 Then
            ' This looks for a second neighbour for the first try. The test uses exact equality
            ' because the piece now sits on the snapped slot: a placed piece must be exactly 30 px
            ' to the right at the same top.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                ' This key names the neighbour's left side, the one that meets
                                ' this piece's right side.
                                Call couleur_triangle()
                                If triangle47_4.Left + 30 = ctrl2.Left And triangle47_4.Top = ctrl2.Top Then

                                    ' Any colour from 1 to 4 is accepted on the neighbour's left
                                    ' side, a wider rule than the 2-or-4 rule for right sides.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre3g pairs with this piece's right-side number
                                        ' chiffre1d in the second exercise row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A wrong colour here undoes the snap. The piece returns
                                        ' to triangle47_1's spot and is enabled again so it can be
                                        ' dragged anew.
                                        triangle47_4.Top = triangle47_1.Top
                                        triangle47_4.Left = triangle47_1.Left
                                        triangle47_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If


                    Next
                Next
            Next

        End If

        'marge auto
        If trg1 = 1 Then
            ' This looks for a third neighbour: a placed piece exactly 53 px higher at the same
            ' left.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then


                                ' This key names the upper piece's bottom side, the one that faces
                                ' this piece's 7 side.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                Call couleur_triangle()
                                If triangle47_4.Top - 53 = ctrl3.Top And triangle47_4.Left = ctrl3.Left Then
                                    ' The bottom side must be colour 1 or 4. Its number,
                                    ' chiffre4b, pairs with chiffre1h in row 3.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle47_4.Top = triangle47_1.Top
                                        triangle47_4.Left = triangle47_1.Left
                                        triangle47_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap check over placed pieces with suffix _2, _4 or _6. If one sits exactly where
        ' this piece now is, the drop is undone. The name test stops the piece matching itself,
        ' since it was just disabled too. This loop also runs when trg1 is 0, so an unsnapped drop
        ' that lands exactly on a placed even-suffixed piece is sent back as well.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            If triangle47_4.Top = ctrl4.Top And triangle47_4.Left = ctrl4.Left And ctrl4.Name <> "triangle47_4" Then
                                triangle47_4.Enabled = True
                                triangle47_4.Top = triangle47_1.Top
                                triangle47_4.Left = triangle47_1.Left
                                triangle47_4.Enabled = True


                                ' Leaving here skips the exercise form and the counter. The flags
                                ' set above keep their values until the next release clears them.
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' Each successful snap opens a new calculseul window, starts Timer2 and sets valide to 1.
        If trg1 = 1 Then
            Dim objcalcul As New calculseul
            objcalcul.Show()
            Timer2.Enabled = True
            valide.Text = 1


            ' Row 1 pairs the anchor's right-side number with this piece's left number. operation
            ' picks the sign: 1 adds, 2 subtracts, 3 multiplies and 4 divides. Any other value
            ' leaves row 1's numbers and sign as the form set them.
            If operation = 1 Then
                objcalcul.chiffre1.Text = chiffre2d
                objcalcul.chiffre2.Text = chiffre1g
                objcalcul.signe1.Text = "+"


            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first. With chiffre1g = 3, chiffre2d = 5
                ' shows 5 - 3 and chiffre2d = 2 shows 3 - 2. A tie takes the Else branch, which
                ' gives the same display.
                If chiffre2d > chiffre1g Then
                    objcalcul.chiffre1.Text = chiffre2d
                    objcalcul.chiffre2.Text = chiffre1g
                Else
                    objcalcul.chiffre1.Text = chiffre1g
                    objcalcul.chiffre2.Text = chiffre2d
                End If
                objcalcul.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd() + 1) is 1 or 2 with even odds and picks the operand order; for example
                ' Rnd 0.7 gives Int(2.4) = 2, which puts chiffre1g first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    objcalcul.chiffre1.Text = chiffre2d
                    objcalcul.chiffre2.Text = chiffre1g
                Else
                    objcalcul.chiffre1.Text = chiffre1g
                    objcalcul.chiffre2.Text = chiffre2d
                End If
                objcalcul.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division orders its operands like subtraction, with the larger number first.
                If chiffre2d > chiffre1g Then
                    objcalcul.chiffre1.Text = chiffre2d
                    objcalcul.chiffre2.Text = chiffre1g
                Else
                    objcalcul.chiffre1.Text = chiffre1g
                    objcalcul.chiffre2.Text = chiffre2d
                End If
                objcalcul.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour was found. It pairs that
            ' neighbour's left number chiffre3g with this piece's right number chiffre1d, using
            ' the same ordering rules per operation as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    objcalcul.chiffre3.Text = chiffre3g
                    objcalcul.chiffre4.Text = chiffre1d
                    objcalcul.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        objcalcul.chiffre3.Text = chiffre3g
                        objcalcul.chiffre4.Text = chiffre1d
                    Else
                        objcalcul.chiffre3.Text = chiffre1d
                        objcalcul.chiffre4.Text = chiffre3g
                    End If
                    objcalcul.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        objcalcul.chiffre3.Text = chiffre3g
                        objcalcul.chiffre4.Text = chiffre1d

                    Else
                        objcalcul.chiffre3.Text = chiffre1d
                        objcalcul.chiffre4.Text = chiffre3g
                    End If
                    objcalcul.signe2.Text = "x"


                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        objcalcul.chiffre3.Text = chiffre3g
                        objcalcul.chiffre4.Text = chiffre1d
                    Else
                        objcalcul.chiffre3.Text = chiffre1d
                        objcalcul.chiffre4.Text = chiffre3g
                    End If
                    objcalcul.signe2.Text = ":"

                End If

            End If


            ' Row 3 pairs the upper neighbour's bottom number chiffre4b with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    objcalcul.chiffre5.Text = chiffre4b
                    objcalcul.chiffre6.Text = chiffre1h
                    objcalcul.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        objcalcul.chiffre5.Text = chiffre4b
                        objcalcul.chiffre6.Text = chiffre1h
                    Else
                        objcalcul.chiffre5.Text = chiffre1h
                        objcalcul.chiffre6.Text = chiffre4b
                    End If
                    objcalcul.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        objcalcul.chiffre5.Text = chiffre4b
                        objcalcul.chiffre6.Text = chiffre1h
                    Else
                        objcalcul.chiffre5.Text = chiffre1h
                        objcalcul.chiffre6.Text = chiffre4b

                    End If
                    objcalcul.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then
                        objcalcul.chiffre5.Text = chiffre4b
                        objcalcul.chiffre6.Text = chiffre1h
                    Else
                        objcalcul.chiffre5.Text = chiffre1h
                        objcalcul.chiffre6.Text = chiffre4b

                    End If
                    objcalcul.signe3.Text = ":"

                End If


            End If

            ' Rows with no neighbour show "/" and have their answer box disabled, so only rows
            ' with a real pair take input.
            If trd1 = 0 Then
                objcalcul.chiffre3.Text = "/"
                objcalcul.chiffre4.Text = "/"
                objcalcul.resultat2.Text = "/"
                objcalcul.resultat2.Enabled = False

            End If
            If trh1 = 0 Then
                objcalcul.chiffre5.Text = "/"
                objcalcul.chiffre6.Text = "/"
                objcalcul.resultat3.Text = "/"
                objcalcul.resultat3.Enabled = False
            End If
            ' With neither extra row the total box is disabled as well, leaving only row 1 to
            ' answer.
            If trd1 = 0 And trh1 = 0 Then
                objcalcul.total.Text = "/"
                objcalcul.total.Enabled = False

            End If

            ' When chiffremultiple is 1, each operand label of an active row gets nombrechiffre
            ' followed by " x". Labels of rows shown as "/" are left unchanged.
            If chiffremultiple = 1 Then
                objcalcul.m1.Text = nombrechiffre & " x"
                objcalcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    objcalcul.m3.Text = nombrechiffre & " x"
                    objcalcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    objcalcul.m5.Text = nombrechiffre & " x"
                    objcalcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' The second try runs only when the first found no anchor. Here the piece is tested as the
        ' left-hand neighbour of a placed piece, so the anchor's left side meets this piece's
        ' right side.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            'marge auto
                            If ctrl.Enabled = False And triangle47_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                Call couleur_triangle()
                                ' The snap window is centred on anchor.Left - 30 and the anchor's
                                ' top. An anchor at Left 200 accepts drops with Left from 160 to
                                ' 180.
                                If triangle47_4.Top - ctrl.Top <= 10 And triangle47_4.Top - ctrl.Top >= -10 And triangle47_4.Left - (ctrl.Left - 30) <= 10 And triangle47_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Any colour from 1 to 4 on the anchor's left side is
                                    ' accepted, the same rule as for left sides in the first try.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre2g, the anchor's left number, pairs with this
                                        ' piece's right number chiffre1d in row 1.
                                        chiffre2g = chiffreg
                                        triangle47_4.Top = ctrl.Top
                                        triangle47_4.Left = ctrl.Left - 30
                                        triangle47_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this try, and this handler never
                                        ' resets it.
                                        gauche = 1
                                    Else
                                        triangle47_4.Top = triangle47_1.Top
                                        triangle47_4.Left = triangle47_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If

                    Next
                Next
            Next


            'marge auto
            If trg2 = 1 Then
                ' This looks for a neighbour exactly 30 px to the left at the same top. Its right
                ' side must be colour 2 or 4, and its number chiffre3d pairs with chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    Call couleur_triangle()
                                    If triangle47_4.Left - 30 = ctrl2.Left And triangle47_4.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle47_4.Top = triangle47_1.Top
                                            triangle47_4.Left = triangle47_1.Left
                                            triangle47_4.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If

            'marge auto
            If trg2 = 1 Then
                ' The upper neighbour is checked with the same rule as in the first try, and the
                ' result goes into chiffre4b and trh2.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle47_4.Top - 53 = ctrl3.Top And triangle47_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle47_4.Top = triangle47_1.Top
                                            triangle47_4.Left = triangle47_1.Left
                                            triangle47_4.Enabled = True


                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' This is the same overlap check as the first try: a placed even-suffixed piece on
            ' this exact spot sends the piece back.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle47_4.Top = ctrl4.Top And triangle47_4.Left = ctrl4.Left And ctrl4.Name <> "triangle47_4" Then
                                    triangle47_4.Enabled = True
                                    triangle47_4.Top = triangle47_1.Top
                                    triangle47_4.Left = triangle47_1.Left
                                    triangle47_4.Enabled = True


                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Row 1 now pairs the anchor's left number chiffre2g with this piece's right number
            ' chiffre1d. Rows 2 and 3 follow trd2 and trh2.
            If trg2 = 1 Then

                Dim objcalcul As New calculseul
                objcalcul.Show()
                Timer2.Enabled = True
                valide.Text = 1

                If operation = 1 Then
                    objcalcul.chiffre1.Text = chiffre2g
                    objcalcul.chiffre2.Text = chiffre1d
                    objcalcul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        objcalcul.chiffre1.Text = chiffre2g
                        objcalcul.chiffre2.Text = chiffre1d
                    Else
                        objcalcul.chiffre1.Text = chiffre1d
                        objcalcul.chiffre2.Text = chiffre2g
                    End If
                    objcalcul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        objcalcul.chiffre1.Text = chiffre2g
                        objcalcul.chiffre2.Text = chiffre1d
                    Else
                        objcalcul.chiffre1.Text = chiffre1d
                        objcalcul.chiffre2.Text = chiffre2g

                    End If
                    objcalcul.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        objcalcul.chiffre1.Text = chiffre2g
                        objcalcul.chiffre2.Text = chiffre1d
                    Else
                        objcalcul.chiffre1.Text = chiffre1d
                        objcalcul.chiffre2.Text = chiffre2g
                    End If
                    objcalcul.signe1.Text = ":"
                End If


                ' Row 2 pairs the left neighbour's right number chiffre3d with this piece's left
                ' number chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        objcalcul.chiffre3.Text = chiffre3d
                        objcalcul.chiffre4.Text = chiffre1g
                        objcalcul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            objcalcul.chiffre3.Text = chiffre3d
                            objcalcul.chiffre4.Text = chiffre1g
                        Else
                            objcalcul.chiffre3.Text = chiffre1g
                            objcalcul.chiffre4.Text = chiffre3d
                        End If
                        objcalcul.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            objcalcul.chiffre3.Text = chiffre3d
                            objcalcul.chiffre4.Text = chiffre1g
                        Else
                            objcalcul.chiffre3.Text = chiffre1g
                            objcalcul.chiffre4.Text = chiffre3d

                        End If
                        objcalcul.signe2.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            objcalcul.chiffre3.Text = chiffre3d
                            objcalcul.chiffre4.Text = chiffre1g
                        Else
                            objcalcul.chiffre3.Text = chiffre1g
                            objcalcul.chiffre4.Text = chiffre3d

                        End If
                        objcalcul.signe2.Text = ":"
                    End If
                End If
                ' Row 3 uses the upper neighbour's bottom number, as in the first try.
                If trh2 = 1 Then
                    If operation = 1 Then
                        objcalcul.chiffre5.Text = chiffre4b
                        objcalcul.chiffre6.Text = chiffre1h
                        objcalcul.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            objcalcul.chiffre5.Text = chiffre4b
                            objcalcul.chiffre6.Text = chiffre1h
                        Else
                            objcalcul.chiffre5.Text = chiffre1h
                            objcalcul.chiffre6.Text = chiffre4b
                        End If
                        objcalcul.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            objcalcul.chiffre5.Text = chiffre4b
                            objcalcul.chiffre6.Text = chiffre1h
                        Else
                            objcalcul.chiffre5.Text = chiffre1h
                            objcalcul.chiffre6.Text = chiffre4b

                        End If
                        objcalcul.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            objcalcul.chiffre5.Text = chiffre4b
                            objcalcul.chiffre6.Text = chiffre1h
                        Else
                            objcalcul.chiffre5.Text = chiffre1h
                            objcalcul.chiffre6.Text = chiffre4b

                        End If
                        objcalcul.signe3.Text = ":"

                    End If


                End If


                ' As in the first try, rows with no neighbour show "/" and their answer boxes, and
                ' the total if both are empty, are disabled.
                If trd2 = 0 Then

                    objcalcul.chiffre3.Text = "/"
                    objcalcul.chiffre4.Text = "/"
                    objcalcul.resultat2.Text = "/"
                    objcalcul.resultat2.Enabled = False

                End If
                If trh2 = 0 Then

                    objcalcul.chiffre5.Text = "/"
                    objcalcul.chiffre6.Text = "/"
                    objcalcul.resultat3.Text = "/"
                    objcalcul.resultat3.Enabled = False
                End If


                If trd2 = 0 And trh2 = 0 Then


                    objcalcul.total.Text = "/"
                    objcalcul.total.Enabled = False

                End If


                ' The multiplier labels are set for row 1 and for each active extra row.
                If chiffremultiple = 1 Then
                    objcalcul.m1.Text = nombrechiffre & " x"
                    objcalcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        objcalcul.m3.Text = nombrechiffre & " x"
                        objcalcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        objcalcul.m5.Text = nombrechiffre & " x"
                        objcalcul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' The third try runs only when neither side try found an anchor. Here the piece is tested
        ' as sitting directly below a placed piece, 53 px lower at the same left.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            'marge auto
                            If ctrl.Enabled = False And triangle47_4.Top < socle1.Top - triangle1_1.Height Then
                                ' This key names the anchor's bottom side, which meets this
                                ' piece's 7 side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' The window is ±10 px around anchor.Top + 53 and anchor.Left. An
                                ' anchor at Top 100 accepts tops from 143 to 163; for example 158
                                ' gives 158 - 100 - 53 = 5, and the piece then snaps to 153.
                                If triangle47_4.Top - ctrl.Top - 53 <= 10 And triangle47_4.Top - ctrl.Top - 53 >= -10 And triangle47_4.Left - ctrl.Left <= 10 And triangle47_4.Left - ctrl.Left >= -10 Then
                                    ' The bottom side must be colour 1 or 4, the same rule used
                                    ' for the upper neighbour in the other tries.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle47_4.Top = ctrl.Top + 53
                                        triangle47_4.Left = ctrl.Left
                                        triangle47_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle47_4.Top = triangle47_1.Top
                                        triangle47_4.Left = triangle47_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' This looks for the left neighbour: a placed piece exactly 30 px to the left whose
            ' right side is colour 2 or 4. Its number is stored in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle47_4.Left - 30 = ctrl2.Left And triangle47_4.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle47_4.Top = triangle47_1.Top
                                            triangle47_4.Left = triangle47_1.Left
                                            triangle47_4.Enabled = True


                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' This looks for the right neighbour: a placed piece exactly 30 px to the right whose
            ' left side is any colour from 1 to 4. It is recorded in trh3 and chiffre4g, so in
            ' this try row 3 holds a side pairing instead of a vertical one.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle47_4.Left + 30 = ctrl3.Left And triangle47_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle47_4.Top = triangle47_1.Top
                                            triangle47_4.Left = triangle47_1.Left
                                            triangle47_4.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            'nettoyage
            For h = 1 To 61
                ' This is the same overlap check on even-suffixed placed pieces, run before any
                ' form is shown.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle47_4.Top = ctrl4.Top And triangle47_4.Left = ctrl4.Left And ctrl4.Name <> "triangle47_4" Then
                                    triangle47_4.Enabled = True
                                    triangle47_4.Top = triangle47_1.Top
                                    triangle47_4.Left = triangle47_1.Left
                                    triangle47_4.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the anchor's bottom number chiffre2b with chiffre1h.
            If trg3 = 1 Then
                Dim objcalcul As New calculseul
                objcalcul.Show()
                Timer2.Enabled = True
                valide.Text = 1

                If operation = 1 Then
                    objcalcul.chiffre1.Text = chiffre2b
                    objcalcul.chiffre2.Text = chiffre1h
                    objcalcul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2b > chiffre1h Then
                        objcalcul.chiffre1.Text = chiffre2b
                        objcalcul.chiffre2.Text = chiffre1h
                    Else
                        objcalcul.chiffre1.Text = chiffre1h
                        objcalcul.chiffre2.Text = chiffre2b
                    End If
                    objcalcul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        objcalcul.chiffre1.Text = chiffre2b
                        objcalcul.chiffre2.Text = chiffre1h
                    Else
                        objcalcul.chiffre1.Text = chiffre1h
                        objcalcul.chiffre2.Text = chiffre2b

                    End If
                    objcalcul.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        objcalcul.chiffre1.Text = chiffre2b
                        objcalcul.chiffre2.Text = chiffre1h
                    Else
                        objcalcul.chiffre1.Text = chiffre1h
                        objcalcul.chiffre2.Text = chiffre2b
                    End If
                    objcalcul.signe1.Text = ":"
                End If


                ' Row 2 pairs the left neighbour's right number chiffre3d with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        objcalcul.chiffre3.Text = chiffre3d
                        objcalcul.chiffre4.Text = chiffre1g
                        objcalcul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            objcalcul.chiffre3.Text = chiffre3d
                            objcalcul.chiffre4.Text = chiffre1g
                        Else
                            objcalcul.chiffre3.Text = chiffre1g
                            objcalcul.chiffre4.Text = chiffre3d
                        End If
                        objcalcul.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            objcalcul.chiffre3.Text = chiffre3d
                            objcalcul.chiffre4.Text = chiffre1g
                        Else
                            objcalcul.chiffre3.Text = chiffre1g
                            objcalcul.chiffre4.Text = chiffre3d

                        End If
                        objcalcul.signe2.Text = "x"


                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            objcalcul.chiffre3.Text = chiffre3d
                            objcalcul.chiffre4.Text = chiffre1g
                        Else
                            objcalcul.chiffre3.Text = chiffre1g
                            objcalcul.chiffre4.Text = chiffre3d

                        End If
                        objcalcul.signe2.Text = ":"
                    End If
                End If


                ' Row 3 pairs the right neighbour's left number chiffre4g with this piece's right
                ' number chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        objcalcul.chiffre5.Text = chiffre4g
                        objcalcul.chiffre6.Text = chiffre1d
                        objcalcul.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            objcalcul.chiffre5.Text = chiffre4g
                            objcalcul.chiffre6.Text = chiffre1d
                        Else
                            objcalcul.chiffre5.Text = chiffre1d
                            objcalcul.chiffre6.Text = chiffre4g
                        End If
                        objcalcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            objcalcul.chiffre5.Text = chiffre4g
                            objcalcul.chiffre6.Text = chiffre1d
                        Else
                            objcalcul.chiffre5.Text = chiffre1d
                            objcalcul.chiffre6.Text = chiffre4g

                        End If
                        objcalcul.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            objcalcul.chiffre5.Text = chiffre4g
                            objcalcul.chiffre6.Text = chiffre1d
                        Else
                            objcalcul.chiffre5.Text = chiffre1d
                            objcalcul.chiffre6.Text = chiffre4g

                        End If
                        objcalcul.signe3.Text = ":"

                    End If

                End If


                ' Unmatched rows show "/" and are disabled, as in the other tries.
                If trd3 = 0 Then

                    objcalcul.chiffre3.Text = "/"
                    objcalcul.chiffre4.Text = "/"
                    objcalcul.resultat2.Text = "/"
                    objcalcul.resultat2.Enabled = False

                End If
                If trh3 = 0 Then

                    objcalcul.chiffre5.Text = "/"
                    objcalcul.chiffre6.Text = "/"
                    objcalcul.resultat3.Text = "/"
                    objcalcul.resultat3.Enabled = False
                End If


                If trd3 = 0 And trh3 = 0 Then


                    objcalcul.total.Text = "/"
                    objcalcul.total.Enabled = False

                End If


                If chiffremultiple = 1 Then
                    objcalcul.m1.Text = nombrechiffre & " x"
                    objcalcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        objcalcul.m3.Text = nombrechiffre & " x"
                        objcalcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        objcalcul.m5.Text = nombrechiffre & " x"
                        objcalcul.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If
        ' If no try found an anchor within range, the piece returns to triangle47_1's position.
        ' The handler never disabled it on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle47_4.Top = triangle47_1.Top
            triangle47_4.Left = triangle47_1.Left

        End If

        ' The counter goes up by one per successful placement, and compteur shows the new total.
        ' Early exits never reach this step.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = (compteurtriangle)
        End If

    End Sub
End Class
