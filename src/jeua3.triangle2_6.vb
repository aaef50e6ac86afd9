' Handles the release of the draggable piece triangle2_6 on Panel1. A right click swaps it for
' triangle2_1; otherwise up to three placements are tried in turn: 30 px right of, 30 px left of,
' or 53 px below a placed triangle whose name ends in _1, _3 or _5. Each placement reads the
' anchor's value through couleur1/couleur_triangle and chiffre/chiffrage, then checks the two
' other sides against exactly aligned neighbours. A wrong colour code or an occupied spot sends
' the piece back to triangle2_1's position. An accepted drop opens a calculseul form with one
' exercise row per matched side and raises compteurtriangle.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs after each mouse release on triangle2_6. The handler works through shared form fields
    ''' (trg1 to trh3, chiffre*, couleur, couleur1, chiffre, operation), so each helper call must
    ''' follow the assignment that feeds it.
    ''' </summary>
    Private Sub triangle2_6_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle2_6.MouseUpEvent
        ' A right click swaps this piece for triangle2_1, which becomes the visible one. The rest of
        ' the handler does not run for triangle2_6.
        If e.button = 2 Then
            triangle2_6.Visible = False
            triangle2_1.Visible = True
            triangle2_1.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears the drag flag; any other non-right button falls
        ' through with _mouseDown unchanged but still runs the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Each placement attempt records its anchor match in trgN, its side neighbour in trdN and
        ' its top neighbour in trhN. All nine flags are reset on every drop, because later
        ' branches, the exercise rows and the final counter test read them.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the piece's own side values. Each exercise row pairs one of them with the
        ' facing neighbour's value: g with a neighbour's d side, d with a neighbour's g side, and
        ' h with the b side of whatever sits 53 px above.
        chiffre1g = 8  '-------------------------------valeur par défaut des triangles entourés de triangle1
        chiffre1d = 5
        chiffre1h = 2

        ' First attempt: place the piece to the right of an anchor. Every name from triangle1_1 to
        ' triangle61_5 with suffix 1, 3 or 5 is built, and each name needs a full pass over
        ' Panel1.Controls. The loops do not stop on a match, so after a snap, later candidates are
        ' compared against the piece's new position.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as placed anchors. The drop must also lie
                        ' above socle1.Top minus triangle1_1.Height, so a piece released lower on
                        ' the panel never snaps in this attempt.
                        If ctrl.Enabled = False And triangle2_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from character 9 strips the eight-letter prefix "triangle". For
                            ' "triangle12_3" it yields "12_3", so couleur1 becomes "coul12_3d",
                            ' the key for the anchor's d side. The next test reads couleur, which
                            ' this call is relied on to set from couleur1.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop must land within 10 px, on both axes, of the spot 30 px
                            ' right of the anchor. Example: anchor at Left 100, Top 200 and piece
                            ' at Left 136, Top 195 give 136 - 130 = 6 and 195 - 200 = -5. Both are
                            ' in range, so the piece snaps to Left 130, Top 200.
                            If (triangle2_6.Top - ctrl.Top) <= 10 And (triangle2_6.Top - ctrl.Top) >= -10 And (triangle2_6.Left - (ctrl.Left + 30)) <= 10 And (triangle2_6.Left - (ctrl.Left + 30)) >= -10 Then
                                ' A d side accepts colour code 3 or 4. The g checks accept 1 or 4
                                ' and the b checks accept 2 or 4, so code 4 fits every side.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre must carry the same key before chiffrage runs, and
                                    ' the result is read from chiffred right after. Setting them
                                    ' in the other order would pick up the previous key's value.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact spot lets the neighbour and collision
                                    ' scans below use exact equality instead of a tolerance.
                                    ' Disabling the piece marks it as placed, the same test this
                                    ' handler applies to every other piece.
                                    triangle2_6.Top = ctrl.Top
                                    triangle2_6.Left = ctrl.Left + 30
                                    triangle2_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour on the anchor returns the piece to
                                    ' triangle2_1's position and ends the handler. No exercise is
                                    ' shown and the counter is not raised.
                                    triangle2_6.Top = triangle2_1.Top
                                    triangle2_6.Left = triangle2_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' With the piece snapped, look for a placed odd-suffix triangle exactly 30 px to its right
        ' at the same Top. The g side of that triangle faces this piece.
        If trg1 = 1 Then

            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact comparison works here only because the anchor step already
                                ' moved the piece onto whole grid coordinates.
                                If (triangle2_6.Left + 30) = ctrl2.Left And triangle2_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the neighbour operand of the second
                                        ' exercise row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Re-enabling undoes the placed marker set during the
                                        ' snap, so the returned piece can be dragged again.
                                        triangle2_6.Top = triangle2_1.Top
                                        triangle2_6.Left = triangle2_1.Left
                                        triangle2_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Then look for a placed odd-suffix triangle exactly 53 px above at the same Left. Its b
        ' side is the one checked against this piece.
        If trg1 = 1 Then

            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: piece snapped at Top 200, Left 130 matches a triangle
                                ' at Top 147, Left 130.
                                If (triangle2_6.Top - 53) = ctrl3.Top And triangle2_6.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b becomes the neighbour operand of the third
                                        ' exercise row.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle2_6.Top = triangle2_1.Top
                                        triangle2_6.Left = triangle2_1.Left
                                        triangle2_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Collision check, run whether or not the anchor matched. A placed piece with suffix 2, 4
        ' or 6 at exactly the same Top and Left means the spot is taken. The name test skips
        ' triangle2_6 itself, which would otherwise match its own position once disabled. On a
        ' hit, the piece goes back to triangle2_1's position, is re-enabled, and the handler ends
        ' before any exercise or count.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle2_6.Top = ctrl4.Top And triangle2_6.Left = ctrl4.Left And ctrl4.Name <> "triangle2_6" Then
                                triangle2_6.Enabled = True
                                triangle2_6.Top = triangle2_1.Top
                                triangle2_6.Left = triangle2_1.Left
                                triangle2_6.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If
                Next
            Next
        Next

        ' Builds the exercises for the right-of-anchor placement. Row 1 pairs the anchor's d value
        ' with chiffre1g, row 2 pairs the right neighbour's g value with chiffre1d, and row 3
        ' pairs the upper neighbour's b value with chiffre1h.
        If trg1 = 1 Then

            ' The handler fills the fields of a fresh calculseul instance right after Show. Each
            ' accepted drop therefore gets its own instance.
            Dim calcul As New calculseul
            calcul.Show()


            ' operation selects which sign is written: 1 gives +, 2 gives -, 3 gives x and 4 gives
            ' :. Any other value leaves row 1's operands and sign unset.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first, so the written difference is never
                ' negative. Example: chiffre2d = 3 and chiffre1g = 8 are written as 8 - 3.
                If chiffre2d > chiffre1g Then

                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else

                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with equal odds
                ' and decides which operand is written first. Randomize reseeds from the system
                ' timer before each draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"

            Else
                If operation = 4 Then
                    ' Division also writes the larger value first. Example: 2 and 8 become 8 : 2.
                    If chiffre2d > chiffre1g Then
                        calcul.chiffre1.Text = chiffre2d
                        calcul.chiffre2.Text = chiffre1g
                    Else
                        calcul.chiffre1.Text = chiffre1g
                        calcul.chiffre2.Text = chiffre2d
                    End If
                    calcul.signe1.Text = ":"

                End If
            End If

            ' Row 2 is filled only when the right neighbour matched with an accepted colour.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else

                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "x"
                Else
                    If operation = 4 Then
                        If chiffre3g > chiffre1d Then
                            calcul.chiffre3.Text = chiffre3g
                            calcul.chiffre4.Text = chiffre1d
                        Else
                            calcul.chiffre3.Text = chiffre1d
                            calcul.chiffre4.Text = chiffre3g
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
            End If

            ' Row 3 is filled only when the upper neighbour matched.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "x"
                Else
                    If operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If
            End If
            ' Rows without a matched neighbour show "/" in every field. Their result field is
            ' disabled, so it cannot take input.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If

            ' When only row 1 is live, total is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, nombrechiffre followed by " x" is written into m1 and m2.
            ' The same text goes into m3/m4 and m5/m6 only for rows whose neighbour matched.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        ' Second attempt, reached only when no right-of-anchor snap happened: place the piece 30
        ' px to the left of a placed odd-suffix triangle. The anchor's g side then faces this
        ' piece.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle2_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: anchor at Left 100, Top 200 and piece at Left 65, Top
                                ' 204 give 65 - 70 = -5 and 4. Both are in range, so the piece
                                ' snaps to Left 70, Top 200.
                                If (triangle2_6.Top - ctrl.Top) <= 10 And (triangle2_6.Top - ctrl.Top) >= -10 And (triangle2_6.Left - (ctrl.Left - 30)) <= 10 And (triangle2_6.Left - (ctrl.Left - 30)) >= -10 Then
                                    ' A g side accepts colour code 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle2_6.Top = ctrl.Top
                                        triangle2_6.Left = ctrl.Left - 30
                                        triangle2_6.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle2_6.Top = triangle2_1.Top
                                        triangle2_6.Left = triangle2_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Look for a placed odd-suffix triangle exactly 30 px to the left at the same Top. Its
            ' d side is checked.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle2_6.Left - 30) = ctrl2.Left And triangle2_6.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle2_6.Top = triangle2_1.Top
                                            triangle2_6.Left = triangle2_1.Left
                                            triangle2_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Look for a placed triangle exactly 53 px above at the same Left. Its b side is
            ' checked and feeds chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If (triangle2_6.Top - 53) = ctrl3.Top And triangle2_6.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle2_6.Top = triangle2_1.Top
                                            triangle2_6.Left = triangle2_1.Left
                                            triangle2_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Repeat the collision check against the piece's new snapped position. The earlier
            ' check ran before this attempt moved the piece.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle2_6.Top = ctrl4.Top And triangle2_6.Left = ctrl4.Left And ctrl4.Name <> "triangle2_6" Then
                                    triangle2_6.Enabled = True
                                    triangle2_6.Top = triangle2_1.Top
                                    triangle2_6.Left = triangle2_1.Left
                                    triangle2_6.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' Builds the exercises for the left-of-anchor placement. Row 1 pairs chiffre2g with
            ' chiffre1d, row 2 pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4b with
            ' chiffre1h.
            If trg2 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then ' operation et vérif des triangle g et d
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger operand first, as in the first placement. Example: chiffre2g = 9 and
                    ' chiffre1d = 5 are written as 9 - 5.
                    If chiffre2g > chiffre1d Then

                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else

                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' The same 1-or-2 draw decides the operand order for multiplication.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"

                Else
                    If operation = 4 Then
                        If chiffre2g > chiffre1d Then

                            calcul.chiffre1.Text = chiffre2g
                            calcul.chiffre2.Text = chiffre1d
                        Else

                            calcul.chiffre1.Text = chiffre1d
                            calcul.chiffre2.Text = chiffre2g
                        End If
                        calcul.signe1.Text = ":"

                    End If
                End If

                ' Row 2 is filled only when the left neighbour's d side matched.
                If trd2 = 1 Then
                    If operation = 1 Then ' operation et vérif des triangle g et d
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then

                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    Else
                        If operation = 4 Then
                            If chiffre3d > chiffre1g Then

                                calcul.chiffre3.Text = chiffre3d
                                calcul.chiffre4.Text = chiffre1g
                            Else
                                calcul.chiffre3.Text = chiffre1g
                                calcul.chiffre4.Text = chiffre3d
                            End If
                            calcul.signe2.Text = ":"

                        End If
                    End If
                End If
                ' Row 3 is filled only when the triangle 53 px above matched.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "x"
                    Else
                        If operation = 4 Then
                            If chiffre4b > chiffre1h Then
                                calcul.chiffre5.Text = chiffre4b
                                calcul.chiffre6.Text = chiffre1h
                            Else
                                calcul.chiffre5.Text = chiffre1h
                                calcul.chiffre6.Text = chiffre4b
                            End If
                            calcul.signe3.Text = ":"
                        End If
                    End If
                End If
                ' Unmatched rows are blanked and their result fields disabled, as in the first
                ' placement.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                ' The m fields follow the same rule: m1 and m2 always, the others only for matched
                ' rows.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If

        End If

        ' Third attempt, reached only when neither side placement snapped: place the piece 53 px
        ' below a placed odd-suffix triangle, whose b side then faces it.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1  ' vérifie si les triangles suivant les triangles qu'on a cliqués sont bien couvert
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle2_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The vertical gap minus 53 must be within 10 px, and the Left
                                ' values within 10 px. Example: anchor at Top 200, Left 100 and
                                ' piece at Top 258, Left 95 give 5 and -5, so the piece snaps to
                                ' Top 253, Left 100.
                                If (triangle2_6.Top - ctrl.Top) - 53 <= 10 And (triangle2_6.Top - ctrl.Top) - 53 >= -10 And (triangle2_6.Left - ctrl.Left) <= 10 And (triangle2_6.Left - ctrl.Left) >= -10 Then
                                    ' A b side accepts colour code 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle2_6.Top = ctrl.Top + 53
                                        triangle2_6.Left = ctrl.Left
                                        triangle2_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle2_6.Top = triangle2_1.Top
                                        triangle2_6.Left = triangle2_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' Look for a placed triangle exactly 30 px to the left at the same Top. Its d side is
            ' checked and feeds chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle2_6.Left - 30) = ctrl2.Left And triangle2_6.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle2_6.Top = triangle2_1.Top
                                            triangle2_6.Left = triangle2_1.Left
                                            triangle2_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Look for a placed triangle exactly 30 px to the right at the same Top. Its g side is
            ' checked and feeds chiffre4g.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle2_6.Left + 30) = ctrl3.Left And triangle2_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle2_6.Top = triangle2_1.Top
                                            triangle2_6.Left = triangle2_1.Left
                                            triangle2_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Repeat the collision check against the position set by the below-anchor snap.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle2_6.Top = ctrl4.Top And triangle2_6.Left = ctrl4.Left And ctrl4.Name <> "triangle2_6" Then
                                    triangle2_6.Enabled = True
                                    triangle2_6.Top = triangle2_1.Top
                                    triangle2_6.Left = triangle2_1.Left
                                    triangle2_6.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' Builds the exercises for the below-anchor placement. Row 1 pairs chiffre2b with
            ' chiffre1h, row 2 pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4g with
            ' chiffre1d.
            If trg3 = 1 Then

                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger operand first. Example: chiffre2b = 1 and chiffre1h = 2 are written
                    ' as 2 - 1.
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The same 1-or-2 draw decides the operand order for multiplication.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "x"
                Else
                    If operation = 4 Then
                        If chiffre2b > chiffre1h Then
                            calcul.chiffre1.Text = chiffre2b
                            calcul.chiffre2.Text = chiffre1h
                        Else
                            calcul.chiffre1.Text = chiffre1h
                            calcul.chiffre2.Text = chiffre2b
                        End If
                        calcul.signe1.Text = ":"

                    End If
                End If

                ' Row 2 is filled only when the left neighbour matched.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    Else
                        If operation = 4 Then
                            If chiffre3d > chiffre1g Then
                                calcul.chiffre3.Text = chiffre3d
                                calcul.chiffre4.Text = chiffre1g
                            Else
                                calcul.chiffre3.Text = chiffre1g
                                calcul.chiffre4.Text = chiffre3d
                            End If
                            calcul.signe2.Text = ":"

                        End If
                    End If
                End If
                ' Row 3 is filled only when the right neighbour matched.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "x"
                    Else
                        If operation = 4 Then
                            If chiffre4g > chiffre1d Then
                                calcul.chiffre5.Text = chiffre4g
                                calcul.chiffre6.Text = chiffre1d
                            Else
                                calcul.chiffre5.Text = chiffre1d
                                calcul.chiffre6.Text = chiffre4g
                            End If
                            calcul.signe3.Text = ":"

                        End If
                    End If
                End If
                ' Unmatched rows are blanked and disabled. If both side rows are missing, total is
                ' disabled too.
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                ' m fields are written for row 1 and for each matched row only.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No anchor lay within tolerance in any attempt, so the piece returns to triangle2_1's
        ' position. Drops rejected for colour or collision already left the handler earlier.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle2_6.Top = triangle2_1.Top
            triangle2_6.Left = triangle2_1.Left
        End If

        ' Only a completed snap reaches this point with a flag set. compteurtriangle rises by one
        ' per accepted drop and its new value is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
