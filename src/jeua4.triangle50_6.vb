' Handles the mouse release of the tile triangle50_6 inside Panel1. It tries to snap the tile next
' to a tile already placed on the board, then builds a calculseul form whose rows pair the
' touching edge values. Placed tiles are recognised by Enabled = False, and names are built as
' "triangle" & row & "_" & column; odd columns are scanned as anchors and neighbours, while even
' columns are only checked for overlap. Each lookup works through shared fields: couleur1 is set
' before couleur_triangle and couleur is read after it, and chiffre is set before chiffrage and
' chiffred, chiffreg or chiffreb is read after it. Three anchor modes are tried in a fixed order:
' right of a tile, left of it, then below it, and each runs only when the earlier ones failed.
Partial Public Class jeua4
    Inherits Form

    Private Sub triangle50_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle50_6.MouseUpEvent
        ' A right release hides this tile and brings triangle50_1 to the front. The rest of the
        ' handler does not run afterwards.
        If e.button = 2 Then
            triangle50_6.Visible = False
            triangle50_1.Visible = True
            triangle50_1.BringToFront()
            Exit Sub
        End If
        ' Button 1 clears _mouseDown. Any other button value except 2 still runs the placement
        ' logic below, with the flag left unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Every release starts with all nine flags at 0. trg1, trg2 and trg3 record which anchor
        ' mode snapped the tile, and the matching trd and trh flags record whether that mode's
        ' second and third pairs were found. These flags decide which form rows are filled and
        ' whether the counter moves, so a stale 1 from an earlier release would add rows that were
        ' never matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed values for this tile's own edges. The g value is paired with a
        ' neighbour's d value, the d value with a neighbour's g value, and the h value with the b
        ' value of a tile above.
        chiffre1g = 2
        chiffre1d = 5
        chiffre1h = 6
        ' First mode: look for a placed odd-column tile whose slot 30 pixels to its right is near
        ' the drop point. Rows 1 to 61 and columns 1, 3 and 5 are turned into names and matched
        ' against every control in Panel1, so the work grows with rows times columns times control
        ' count.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed tiles count as anchors. A drop also needs this tile's Top to
                        ' be above socle1.Top less one tile height, so a tile released down at the
                        ' base never snaps and simply returns home at the end.
                        If ctrl.Enabled = False And triangle50_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives the key coul12_3d for that tile's d edge. A
                            ' length of 12 reaches past the end of any such name, so the whole
                            ' suffix is kept.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' A drop is accepted within 10 pixels either way of the target spot.
                            ' Example: an anchor at Left 100, Top 200 gives a target Left of 130;
                            ' a drop at Left 135, Top 195 differs by 5 and -5, so the tile snaps
                            ' to Left 130, Top 200.
                            If (triangle50_6.Top) - (ctrl.Top) <= 10 And (triangle50_6.Top) - (ctrl.Top) >= -10 And (triangle50_6.Left) - (ctrl.Left + 30) <= 10 And (triangle50_6.Left) - (ctrl.Left + 30) >= -10 Then
                                ' A d edge accepts any colour code from 1 to 4; any other value
                                ' read into couleur rejects the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    ' chiffred is read right after chiffrage runs on the d key. It
                                    ' is kept as the anchor's value for the first pair.
                                    chiffre2d = chiffred
                                    triangle50_6.Top = ctrl.Top
                                    triangle50_6.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, which is what every
                                    ' scan looks for, including scans run by other tiles. The
                                    ' neighbour checks below set it back to enabled when they
                                    ' reject the drop. The loops are not stopped after a match, so
                                    ' they still run to the end.
                                    triangle50_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejected colour sends the tile back to triangle50_1's
                                    ' position and leaves at once, so no form is built and the
                                    ' counter does not move. Enabled is not touched on this path.
                                    triangle50_6.Top = triangle50_1.Top
                                    triangle50_6.Left = triangle50_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second pair for mode one: a placed odd tile exactly 30 pixels to the right at the same
        ' Top. Exact equality works here because the snap has already copied the anchor's
        ' coordinates onto this tile.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g edge is the one touching this tile's right
                                ' side, so its key ends in g.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If (triangle50_6.Left + 30 = ctrl2.Left) And (triangle50_6.Top = ctrl2.Top) Then
                                    ' A g edge accepts only colour codes 1 and 4. Example: code 2
                                    ' here sends the tile home, re-enables it and ends the
                                    ' handler, even though the anchor already matched.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' This value is paired later with chiffre1d, this tile's
                                        ' own d value.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle50_6.Top = triangle50_1.Top
                                        triangle50_6.Left = triangle50_1.Left
                                        triangle50_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third pair: a placed odd tile exactly 53 pixels above at the same Left, so its b edge
        ' meets this tile's h edge.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                ' Example: this tile snapped at Top 253 matches a placed tile at
                                ' Top 200 that has the same Left.
                                If (triangle50_6.Top - 53) = ctrl3.Top And (triangle50_6.Left) = ctrl3.Left Then
                                    ' A b edge accepts only colour code 3 or 4. Any other code
                                    ' returns the tile home re-enabled, as in the g check.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle50_6.Top = triangle50_1.Top
                                        triangle50_6.Left = triangle50_1.Left
                                        triangle50_6.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard: if a placed even-column tile sits at exactly the same Top and Left, the
        ' drop is undone. This runs before any calculseul form is created, so a spot that is
        ' already taken never produces a calculation or a count.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test leaves out this tile itself, which is in an even
                            ' column and has just been disabled at this very spot.
                            If triangle50_6.Top = ctrl4.Top And triangle50_6.Left = ctrl4.Left And ctrl4.Name <> "triangle50_6" Then
                                triangle50_6.Enabled = True
                                triangle50_6.Top = triangle50_1.Top
                                triangle50_6.Left = triangle50_1.Left
                                triangle50_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Builds one calculseul form for mode one, with one row per pair found. Row one uses
        ' chiffre1 and chiffre2 with signe1, row two chiffre3 and chiffre4 with signe2, and row
        ' three chiffre5 and chiffre6 with signe3.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()
            ' operation selects the sign and operand order. Addition (1) keeps the anchor's value
            ' first, subtraction (2) and division (4) put the larger value first, and
            ' multiplication (3) picks the order at random.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Putting the larger value first keeps the difference from going below zero.
                ' Example: chiffre2d 3 and chiffre1g 2 give 3 - 2. When both values are equal the
                ' Else branch runs, and the values shown are the same either way.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 lies in
                ' [1, 3). Int therefore gives 1 or 2, each about half the time. Randomize reseeds
                ' from the system timer before each draw.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first, so the dividend is never smaller than
                ' the divisor.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' The second row is filled only when the right neighbour was found. The same four
            ' operation cases apply to chiffre3g and chiffre1d.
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
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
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
            ' The third row pairs the b value of the tile above with this tile's h value, under
            ' the same operation rules.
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
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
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
            ' A row with no neighbour shows a slash in both operands and in its result box. The
            ' result box is also disabled, so it cannot be filled in.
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
            ' With only the anchor pair there is nothing to add up, so the total box is also
            ' marked with a slash and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of a filled row gets nombrechiffre
            ' followed by " x" as a prefix. Rows without a pair keep their labels.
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
        ' Second mode, tried only when the first did not snap. The target spot is 30 pixels to the
        ' left of a placed odd tile, and that tile's g edge meets this tile's d edge.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle50_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The same window of 10 pixels either way, centred on ctrl.Left -
                                ' 30. Example: an anchor at Left 100 gives a target of 70; a drop
                                ' at Left 62 differs by -8 and snaps to 70.
                                If (triangle50_6.Top) - (ctrl.Top) <= 10 And (triangle50_6.Top) - (ctrl.Top) >= -10 And (triangle50_6.Left) - (ctrl.Left - 30) <= 10 And (triangle50_6.Left) - (ctrl.Left - 30) >= -10 Then
                                    ' The anchor's g edge accepts only colour codes 1 and 4, as in
                                    ' the neighbour check of mode one.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle50_6.Top = ctrl.Top
                                        triangle50_6.Left = ctrl.Left - 30
                                        triangle50_6.Enabled = False
                                        trg2 = 1
                                        ' gauche records a left-side placement. This handler sets
                                        ' it but never resets it, so it keeps its value across
                                        ' later releases.
                                        gauche = 1
                                    Else
                                        ' The drop is rejected before any snap: the tile goes home
                                        ' without touching Enabled, and the handler ends.
                                        triangle50_6.Top = triangle50_1.Top
                                        triangle50_6.Left = triangle50_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The second pair in this mode is a placed odd tile exactly 30 pixels further left,
            ' whose d edge faces this tile's g edge.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' Example: this tile snapped at Left 70 matches a placed tile
                                    ' at Left 40 that has the same Top.
                                    If (triangle50_6.Left - 30 = ctrl2.Left) And (triangle50_6.Top = ctrl2.Top) Then
                                        ' Any colour code from 1 to 4 is accepted on the
                                        ' neighbour's d edge, just as on an anchor's d edge.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle50_6.Top = triangle50_1.Top
                                            triangle50_6.Left = triangle50_1.Left
                                            triangle50_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The tile above is checked exactly as in mode one, and it fills the shared chiffre4b
            ' together with trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If (triangle50_6.Top - 53) = ctrl3.Top And (triangle50_6.Left) = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle50_6.Top = triangle50_1.Top
                                            triangle50_6.Left = triangle50_1.Left
                                            triangle50_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap guard is repeated for the position taken to the left of the anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle50_6.Top = ctrl4.Top) And (triangle50_6.Left = ctrl4.Left) And (ctrl4.Name <> "triangle50_6") Then
                                    triangle50_6.Enabled = True
                                    triangle50_6.Top = triangle50_1.Top
                                    triangle50_6.Left = triangle50_1.Left
                                    triangle50_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Rows for mode two pair the anchor's g value with chiffre1d, the left neighbour's d
            ' value with chiffre1g, and the b value of the tile above with chiffre1h.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                ' The ordering rules match the first form: the anchor's value comes first for
                ' addition, the larger value first for subtraction and division, and a random
                ' order for multiplication.
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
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
                ' The second row is filled only when the left neighbour was found.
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
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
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
                ' The third row is filled only when a tile above was found.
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
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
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
                ' Missing rows are blanked with slashes and their result boxes disabled, as in the
                ' mode one form.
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
                ' The operand labels get the same nombrechiffre prefixes, and only for rows that
                ' were filled.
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
        ' Third mode, tried only when neither side placement snapped. This tile goes 53 pixels
        ' below a placed odd tile, whose b edge meets this tile's h edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle50_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The window is 10 pixels either way around ctrl.Top + 53 and
                                ' ctrl.Left. Example: an anchor at Top 100, Left 60 and a drop at
                                ' Top 160, Left 55 give 160 - 100 - 53 = 7 and -5, so the tile
                                ' snaps to Top 153, Left 60.
                                If (triangle50_6.Top) - (ctrl.Top) - 53 <= 10 And (triangle50_6.Top) - (ctrl.Top) - 53 >= -10 And (triangle50_6.Left) - (ctrl.Left) <= 10 And (triangle50_6.Left) - (ctrl.Left) >= -10 Then
                                    ' An anchor's b edge accepts only colour codes 3 and 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle50_6.Top = ctrl.Top + 53
                                        triangle50_6.Left = ctrl.Left
                                        triangle50_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle50_6.Top = triangle50_1.Top
                                        triangle50_6.Left = triangle50_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Once the tile sits below the anchor, the side neighbours are checked: first one
            ' exactly 30 pixels to the left, through its d edge.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' Example: this tile snapped at Left 60 matches a placed tile
                                    ' at Left 30 that has the same Top.
                                    If (triangle50_6.Left - 30 = ctrl2.Left) And (triangle50_6.Top = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle50_6.Top = triangle50_1.Top
                                            triangle50_6.Left = triangle50_1.Left
                                            triangle50_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Next comes a neighbour exactly 30 pixels to the right, through its g edge. It fills
            ' chiffre4g and trh3, so in this mode the third row holds a side pair rather than a
            ' vertical one.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If (triangle50_6.Left + 30 = ctrl3.Left) And (triangle50_6.Top = ctrl3.Top) Then
                                        ' The g edge again accepts only codes 1 and 4. Any other
                                        ' code undoes the placement, re-enables the tile and ends
                                        ' the handler.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle50_6.Top = triangle50_1.Top
                                            triangle50_6.Left = triangle50_1.Left
                                            triangle50_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap guard is repeated for the position taken below the anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle50_6.Top = ctrl4.Top) And (triangle50_6.Left = ctrl4.Left) And (ctrl4.Name <> "triangle50_6") Then
                                    triangle50_6.Enabled = True
                                    triangle50_6.Top = triangle50_1.Top
                                    triangle50_6.Left = triangle50_1.Left
                                    triangle50_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Rows for mode three pair the anchor's b value with chiffre1h, the left neighbour's d
            ' value with chiffre1g, and the right neighbour's g value with chiffre1d.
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
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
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
                ' The second row is filled only when the left neighbour was found.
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
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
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
                ' The third row is filled only when the right neighbour was found, using chiffre4g
                ' and chiffre1d.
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
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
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
                ' Missing rows are blanked with slashes and their result boxes disabled, as in the
                ' other two forms.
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
        ' No mode snapped, so the tile goes back to triangle50_1's position. Its Enabled state is
        ' left as it is.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle50_6.Top = triangle50_1.Top
            triangle50_6.Left = triangle50_1.Left
        End If
        ' At most one of the three flags can be 1 here, because each later mode runs only when the
        ' earlier ones stayed 0. The counter therefore rises by one for each successful release,
        ' and compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
