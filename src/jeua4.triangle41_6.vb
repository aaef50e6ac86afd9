' Handles the release of the draggable piece triangle41_6 on the board panel. It tries to snap the
' piece against a piece already placed, checks the other edges the piece then touches, and opens a
' calculseul form with one arithmetic row per touching edge. Placement is tried in a fixed order:
' right of a placed piece, then left of it, then below it. A later attempt runs only when the
' earlier ones found no anchor. The handler sets couleur1 or chiffre before calling
' couleur_triangle or chiffrage and reads couleur, chiffreg, chiffred or chiffreb afterwards, so
' those class fields carry the data between the calls.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle41_6. Each pass builds the names
    ''' triangle1_1 to triangle61_6 and compares them with every control in Panel1. A disabled
    ''' control counts as a piece already fixed on the board. Odd suffixes (1, 3, 5) are scanned as
    ''' candidate neighbours and even suffixes (2, 4, 6) are scanned for overlap. A refused edge or
    ''' an overlap puts the piece back at triangle41_1's position and leaves the handler before any
    ''' form is built.
    ''' </summary>
    Private Sub triangle41_6_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle41_6.MouseUpEvent
        ' The placement logic below does not run after a right release.
        If e.button = 2 Then
            ' The piece is hidden and triangle41_1 is shown in its place. BringToFront keeps
            ' triangle41_1 from lying behind overlapping controls in the panel.
            triangle41_6.Visible = False
            triangle41_1.Visible = True
            triangle41_1.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is cleared only on a left release. A middle release leaves it unchanged but
        ' still goes on into the placement passes below.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' These flags are class fields, not locals, so they are zeroed on each release; a value
        ' left by an earlier drop would otherwise choose the wrong pass below. trg1, trg2 and trg3
        ' mark the anchor found in pass 1, 2 or 3. trd and trh with the same digit mark the second
        ' and third touching edges of that pass.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own edge values: 1 on g, 1 on d and 5 on h. Every table row pairs
        ' one of them with the value read from the neighbour edge that touches it.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1h = 5


        ' Pass 1 looks for a placed piece that the dropped piece lies to the right of, at the
        ' anchor's Left + 30 and the same Top.
        For a = 1 To 61

            For b = 1 To 5 Step 2

                ' For example, a = 12 and b = 3 give triangle12_3; a name that matches no control
                ' is simply skipped by the inner loop.
                triangle = "triangle" + CType(a, String) + "_" + CType(b, String)

                For Each ctrl In Panel1.Controls


                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as anchors, and only while the dropped
                        ' piece's Top is above socle1.Top minus one piece height. For example,
                        ' with socle1.Top 500 and a height of 53, Top must be below 447. A drop
                        ' lower than that finds no anchor in any of the three passes.
                        If ctrl.Enabled = False And triangle41_6.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives coul12_3d. The final letter names the anchor's d
                            ' edge, whose value is paired below with this piece's g value.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur1 is set before this call and couleur is tested right after
                            ' it.
                            couleur_triangle()
                            ' Snap tolerance is ±10 px on both axes around (anchor.Left + 30,
                            ' anchor.Top). For example, an anchor at Left 100, Top 200 and a drop
                            ' at Left 137, Top 195 give differences of 7 and −5. Both are inside
                            ' the window, so the piece snaps to Left 130, Top 200.
                            If (triangle41_6.Top - ctrl.Top <= 10) And (triangle41_6.Top - ctrl.Top >= -10) And (triangle41_6.Left - (ctrl.Left + 30) <= 10) And (triangle41_6.Left - (ctrl.Left + 30) >= -10) Then
                                ' The anchor's d edge accepts couleur 1 to 4; any other value
                                ' refuses the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffrage gets the same edge name through chiffre. Its d
                                    ' result is kept in chiffre2d as the neighbour operand of row
                                    ' 1.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset matters because the neighbour
                                    ' and overlap checks below compare positions with = and would
                                    ' miss a piece left a few pixels off.
                                    triangle41_6.Top = ctrl.Top
                                    triangle41_6.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed. The scans use the
                                    ' same mark to recognise other placed pieces, which is why the
                                    ' overlap check excludes this piece by name.
                                    triangle41_6.Enabled = False
                                    ' The loops keep running after a match, so the last matching
                                    ' anchor decides chiffre2d and the final position.
                                    trg1 = 1
                                Else
                                    ' A refused edge moves the piece back to triangle41_1's
                                    ' position and leaves before the table or the counter is
                                    ' touched.
                                    triangle41_6.Top = triangle41_1.Top
                                    triangle41_6.Left = triangle41_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If


                Next
            Next
        Next


        ' With the piece now fixed, this looks for a placed piece exactly 30 px to its right at
        ' the same Top. That piece touches with its g edge.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CType(c, String) + "_" + CType(d, String)

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' The suffix g selects the neighbour's left-facing value. It ends
                                ' up in chiffre3g and is paired with chiffre1d in row 2.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' This uses exact equality with no tolerance, so it only finds
                                ' pieces that were themselves snapped to exact offsets.
                                If triangle41_6.Left + 30 = ctrl2.Left And triangle41_6.Top = ctrl2.Top Then
                                    ' This edge accepts only couleur 1 or 4, a narrower set than
                                    ' the anchor's d edge accepts.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The piece was disabled when it snapped, so a refusal
                                        ' here re-enables it as well as moving it back.
                                        triangle41_6.Top = triangle41_1.Top
                                        triangle41_6.Left = triangle41_1.Left
                                        triangle41_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next
                Next

            Next
        End If

        ' This looks for a placed piece exactly 53 px above at the same Left. Its b edge accepts
        ' only couleur 2 or 4, and its value is paired with chiffre1h in row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CType(f, String) + "_" + CType(g, String)

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                ' For example, with this piece at Top 200, a piece at Top 147 with
                                ' the same Left qualifies.
                                If triangle41_6.Top - 53 = ctrl3.Top And triangle41_6.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        ' chiffre4b is shared with pass 2, which reads it for the
                                        ' same above-neighbour row.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle41_6.Top = triangle41_1.Top
                                        triangle41_6.Left = triangle41_1.Left
                                        triangle41_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' This overlap check runs whether or not pass 1 found an anchor. If a placed piece with an
        ' even suffix sits at exactly this position, the drop is undone. triangle41_6 is excluded
        ' by name because it has an even suffix and is itself disabled once snapped.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CType(h, String) + "_" + CType(i, String)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle41_6.Top = ctrl4.Top And triangle41_6.Left = ctrl4.Left And ctrl4.Name <> "triangle41_6" Then
                                ' Enabled is set both before and after the move, so the piece
                                ' leaves this branch draggable again.
                                triangle41_6.Enabled = True
                                triangle41_6.Top = triangle41_1.Top
                                triangle41_6.Left = triangle41_1.Left
                                triangle41_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If

                Next
            Next
        Next

        ' The exercise is built only when pass 1 placed the piece. Row 1 always gets operands, and
        ' rows 2 and 3 only get them if their neighbour was accepted.
        If trg1 = 1 Then


            ' A new calculseul form is created and shown on every successful drop; its labels are
            ' filled after Show.
            Dim calcul = New calculseul
            calcul.Show()

            ' operation picks the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":". For
            ' "+" the neighbour value always comes first. Any other operation value leaves row 1's
            ' operands and sign untouched.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g

                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For "-" the operand that compares greater goes first, so 1 and 3 become 3 - 1.
                ' On a tie the piece's own value comes first, which shows the same numbers either
                ' way.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' For "x" the order is random. Rnd returns a value in [0, 1), so Int(2 * Rnd + 1)
                ' is 1 or 2; a result of 1 puts the neighbour value first. Randomize reseeds from
                ' the system timer before each draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' For ":" the greater operand is placed first, as with subtraction, so for 6 and 2
                ' the row reads 6 : 2.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = ":"

            End If
            ' Row 2 pairs the right neighbour's chiffre3g with chiffre1d, using the same four sign
            ' cases as row 1.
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

                ElseIf operation = 4 Then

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

            ' Row 3 pairs the above neighbour's chiffre4b with chiffre1h, which is 5, so a
            ' neighbour value of 2 gives 5 - 2 for subtraction.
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

                ElseIf operation = 4 Then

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

            ' A row with no neighbour shows "/" in both operands and in its result box. The result
            ' box is also disabled.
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
            ' The total is disabled only when both optional rows are empty. Row 1 is always filled
            ' once the form exists, so its result box stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each filled row's prefix labels show nombrechiffre
            ' followed by " x"; for example, 10 gives "10 x". m1 and m2 belong to row 1, m3 and m4
            ' to row 2, and m5 and m6 to row 3.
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

        ' Pass 2 runs only when pass 1 found no anchor. It snaps the piece to the left side of a
        ' placed piece, at anchor.Left − 30.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" + CType(a, String) + "_" + CType(b, String)

                    For Each ctrl In Panel1.Controls


                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle41_6.Top < socle1.Top - triangle1_1.Height Then

                                ' Here the anchor touches with its g edge, so the name ends in g
                                ' and only couleur 1 or 4 is accepted.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The window is the same ±10 px, centred on anchor.Left − 30. For
                                ' example, an anchor at Left 100 accepts drops from Left 60 to 80
                                ' and snaps the piece to 70.
                                If (triangle41_6.Top - ctrl.Top <= 10) And (triangle41_6.Top - ctrl.Top >= -10) And (triangle41_6.Left - (ctrl.Left - 30) <= 10) And (triangle41_6.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' The anchor's g value is kept in chiffre2g and paired
                                        ' with chiffre1d in row 1.
                                        chiffre2g = chiffreg
                                        triangle41_6.Top = ctrl.Top
                                        triangle41_6.Left = ctrl.Left - 30
                                        triangle41_6.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle41_6.Top = triangle41_1.Top
                                        triangle41_6.Left = triangle41_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If


                    Next
                Next
            Next

            ' The second edge for pass 2 is a placed piece exactly 30 px to the left. It touches
            ' with its d edge, which accepts couleur 1 to 4; its value goes to chiffre3d and is
            ' paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CType(c, String) + "_" + CType(d, String)

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' Exact equality again; for example, this piece at Left 70
                                    ' matches a neighbour at Left 40 only.
                                    If triangle41_6.Left - 30 = ctrl2.Left And triangle41_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle41_6.Top = triangle41_1.Top
                                            triangle41_6.Left = triangle41_1.Left
                                            triangle41_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next

                Next
            End If

            ' The third edge for pass 2 is the piece 53 px above, handled exactly as in pass 1 and
            ' written to the same chiffre4b field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CType(f, String) + "_" + CType(g, String)

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle41_6.Top - 53 = ctrl3.Top And triangle41_6.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle41_6.Top = triangle41_1.Top
                                            triangle41_6.Left = triangle41_1.Left
                                            triangle41_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' This overlap check is reached in pass 2 whether or not that pass found an anchor,
            ' and it undoes the drop in the same way as before.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CType(h, String) + "_" + CType(i, String)

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle41_6.Top = ctrl4.Top And triangle41_6.Left = ctrl4.Left And ctrl4.Name <> "triangle41_6" Then
                                    triangle41_6.Enabled = True
                                    triangle41_6.Top = triangle41_1.Top
                                    triangle41_6.Left = triangle41_1.Left
                                    triangle41_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' In the pass 2 table, row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d
            ' with chiffre1g, and row 3 pairs chiffre4b with chiffre1h.
            If trg2 = 1 Then


                Dim calcul = New calculseul
                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d

                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' The larger operand goes first for subtraction; a tie puts chiffre1d first.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If

                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then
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

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If

                    calcul.signe1.Text = ":"

                End If
                ' Row 2 is filled only if the left neighbour was accepted.
                If trd2 = 1 Then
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

                    ElseIf operation = 4 Then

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
                ' Row 3 is filled only if the piece above was accepted, using the same pairing as
                ' pass 1.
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

                    ElseIf operation = 4 Then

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

                ' Rows without a neighbour are greyed out in the same way as in pass 1.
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

        ' Pass 3 runs only when passes 1 and 2 both failed. It snaps the piece under a placed
        ' piece, at anchor.Top + 53 with the same Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" + CType(a, String) + "_" + CType(b, String)

                    For Each ctrl In Panel1.Controls


                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle41_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The value Top − anchor.Top − 53 must be within ±10. For example,
                                ' an anchor at Top 200 accepts drops from Top 243 to 263 and snaps
                                ' the piece to 253, provided Left is within 10 of the anchor's.
                                If (triangle41_6.Top - ctrl.Top - 53 <= 10) And (triangle41_6.Top - ctrl.Top - 53 >= -10) And (triangle41_6.Left - ctrl.Left <= 10) And (triangle41_6.Left - ctrl.Left >= -10) Then
                                    ' The anchor's b edge accepts couleur 2 or 4. Its value is
                                    ' kept in chiffre2b and paired with this piece's h value in
                                    ' row 1.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle41_6.Top = ctrl.Top + 53
                                        triangle41_6.Left = ctrl.Left
                                        triangle41_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle41_6.Top = triangle41_1.Top
                                        triangle41_6.Left = triangle41_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If


                    Next
                Next
            Next

            ' After snapping under the anchor, the second edge is a placed piece 30 px to the
            ' left. Its d edge accepts couleur 1 to 4, and its value goes into chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CType(c, String) + "_" + CType(d, String)

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle41_6.Left - 30 = ctrl2.Left And triangle41_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle41_6.Top = triangle41_1.Top
                                            triangle41_6.Left = triangle41_1.Left
                                            triangle41_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next

                Next
            End If

            ' In this pass the third edge is a piece 30 px to the right, not above. Its g edge
            ' accepts couleur 1 or 4, and its value goes into chiffre4g, paired with chiffre1d.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CType(f, String) + "_" + CType(g, String)

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle41_6.Left + 30 = ctrl3.Left And triangle41_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle41_6.Top = triangle41_1.Top
                                            triangle41_6.Left = triangle41_1.Left
                                            triangle41_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The overlap check runs once more for pass 3 before any table is built.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CType(h, String) + "_" + CType(i, String)

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle41_6.Top = ctrl4.Top And triangle41_6.Left = ctrl4.Left And ctrl4.Name <> "triangle41_6" Then
                                    triangle41_6.Enabled = True
                                    triangle41_6.Top = triangle41_1.Top
                                    triangle41_6.Left = triangle41_1.Left
                                    triangle41_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' In the pass 3 table, row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d
            ' with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then


                Dim calcul = New calculseul
                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h

                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If

                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then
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

                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If

                    calcul.signe1.Text = ":"

                End If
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

                    ElseIf operation = 4 Then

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
                ' Row 3 here uses the right neighbour's chiffre4g rather than chiffre4b, because
                ' this pass never looks above the piece.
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

                    ElseIf operation = 4 Then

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
                ' Empty optional rows and the total are greyed out exactly as in the other two
                ' passes.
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

        ' No pass found an anchor, so the piece returns to triangle41_1's position. It was never
        ' disabled on this path, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle41_6.Top = triangle41_1.Top
            triangle41_6.Left = triangle41_1.Left

        End If

        ' Only one pass can set its trg flag, so each successful placement adds exactly one to
        ' compteurtriangle. The new count is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
