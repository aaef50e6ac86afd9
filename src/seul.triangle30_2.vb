' Handles the release of the draggable tile triangle30_2 on Panel1. It tries to snap the tile
' beside or below a tile already placed, checks that the touching sides have compatible colour
' codes, and on success opens a calculseul window holding up to three number pairs. Three attempts
' run in order: the tile to the right of an anchor, then to its left, then below it, and each
' later attempt runs only when the earlier ones set no flag. Each attempt snaps the tile, looks
' for further neighbours at exact offsets of 30 pixels across and 53 pixels down, rejects the drop
' if an even-suffixed placed tile already sits at the same spot, then fills the calculator. Colour
' and digit lookups go through the form fields couleur1 and chiffre and the routines
' couleur_triangle and chiffrage, which leave their answers in couleur and in chiffred, chiffreg
' or chiffreb; any rejection puts the tile back at triangle30_1's position and leaves the handler
' at once.
Partial Public Class seul
    Inherits Form

    '''''''''''''''''''''''''''triangle30_2

    Private Sub triangle30_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle30_2.MouseUpEvent
        ' One calculator variable per attempt; because the attempts are made exclusive through the
        ' trg flags, at most one window is created per release.
        Dim calc, calc2, calc3 As calculseul

        ' A right-button release swaps the visible tile for triangle30_3. The placement checks below
        ' do not run for triangle30_2.
        If e.button = 2 Then
            triangle30_2.Visible = False
            triangle30_3.Visible = True
            triangle30_3.BringToFront()
            Exit Sub
        End If

        ' _mouseDown is cleared only for the left button, but the placement logic below runs for
        ' every button except the right one, which has already left.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are form fields, so they are zeroed on every release: trgN marks that
        ' attempt N snapped the tile, trdN and trhN mark that its second and third neighbour were
        ' found, and the calculator sections and the final counter read them.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0
        ' The tile's own digits for its g, d and h sides, kept in shared fields so the calculator
        ' code can pair each one with the digit on the touching side of a neighbour.
        chiffre1g = 4
        chiffre1d = 1
        chiffre1h = 9

        ' Attempt 1 scans every anchor named triangle<a>_<b> with a from 1 to 61 and odd b; an
        ' anchor counts as placed when it is disabled, and the tile must be released more than one
        ' tile height (triangle1_1.Height) above socle1's top.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle And ctrl.Enabled = False And triangle30_2.Top < socle1.Top - triangle1_1.Height Then
                        ' Mid from character 9 drops the eight letters of "triangle", so
                        ' triangle12_3 gives the key coul12_3d; couleur_triangle turns that key
                        ' into a colour code in couleur, and it runs for each placed anchor before
                        ' the distance test.
                        couleur1 = "coul" & (Mid(triangle, 9, 12)) & "d" : couleur_triangle()
                        ' The tile snaps when it lies within 10 pixels, in both axes, of the slot
                        ' 30 pixels right of the anchor. Example: anchor at Top 100, Left 200,
                        ' tile released at Top 105, Left 236: 105 - 100 = 5 and 236 - 230 = 6, so
                        ' it snaps to Top 100, Left 230.
                        If triangle30_2.Top - ctrl.Top <= 10 And triangle30_2.Top - ctrl.Top >= -10 And triangle30_2.Left - (ctrl.Left + 30) <= 10 And triangle30_2.Left - (ctrl.Left + 30) >= -10 Then
                            ' Colour code 4 is accepted on every side in this handler, while 1 is
                            ' accepted only for a d side, 3 only for g and 2 only for b; any other
                            ' code here sends the tile back and ends the handler, so no calculator
                            ' opens.
                            If couleur = 1 Or couleur = 4 Then
                                ' chiffrage reads the key in chiffre and leaves the anchor's
                                ' d-side digit in chiffred, which becomes the neighbour digit of
                                ' the first pair.
                                chiffre = "coul" & (Mid(triangle, 9, 12)) & "d" : chiffrage()
                                chiffre2d = chiffred
                                ' Snapping disables the tile, the same state the scans use to
                                ' recognise placed tiles; the For Each keeps running, so later
                                ' anchors are tested against the snapped position.
                                triangle30_2.Top = ctrl.Top : triangle30_2.Left = ctrl.Left + 30 : triangle30_2.Enabled = False : trg1 = 1
                            Else
                                triangle30_2.Top = triangle30_1.Top : triangle30_2.Left = triangle30_1.Left : Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second neighbour for attempt 1 is a placed tile exactly 30 pixels right of the snapped
        ' tile at the same Top; exact equality works because snapping has aligned the positions.
        ' Its g side must have colour 3 or 4, and its digit goes to chiffre3g.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The key uses the g side here because this neighbour's left edge
                                ' touches the tile's d side.
                                couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "g" : couleur_triangle()
                                If triangle30_2.Left + 30 = ctrl2.Left And triangle30_2.Top = ctrl2.Top Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle2, 9, 12)) & "g" : chiffrage()
                                        chiffre3g = chiffreg : trd1 = 1
                                    Else
                                        ' A neighbour with a wrong colour cancels the whole drop
                                        ' even though the tile had snapped: the tile is re-enabled
                                        ' and moved back, and trg1 is cleared by the next release.
                                        triangle30_2.Top = triangle30_1.Top : triangle30_2.Left = triangle30_1.Left : triangle30_2.Enabled = True : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third neighbour for attempt 1 is a placed tile 53 pixels above at the same Left; its b
        ' side must be colour 2 or 4, and its digit becomes chiffre4b, which pairs with chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "b" : couleur_triangle()
                                ' Example: a snapped tile at Top 153 matches a placed tile at Top
                                ' 100 in the same column.
                                If triangle30_2.Top - 53 = ctrl3.Top And triangle30_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle3, 9, 12)) & "b" : chiffrage()
                                        chiffre4b = chiffreb : trh1 = 1
                                    Else
                                        triangle30_2.Top = triangle30_1.Top : triangle30_2.Left = triangle30_1.Left : triangle30_2.Enabled = True : Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Occupancy check, run whether or not attempt 1 snapped: if a placed tile with suffix 2, 4
        ' or 6 already sits at exactly the tile's position, the drop is cancelled. The name test
        ' stops triangle30_2 from matching itself, since it is disabled once snapped.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle30_2.Top = ctrl4.Top And triangle30_2.Left = ctrl4.Left And ctrl4.Name <> "triangle30_2" Then
                                triangle30_2.Enabled = True
                                triangle30_2.Top = triangle30_1.Top : triangle30_2.Left = triangle30_1.Left
                                triangle30_2.Enabled = True : Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Attempt 1 succeeded, so a new calculseul window opens, Timer2 starts and valide becomes
        ' "1". Row 1 always pairs the anchor's d digit (chiffre2d) with this tile's g digit
        ' (chiffre1g).
        If trg1 = 1 Then
            calc = New calculseul
            calc.Show() : Timer2.Enabled = True
            valide.Text = "1"

            ' operation picks the sign. Addition puts the neighbour's digit first; subtraction and
            ' division put whichever compares greater first, so 3 against 4 shows 4 - 3 rather
            ' than 3 - 4; multiplication picks the order at random.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d : calc.chiffre2.Text = chiffre1g : calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d : calc.chiffre2.Text = chiffre1g
                Else
                    ' The trailing ": End If" closes only the inner comparison; the operation
                    ' chain continues below.
                    calc.chiffre1.Text = chiffre1g : calc.chiffre2.Text = chiffre2d : End If
                calc.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2 with equal odds; Randomize reseeds from the system timer before each draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d : calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g : calc.chiffre2.Text = chiffre2d : End If
                calc.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d : calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g : calc.chiffre2.Text = chiffre2d : End If
                ' This ": End If" closes the whole operation If/ElseIf chain for row 1.
                calc.signe1.Text = ":" : End If
            ' Row 2 pairs the right-hand neighbour's g digit (chiffre3g) with this tile's d digit
            ' (chiffre1d), using the same ordering per operation as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g : calc.chiffre4.Text = chiffre1d : calc.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g : calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d : calc.chiffre4.Text = chiffre3g : End If
                    calc.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre3.Text = chiffre3g : calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d : calc.chiffre4.Text = chiffre3g : End If
                    calc.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g : calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d : calc.chiffre4.Text = chiffre3g : End If
                    calc.signe2.Text = ":" : End If
            End If

            ' Row 3 pairs the upper neighbour's b digit (chiffre4b) with this tile's h digit
            ' (chiffre1h).
            If trh1 = 1 Then
                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4b : calc.chiffre6.Text = chiffre1h : calc.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b : calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h : calc.chiffre6.Text = chiffre4b : End If
                    calc.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre5.Text = chiffre4b : calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h : calc.chiffre6.Text = chiffre4b : End If
                    calc.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b : calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h : calc.chiffre6.Text = chiffre4b : End If
                    calc.signe3.Text = ":" : End If
            End If

            ' A row whose neighbour is missing shows "/" in both operands and its result box, and
            ' that box is disabled so nothing can be entered.
            If trd1 = 0 Then
                calc.chiffre3.Text = "/" : calc.chiffre4.Text = "/" : calc.resultat2.Text = "/" : calc.resultat2.Enabled = False : End If
            If trh1 = 0 Then
                calc.chiffre5.Text = "/" : calc.chiffre6.Text = "/" : calc.resultat3.Text = "/" : calc.resultat3.Enabled = False : End If
            ' In a single-line If every statement after Then is conditional, so total is blanked
            ' and disabled only when both extra rows are missing, leaving row 1 alone with nothing
            ' to total.
            If trd1 = 0 And trh1 = 0 Then calc.total.Text = "/" : calc.total.Enabled = False
            ' When chiffremultiple is 1, each operand label gets nombrechiffre followed by " x":
            ' m1 and m2 always, and m3/m4 and m5/m6 only for rows that exist.
            If chiffremultiple = 1 Then
                calc.m1.Text = nombrechiffre & " x" : calc.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then calc.m3.Text = nombrechiffre & " x" : calc.m4.Text = nombrechiffre & " x"
                If trh1 = 1 Then calc.m5.Text = nombrechiffre & " x" : calc.m6.Text = nombrechiffre & " x"
            End If
        End If

        ''' trg 2'''


        If trg1 = 0 Then
            ' Attempt 2 runs only when attempt 1 did not snap. Its slot is 30 pixels left of a
            ' placed anchor, so the anchor's g side touches this tile's d side and must have
            ' colour 3 or 4.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle And ctrl.Enabled = False And triangle30_2.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" & (Mid(triangle, 9, 12)) & "g" : couleur_triangle()
                            If triangle30_2.Top - ctrl.Top <= 10 And triangle30_2.Top - ctrl.Top >= -10 And triangle30_2.Left - (ctrl.Left - 30) <= 10 And triangle30_2.Left - (ctrl.Left - 30) >= -10 Then
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & (Mid(triangle, 9, 12)) & "g" : chiffrage()
                                    chiffre2g = chiffreg
                                    ' gauche is set only by this attempt and is never cleared in
                                    ' this handler.
                                    triangle30_2.Top = ctrl.Top : triangle30_2.Left = ctrl.Left - 30 : triangle30_2.Enabled = False : trg2 = 1 : gauche = 1
                                Else
                                    triangle30_2.Top = triangle30_1.Top : triangle30_2.Left = triangle30_1.Left : Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second neighbour for attempt 2 is a placed tile exactly 30 pixels further left,
            ' whose d side must be colour 1 or 4; its digit chiffre3d pairs with this tile's g
            ' digit.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d" : couleur_triangle()
                                    If triangle30_2.Left - 30 = ctrl2.Left And triangle30_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d" : chiffrage()
                                            chiffre3d = chiffred : trd2 = 1
                                        Else
                                            triangle30_2.Top = triangle30_1.Top : triangle30_2.Left = triangle30_1.Left : triangle30_2.Enabled = True : Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Third neighbour for attempt 2 uses the same upper-tile test as attempt 1 and also
            ' writes chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "b" : couleur_triangle()
                                    If triangle30_2.Top - 53 = ctrl3.Top And triangle30_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "b" : chiffrage()
                                            chiffre4b = chiffreb : trh2 = 1
                                        Else
                                            triangle30_2.Top = triangle30_1.Top : triangle30_2.Left = triangle30_1.Left : triangle30_2.Enabled = True : Exit Sub : End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same even-suffix occupancy check as in attempt 1, applied to this attempt's
            ' position; it runs even when attempt 2 did not snap.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle30_2.Top = ctrl4.Top And triangle30_2.Left = ctrl4.Left And ctrl4.Name <> "triangle30_2" Then
                                    triangle30_2.Enabled = True
                                    triangle30_2.Top = triangle30_1.Top : triangle30_2.Left = triangle30_1.Left
                                    triangle30_2.Enabled = True : Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Attempt 2's calculator pairs the anchor's g digit (chiffre2g) with chiffre1d in row
            ' 1, the far-left neighbour's d digit (chiffre3d) with chiffre1g in row 2, and
            ' chiffre4b with chiffre1h in row 3, with the same per-operation ordering.
            If trg2 = 1 Then
                calc2 = New calculseul : calc2.Show() : Timer2.Enabled = True : valide.Text = "1"
                If operation = 1 Then
                    calc2.chiffre1.Text = chiffre2g : calc2.chiffre2.Text = chiffre1d : calc2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g : calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d : calc2.chiffre2.Text = chiffre2g : End If
                    calc2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc2.chiffre1.Text = chiffre2g : calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d : calc2.chiffre2.Text = chiffre2g : End If
                    calc2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g : calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d : calc2.chiffre2.Text = chiffre2g : End If
                    calc2.signe1.Text = ":" : End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre3.Text = chiffre3d : calc2.chiffre4.Text = chiffre1g : calc2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d : calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g : calc2.chiffre4.Text = chiffre3d : End If
                        calc2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc2.chiffre3.Text = chiffre3d : calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g : calc2.chiffre4.Text = chiffre3d : End If
                        calc2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d : calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g : calc2.chiffre4.Text = chiffre3d : End If
                        calc2.signe2.Text = ":" : End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre5.Text = chiffre4b : calc2.chiffre6.Text = chiffre1h : calc2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calc2.chiffre5.Text = chiffre4b : calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h : calc2.chiffre6.Text = chiffre4b : End If
                        calc2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc2.chiffre5.Text = chiffre4b : calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h : calc2.chiffre6.Text = chiffre4b : End If
                        calc2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calc2.chiffre5.Text = chiffre4b : calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h : calc2.chiffre6.Text = chiffre4b : End If
                        calc2.signe3.Text = ":" : End If
                End If
                ' Missing rows and the total are blanked exactly as for attempt 1.
                If trd2 = 0 Then
                    calc2.chiffre3.Text = "/" : calc2.chiffre4.Text = "/" : calc2.resultat2.Text = "/" : calc2.resultat2.Enabled = False : End If
                If trh2 = 0 Then
                    calc2.chiffre5.Text = "/" : calc2.chiffre6.Text = "/" : calc2.resultat3.Text = "/" : calc2.resultat3.Enabled = False : End If
                If trd2 = 0 And trh2 = 0 Then calc2.total.Text = "/" : calc2.total.Enabled = False

                ' Operand labels are prefixed as in attempt 1, only for rows that were filled.
                If chiffremultiple = 1 Then
                    calc2.m1.Text = nombrechiffre & " x" : calc2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc2.m3.Text = nombrechiffre & " x" : calc2.m4.Text = nombrechiffre & " x" : End If
                    If trh2 = 1 Then
                        calc2.m5.Text = nombrechiffre & " x" : calc2.m6.Text = nombrechiffre & " x" : End If
                End If
            End If
        End If

        ''' trg 3'''


        If trg1 = 0 And trg2 = 0 Then
            ' Attempt 3 runs only when neither side attempt snapped. The slot is 53 pixels below a
            ' placed anchor in the same column, within 10 pixels each way, and the anchor's b side
            ' must be colour 2 or 4. Example: anchor at Top 100, Left 200, tile at Top 150, Left
            ' 204: 150 - 100 - 53 = -3 and 204 - 200 = 4 are both in range, so it snaps to Top
            ' 153, Left 200.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle And ctrl.Enabled = False And triangle30_2.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" & (Mid(triangle, 9, 12)) & "b" : couleur_triangle()
                            If triangle30_2.Top - ctrl.Top - 53 <= 10 And triangle30_2.Top - ctrl.Top - 53 >= -10 And (triangle30_2.Left - ctrl.Left <= 10 And triangle30_2.Left - ctrl.Left >= -10) Then
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & (Mid(triangle, 9, 12)) & "b" : chiffrage()
                                    chiffre2b = chiffreb : triangle30_2.Top = ctrl.Top + 53 : triangle30_2.Left = ctrl.Left : triangle30_2.Enabled = False : trg3 = 1
                                Else
                                    triangle30_2.Top = triangle30_1.Top : triangle30_2.Left = triangle30_1.Left : Exit Sub : End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second neighbour for attempt 3 is a placed tile 30 pixels left at the same Top, with
            ' its d side in colour 1 or 4; its digit chiffre3d pairs with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d" : couleur_triangle()
                                    If triangle30_2.Left - 30 = ctrl2.Left And triangle30_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d" : chiffrage()
                                            chiffre3d = chiffred : trd3 = 1
                                        Else
                                            triangle30_2.Top = triangle30_1.Top : triangle30_2.Left = triangle30_1.Left : triangle30_2.Enabled = True : Exit Sub : End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Third neighbour for attempt 3 lies 30 pixels to the right rather than above, with
            ' its g side in colour 3 or 4; it fills row 3 through chiffre4g and trh3.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "g" : couleur_triangle()
                                    If triangle30_2.Left + 30 = ctrl3.Left And triangle30_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "g" : chiffrage()
                                            chiffre4g = chiffreg : trh3 = 1
                                        Else
                                            triangle30_2.Top = triangle30_1.Top : triangle30_2.Left = triangle30_1.Left : triangle30_2.Enabled = True : Exit Sub : End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Even-suffix occupancy check for attempt 3's position, run even when it did not snap.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle30_2.Top = ctrl4.Top And triangle30_2.Left = ctrl4.Left And ctrl4.Name <> "triangle30_2" Then
                                    triangle30_2.Enabled = True
                                    triangle30_2.Top = triangle30_1.Top : triangle30_2.Left = triangle30_1.Left
                                    triangle30_2.Enabled = True : Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Attempt 3's calculator pairs the anchor's b digit (chiffre2b) with this tile's h
            ' digit (chiffre1h) in row 1, chiffre3d with chiffre1g in row 2, and chiffre4g with
            ' chiffre1d in row 3.
            If trg3 = 1 Then
                calc3 = New calculseul : calc3.Show() : Timer2.Enabled = True : valide.Text = "1"
                If operation = 1 Then
                    calc3.chiffre1.Text = chiffre2b : calc3.chiffre2.Text = chiffre1h : calc3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calc3.chiffre1.Text = chiffre2b : calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h : calc3.chiffre2.Text = chiffre2b : End If
                    calc3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc3.chiffre1.Text = chiffre2b : calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h : calc3.chiffre2.Text = chiffre2b : End If
                    calc3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calc3.chiffre1.Text = chiffre2b : calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h : calc3.chiffre2.Text = chiffre2b : End If
                    calc3.signe1.Text = ":" : End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre3.Text = chiffre3d : calc3.chiffre4.Text = chiffre1g : calc3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d : calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g : calc3.chiffre4.Text = chiffre3d : End If
                        calc3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc3.chiffre3.Text = chiffre3d : calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g : calc3.chiffre4.Text = chiffre3d : End If
                        calc3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d : calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g : calc3.chiffre4.Text = chiffre3d : End If
                        calc3.signe2.Text = ":" : End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre5.Text = chiffre4g : calc3.chiffre6.Text = chiffre1d : calc3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calc3.chiffre5.Text = chiffre4g : calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d : calc3.chiffre6.Text = chiffre4g : End If
                        calc3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc3.chiffre5.Text = chiffre4g : calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d : calc3.chiffre6.Text = chiffre4g : End If
                        calc3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calc3.chiffre5.Text = chiffre4g : calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d : calc3.chiffre6.Text = chiffre4g : End If
                        calc3.signe3.Text = ":" : End If
                End If
                ' Missing rows and the total are blanked as in the other attempts.
                If trd3 = 0 Then
                    calc3.chiffre3.Text = "/" : calc3.chiffre4.Text = "/" : calc3.resultat2.Text = "/" : calc3.resultat2.Enabled = False : End If
                If trh3 = 0 Then
                    calc3.chiffre5.Text = "/" : calc3.chiffre6.Text = "/" : calc3.resultat3.Text = "/" : calc3.resultat3.Enabled = False : End If
                If trd3 = 0 And trh3 = 0 Then calc3.total.Text = "/" : calc3.total.Enabled = False
                If chiffremultiple = 1 Then
                    calc3.m1.Text = nombrechiffre & " x" : calc3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then calc3.m3.Text = nombrechiffre & " x" : calc3.m4.Text = nombrechiffre & " x"
                    If trh3 = 1 Then calc3.m5.Text = nombrechiffre & " x" : calc3.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' A release that snapped nowhere returns the tile to triangle30_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle30_2.Top = triangle30_1.Top : triangle30_2.Left = triangle30_1.Left
        End If
        ' Each successful placement increments compteurtriangle and shows it in compteur; a drop
        ' that snapped and was then cancelled exits earlier, so it is never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then compteurtriangle = compteurtriangle + 1 : compteur.Text = compteurtriangle
    End Sub
End Class
