' Handles the release of the draggable piece triangle2_6 on Panel1 by trying to dock it against
' pieces already placed, which the code marks with Enabled = False. Three placements are tried in
' turn: against the right side of a placed odd-indexed triangle, then against its left side, then
' below it. Each later attempt runs only while the earlier anchor flags are still 0. A placement
' is accepted only if the side colours read through couleur_triangle match. The numbers read
' through chiffrage are then paired with the piece's own side values in a new calculseul window of
' up to three operations. Both helpers talk only through shared fields (couleur1 and chiffre in;
' couleur, chiffred, chiffreg and chiffreb out), so each key must be set just before its call; a
' rejected or overlapping drop sends the piece back to triangle2_1's position, and an accepted one
' increments the placed-piece counter.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle2_6. For attempt N, trgN records that an
    ''' anchor was found, trdN that a second side neighbour was found and trhN that a vertical
    ''' neighbour was found. These flags and the piece's own side numbers are reset on every call,
    ''' so values from an earlier drop never reach the sums built below.
    ''' </summary>
    Private Sub triangle2_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle2_6.MouseUpEvent

        ' One result window per placement attempt. Because a later attempt is skipped once an
        ' earlier anchor flag is set, at most one of them is created per drop.
        Dim calcul As calculseul
        Dim calcul2 As calculseul
        Dim calcul3 As calculseul
        ' Right button hides this piece and shows triangle2_1 in its place, on top of the other
        ' controls. The drop handling below does not run afterwards.
        If e.button = 2 Then
            triangle2_6.Visible = False
            triangle2_1.Visible = True
            triangle2_1.BringToFront()
            Exit Sub
        End If
        ' A button code other than 1 or 2 still goes through all the docking logic below, but
        ' leaves _mouseDown unchanged.
        If e.button = 1 Then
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
        ' These are the fixed numbers on this piece's left (g), right (d) and third (h) sides.
        ' They are the partner operand for each neighbour, so a right-hand anchor's chiffre2d is
        ' paired with chiffre1g, a left-hand neighbour's number with chiffre1d, and a bottom
        ' number with chiffre1h.
        chiffre1g = 8
        chiffre1d = 5
        chiffre1h = 2
        ' Scans the names triangle1_1 to triangle61_5 with only odd second indices, so triangle2_6
        ' and the other even-indexed pieces can never be anchors. Each name costs a full pass over
        ' Panel1.Controls, 183 passes per scan. A later match in the same scan overrides an
        ' earlier one.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                ' The loop counters and the name strings are shared fields, not locals, so their
                ' last values stay visible to any code that reads them after this handler.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then


                        ' Only placed (disabled) pieces count. Docking is also refused unless this
                        ' piece's Top is above socle1.Top minus triangle1_1.Height. For example,
                        ' with socle1.Top = 500 and a height of 53, the piece's Top must be under
                        ' 447.
                        If ctrl.Enabled = False And triangle2_6.Top < (socle1.Top - triangle1_1.Height) Then

                            ' Mid from position 9 drops the eight-character prefix "triangle", so
                            ' triangle12_3 gives couleur1 = "coul12_3d". That is the key
                            ' couleur_triangle reads to set couleur for that piece's right side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' Snap zone: the piece must lie within 10 pixels, both vertically and
                            ' horizontally, of the slot 30 pixels right of the anchor's Left.
                            ' Example: an anchor at Top 100, Left 220 and a drop at Top 108, Left
                            ' 245 give differences of 8 and -5, so the piece snaps to Top 100,
                            ' Left 250.
                            If triangle2_6.Top - ctrl.Top <= 10 And triangle2_6.Top - ctrl.Top >= -10 And triangle2_6.Left - (ctrl.Left + 30) <= 10 And triangle2_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Code 4 is accepted on every side, together with 3 for a right
                                ' side, 1 for a left side and 2 for a bottom side. Any other code
                                ' rejects the whole drop.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    ' chiffrage reads the chiffre key just built and leaves the
                                    ' anchor's right-side number in chiffred. That number is kept
                                    ' in chiffre2d, which is what the result window reads.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle2_6.Top = ctrl.Top
                                    triangle2_6.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed, the same state the
                                    ' scans test for on every other piece. It is also what keeps
                                    ' the piece in place after the handler returns.
                                    triangle2_6.Enabled = False
                                    trg1 = 1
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
        ' With the piece anchored, look for a placed odd triangle exactly 30 pixels to its right
        ' on the same row. Exact equality is enough here because the snap above has already
        ' aligned the piece to the anchor's grid.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2


                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then


                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle2_6.Left + 30 = ctrl2.Left And triangle2_6.Top = ctrl2.Top Then
                                    ' The right-hand neighbour's left side must show code 1 or 4.
                                    ' A mismatch undoes the whole drop, including the snap, and
                                    ' re-enables the piece so it can be dragged again.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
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

        ' Vertical neighbour: a placed odd triangle whose Top is 53 pixels less than this piece's,
        ' at the same Left. It is compared through its b-side colour (2 or 4), and its number goes
        ' to chiffre4b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then


                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If triangle2_6.Top - 53 = ctrl3.Top And triangle2_6.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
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
        ' Overlap guard: if a placed even-indexed piece other than this one sits at exactly the
        ' same Top and Left, the drop is undone and the piece re-enabled. This runs even when no
        ' anchor was found, and it exits before any result window or counter update.
        For h = 1 To 61

            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then


                        If ctrl4.Enabled = False Then

                            ' The name test excludes this piece, because after a snap it is itself
                            ' disabled and would always match its own position.
                            If triangle2_6.Top = ctrl4.Top And triangle2_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle2_6" Then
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
        ' Builds the exercise window. Each contact that was found becomes one line of two operands
        ' and a sign, pairing the neighbour's side number with this piece's value for the touching
        ' side.
        If trg1 = 1 Then
            calcul = New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation selects the exercise: 1 is addition in a fixed order, 2 is subtraction, 3
            ' is multiplication in random order, and 4 is division. For 2 and 4, the operand that
            ' compares greater goes first. Example for 2: chiffre2d = 3 against chiffre1g = 8
            ' gives 8 - 3, so the difference is never negative.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Because Rnd() lies in [0, 1), Int(2 *
                ' Rnd() + 1) is 1 or 2, which gives each operand order an even chance.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' The second line is filled only when the right-hand neighbour was found. Its left
            ' number chiffre3g is paired with this piece's right value chiffre1d, using the same
            ' ordering rules per operation.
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
                    mul = Int(2 * Rnd() + 1)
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
            ' The third line pairs the upper neighbour's bottom number chiffre4b with this piece's
            ' chiffre1h.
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
                    mul = Int(2 * Rnd() + 1)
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
            ' A missing contact blanks its line with "/" and disables its answer box, so nothing
            ' can be entered for a pair that does not exist.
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
            ' With only the anchor's line present there is nothing to add up, so the total box is
            ' blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each active operand label gets nombrechiffre followed by
            ' " x". For example, nombrechiffre = 3 shows "3 x" in m1 and m2, and also in m3 to m6
            ' for the lines that exist.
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
        ' Second attempt, reached only when no right-side anchor was found: dock the piece to the
        ' left of a placed odd triangle, comparing that triangle's left (g) colour.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And triangle2_6.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This uses the same ±10 window as before, centred on the slot 30
                                ' pixels left of the anchor. An anchor at Left 220 accepts a piece
                                ' Left between 180 and 200 and snaps it to 190.
                                If triangle2_6.Top - ctrl.Top <= 10 And triangle2_6.Top - ctrl.Top >= -10 And triangle2_6.Left - (ctrl.Left - 30) <= 10 And triangle2_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle2_6.Top = ctrl.Top
                                        triangle2_6.Left = ctrl.Left - 30
                                        triangle2_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this attempt, so it records
                                        ' that the piece was docked on an anchor's left side.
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
            ' The second neighbour is now on the opposite side, 30 pixels to the left. Its right
            ' (d) colour is checked, and its number is kept in chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2


                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle2_6.Left - 30 = ctrl2.Left And triangle2_6.Top = ctrl2.Top Then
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

            ' The upper-neighbour check is identical to the first attempt's. It writes chiffre4b
            ' and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle2_6.Top - 53 = ctrl3.Top And triangle2_6.Left = ctrl3.Left Then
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

            ' The same overlap guard is repeated for this attempt's position, with the same early
            ' exit.
            For h = 1 To 61

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = False Then

                                If triangle2_6.Top = ctrl4.Top And triangle2_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle2_6" Then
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
            ' The window for left-side docking pairs three sets of numbers: the anchor's left
            ' number chiffre2g with this piece's right value chiffre1d, the left neighbour's
            ' chiffre3d with chiffre1g, and chiffre4b with chiffre1h.
            If trg2 = 1 Then
                calcul2 = New calculseul
                calcul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' As in the first window, subtraction and division put the operand that
                    ' compares greater first. For example, chiffre2g = 9 against chiffre1d = 5
                    ' gives 9 - 5 or 9 : 5.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If
                ' The blanking rules are the same as in the first window, applied to the trd2 and
                ' trh2 flags of this attempt.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                ' The multiple prefix follows the same rule, covering only the lines this attempt
                ' found.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third attempt, reached only when neither side docking worked: the piece is placed below
        ' a placed odd triangle, compared through that triangle's bottom (b) colour.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = False And triangle2_6.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target is 53 pixels below the anchor at the same Left, with
                                ' 10 pixels allowed either way. An anchor at Top 100 accepts a
                                ' piece Top between 143 and 163 and snaps it to 153.
                                If triangle2_6.Top - ctrl.Top - 53 <= 10 And triangle2_6.Top - ctrl.Top - 53 >= -10 And triangle2_6.Left - ctrl.Left <= 10 And triangle2_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"

                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snapping to exactly 53 below is what lets the
                                        ' exact-equality neighbour checks that follow line up with
                                        ' the grid.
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
            ' Looks for a left neighbour 30 pixels away on the piece's new row. It is checked on
            ' its right (d) side and stores its number in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2


                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle2_6.Left - 30 = ctrl2.Left And triangle2_6.Top = ctrl2.Top Then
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

            ' Looks for a right neighbour 30 pixels away, checked on its left (g) side. Its number
            ' goes to chiffre4g rather than chiffre4b, because the vertical contact is already the
            ' anchor.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle2_6.Left + 30 = ctrl3.Left And triangle2_6.Top = ctrl3.Top Then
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

            ' The overlap guard runs once more for the position below the anchor.
            For h = 1 To 61

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = False Then

                                If triangle2_6.Top = ctrl4.Top And triangle2_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle2_6" Then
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
            ' In this window the anchor's bottom number chiffre2b is paired with chiffre1h. The
            ' left neighbour fills line two against chiffre1g, and the right neighbour fills line
            ' three against chiffre1d.
            If trg3 = 1 Then
                calcul3 = New calculseul
                calcul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' For subtraction, chiffre2b = 2 against chiffre1h = 2 fails the greater-than
                    ' test, so the else branch shows 2 - 2 with chiffre1h first.
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = ":"
                End If
                ' The line for the left neighbour found in this attempt uses the same ordering
                ' rules.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If
                ' The line for the right neighbour pairs chiffre4g with this piece's right value
                ' chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If
                ' The same blanking of missing lines and of the total applies, keyed on trd3 and
                ' trh3.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' No attempt found an anchor, so the piece returns to triangle2_1's position and no window
        ' or counter change follows.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle2_6.Top = triangle2_1.Top
            triangle2_6.Left = triangle2_1.Left
        End If
        ' Each successful drop adds one to compteurtriangle, and compteur shows the running total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
