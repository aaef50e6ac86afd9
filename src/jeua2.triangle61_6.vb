' Handles the mouse release on the movable piece triangle61_6 inside Panel1. A right click swaps
' it for triangle61_1. Otherwise the piece tries to snap against a placed odd-numbered piece, in
' this order: to its right, then to its left, then beneath it, and it stops at the first attempt
' that succeeds. After a snap it reads the edge values of up to two more touching pieces and
' rejects any overlap with a placed even-numbered piece. It then opens a calculseul form with one
' arithmetic row per touching edge. Data moves through the shared couleur1, couleur, chiffre and
' chiffre* values, so couleur_triangle and chiffrage are always called right after their input
' name is set.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on each button release over the piece. The counter at the end only rises when a snap
    ''' attempt succeeded and no later check refused the placement, because every refusal leaves
    ''' through Exit Sub before reaching it.
    ''' </summary>
    Private Sub triangle61_6_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle61_6.MouseUpEvent
        ' A right click hides this piece and shows triangle61_1 in its place. The placement checks
        ' below do not run for triangle61_6.
        If e.button = 2 Then
            triangle61_6.Visible = False

            triangle61_1.Visible = True
            ' BringToFront raises triangle61_1 in the panel's z-order so it draws above any
            ' controls it overlaps.
            triangle61_1.BringToFront()
            ' Leaving here means a right click never resets the flags, opens a form or touches the
            ' counter.
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only a left release clears _mouseDown; any other button value leaves it as it was.
            _mouseDown = False
        End If
        ' The trg flags record which of the three snap attempts succeeded, and the trd and trh
        ' flags record which extra neighbours were found. Clearing all nine first means only this
        ' release decides which form rows are filled and whether the counter moves.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own edge values. chiffre1g is paired with the d value of a
        ' neighbour 30 px to the left, chiffre1d with the g value of a neighbour 30 px to the
        ' right, and chiffre1h with the b value of a neighbour 53 px above.
        chiffre1g = 1
        chiffre1d = 5
        chiffre1h = 6

        ' First attempt: place this piece directly to the right of a placed odd-numbered piece.
        ' Each name triangle1_1 to triangle61_5 with suffix 1, 3 or 5 is built and matched by Name
        ' against every control in Panel1, so each name costs a full scan of the panel.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces. The release must also be
                        ' higher than socle1's top minus one piece height; a drop at or below that
                        ' line skips this snapping loop entirely.
                        If ctrl.Enabled = False And triangle61_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the eight letters of "triangle", so
                            ' triangle12_3 gives couleur1 = "coul12_3d", which names the d entry
                            ' of that piece.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for every placed candidate, before the
                            ' distance test, and couleur is read only after it returns.
                            couleur_triangle()
                            ' Accepts a release within 10 px, both vertically and horizontally, of
                            ' the spot 30 px right of ctrl. Example: ctrl at Left 100, Top 200 and
                            ' this piece released at Left 136, Top 195 gives 136 - 130 = 6 and 195
                            ' - 200 = -5. Both are inside the window, so the piece snaps to Left
                            ' 130, Top 200.
                            If triangle61_6.Top - ctrl.Top <= 10 And triangle61_6.Top - ctrl.Top >= -10 And triangle61_6.Left - (ctrl.Left + 30) <= 10 And triangle61_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Any couleur from 1 to 4 allows the attachment; any other value
                                ' refuses the drop at once.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffrage works from the chiffre name set here. Its d result
                                    ' is copied into chiffre2d straight away, before a later
                                    ' chiffrage call can change chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle61_6.Top = ctrl.Top
                                    triangle61_6.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed, which is why the
                                    ' overlap scans further down must skip its own name. The loop
                                    ' keeps going after a snap, so a later candidate within 10 px
                                    ' of the new position can move the piece again and overwrite
                                    ' chiffre2d.
                                    triangle61_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A refused drop sends the piece back to triangle61_1's
                                    ' position and leaves the flags and the counter untouched.
                                    triangle61_6.Top = triangle61_1.Top
                                    triangle61_6.Left = triangle61_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Right-hand neighbour: a placed odd piece exactly 30 px to the right and level with this
        ' one contributes its g value, which is paired with chiffre1d in the second row. Exact
        ' equality is used here instead of the 10 px window, so only a piece at precisely that
        ' offset counts.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle61_6.Left + 30 = ctrl2.Left And triangle61_6.Top = ctrl2.Top Then
                                    ' Only couleur 2 or 4 accepts a neighbour on this side. Any
                                    ' other value undoes the placement and exits before the form
                                    ' opens.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle61_6.Top = triangle61_1.Top
                                        triangle61_6.Left = triangle61_1.Left
                                        ' Re-enabling undoes the disabling done at the snap, so
                                        ' the piece returns home in the unplaced state.
                                        triangle61_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Neighbour above: a placed odd piece at the same Left whose Top is exactly 53 less
        ' contributes its b value, paired with chiffre1h. Only couleur 3 or 4 accepts it.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: with this piece snapped to Top 253, Left 130, a placed
                                ' piece at Top 200, Left 130 matches.
                                If triangle61_6.Top - 53 = ctrl3.Top And triangle61_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle61_6.Top = triangle61_1.Top
                                        triangle61_6.Left = triangle61_1.Left
                                        triangle61_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check: any placed even-numbered piece (suffix 2, 4 or 6) at exactly this
        ' position refuses the drop. The name test excludes triangle61_6 itself, which is disabled
        ' after snapping and would otherwise always match its own position. This check runs even
        ' when the first attempt did not snap.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle61_6.Top = ctrl4.Top And triangle61_6.Left = ctrl4.Left And ctrl4.Name <> "triangle61_6" Then
                                triangle61_6.Enabled = True
                                triangle61_6.Top = triangle61_1.Top
                                triangle61_6.Left = triangle61_1.Left
                                triangle61_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' One calculseul form is opened for a successful placement and filled while already shown.
        ' Its first row pairs chiffre2d with chiffre1g, its second chiffre3g with chiffre1d, and
        ' its third chiffre4b with chiffre1h. An operation outside 1 to 4 sets none of the number
        ' or sign boxes below.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul()
            calculseul1.Show()
            If operation = 1 Then
                ' Addition keeps a fixed order: the neighbour's value first, then this piece's
                ' value.
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first so the difference is not negative. With
                ' chiffre1g = 1 and chiffre2d holding 4, the row reads 4 - 1; chiffre1g comes
                ' first only when chiffre2d is not greater than it.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd lies in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1 or 2 with
                ' equal odds. For example, Rnd 0.7 gives 2.4, then 2, which puts chiffre1g first.
                ' Randomize with no argument reseeds from the system timer before each draw.
                Randomize()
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
                ' Division also puts the larger value first, so the quotient is at least 1.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If

            ' The second row is filled only when a right-hand neighbour was found, with the same
            ' ordering rules as the first row.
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

            ' The third row is filled only when a neighbour above was found, pairing its b value
            ' with chiffre1h.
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

            ' A row with no neighbour shows "/" in both number boxes and in its result box, and
            ' the result box is disabled so no answer can be typed there.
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
            ' The total is blanked only when the first row is the only calculation; with one or
            ' two extra rows it stays open.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown operand gets a "nombrechiffre x" label. Labels
            ' m3 to m6 are set only for rows that have a neighbour, so blanked rows keep whatever
            ' the form gave them.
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


        ' Second attempt, tried only if the first found no spot: place this piece directly to the
        ' left of a placed odd piece, 30 px before ctrl.Left, reading the candidate's g entry.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle61_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: ctrl at Left 100, Top 200 and a release at Left 65, Top
                                ' 208 gives 65 - 70 = -5 and 208 - 200 = 8. Both are within 10 px,
                                ' so the piece snaps to Left 70, Top 200.
                                If triangle61_6.Top - ctrl.Top <= 10 And triangle61_6.Top - ctrl.Top >= -10 And triangle61_6.Left - (ctrl.Left - 30) <= 10 And triangle61_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Only couleur 2 or 4 accepts this side, the same set the
                                    ' first attempt requires of a right-hand neighbour.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle61_6.Top = ctrl.Top
                                        triangle61_6.Left = ctrl.Left - 30
                                        triangle61_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path and is not cleared
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle61_6.Top = triangle61_1.Top
                                        triangle61_6.Left = triangle61_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left-hand neighbour: a placed odd piece exactly 30 px to the left contributes its d
            ' value with any couleur from 1 to 4. It is paired with chiffre1g in the second row.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle61_6.Left - 30 = ctrl2.Left And triangle61_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle61_6.Top = triangle61_1.Top
                                            triangle61_6.Left = triangle61_1.Left
                                            triangle61_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Neighbour above, as in the first attempt: same Left, a Top exactly 53 less, couleur
            ' 3 or 4, and the value stored in chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle61_6.Top - 53 = ctrl3.Top And triangle61_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle61_6.Top = triangle61_1.Top
                                            triangle61_6.Left = triangle61_1.Left
                                            triangle61_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap refusal as in the first attempt. It runs whether or not this attempt
            ' snapped, but only while trg1 is 0.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle61_6.Top = ctrl4.Top And triangle61_6.Left = ctrl4.Left And ctrl4.Name <> "triangle61_6" Then
                                    triangle61_6.Enabled = True
                                    triangle61_6.Top = triangle61_1.Top
                                    triangle61_6.Left = triangle61_1.Left
                                    triangle61_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Rows here pair chiffre2g with chiffre1d, chiffre3d with chiffre1g, and chiffre4b
            ' with chiffre1h. The ordering and sign rules are the same as in the first form.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul()
                calculseul2.Show()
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
                    ' The order is drawn once per row, so the rows of one form can come out in
                    ' different orders.
                    Randomize()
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
                        Randomize()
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
                        Randomize()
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

                ' Blanking works as for the first form, keyed on trd2 and trh2.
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
                ' Labels follow the same rule as the first form: m1 and m2 always, and the other
                ' pairs only for filled rows.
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


        ' Third attempt, tried only if neither side attempt snapped: place this piece directly
        ' under a placed odd piece, 53 px below its Top, reading the candidate's b entry. Couleur
        ' 3 or 4 is required.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle61_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is centred on ctrl.Top + 53 at ctrl.Left. Example:
                                ' ctrl at Top 200, Left 100 and a release at Top 260, Left 97
                                ' gives 260 - 200 - 53 = 7 and 97 - 100 = -3, so the piece snaps
                                ' to Top 253, Left 100.
                                If triangle61_6.Top - ctrl.Top - 53 <= 10 And triangle61_6.Top - ctrl.Top - 53 >= -10 And triangle61_6.Left - ctrl.Left <= 10 And triangle61_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle61_6.Top = ctrl.Top + 53
                                        triangle61_6.Left = ctrl.Left
                                        triangle61_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle61_6.Top = triangle61_1.Top
                                        triangle61_6.Left = triangle61_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' From under the piece above, a neighbour 30 px to the left gives its d value into
            ' chiffre3d and sets trd3. That value is matched to chiffre1g in the second row.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle61_6.Left - 30 = ctrl2.Left And triangle61_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle61_6.Top = triangle61_1.Top
                                            triangle61_6.Left = triangle61_1.Left
                                            triangle61_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' A neighbour 30 px to the right gives its g value into chiffre4g. In this attempt
            ' trh3 marks that right-hand side, not a piece above, because the piece above is the
            ' one snapped to.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle61_6.Left + 30 = ctrl3.Left And triangle61_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle61_6.Top = triangle61_1.Top
                                            triangle61_6.Left = triangle61_1.Left
                                            triangle61_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap refusal as the other attempts, run only when both side attempts failed.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle61_6.Top = ctrl4.Top And triangle61_6.Left = ctrl4.Left And ctrl4.Name <> "triangle61_6" Then
                                    triangle61_6.Enabled = True
                                    triangle61_6.Top = triangle61_1.Top
                                    triangle61_6.Left = triangle61_1.Left
                                    triangle61_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Rows here pair chiffre2b with chiffre1h, chiffre3d with chiffre1g, and chiffre4g
            ' with chiffre1d.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul()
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
                        Randomize()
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

                ' This third row uses the right-hand neighbour's g value, so unlike the other two
                ' forms it pairs with chiffre1d rather than chiffre1h.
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

                ' Blanking works as for the first form, keyed on trd3 and trh3.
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

        ' With no snap in any attempt, the piece was never disabled in this call, so only its
        ' position is reset to triangle61_1's spot.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle61_6.Top = triangle61_1.Top
            triangle61_6.Left = triangle61_1.Left

        End If
        ' Counts successful placements and shows the total in compteur. This line is reached only
        ' when no Exit Sub ran, so refused drops and overlaps never add to compteurtriangle.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
