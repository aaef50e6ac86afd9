' Handles the mouse release over the tile triangle25_3. A right click swaps it for triangle25_4;
' any other release tries to snap it next to a tile already placed in Panel1. Three cases are
' tried in order: to the right of a placed tile, to its left, then above it. Each case checks
' neighbour codes through couleur_triangle, reads their numbers through chiffrage, and looks for
' more neighbours. An accepted placement opens a calculseul window with up to three operations and
' bumps the counter; a rejected one returns the tile to triangle25_2's position.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Works through form-level variables rather than locals. couleur1 and chiffre name the key
    ''' passed to couleur_triangle and chiffrage, and the code then reads the answer from couleur
    ''' and from chiffred, chiffreg or chiffreh. The tr* flags record which case and which
    ''' neighbours were found, so they carry the state between the searches below.
    ''' </summary>
    Private Sub triangle25_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle25_3.MouseUpEvent
        ' A right click hides this tile and shows triangle25_4 in front. The placement logic below
        ' does not run for triangle25_3.
        If e.button = 2 Then
            triangle25_3.Visible = False
            triangle25_4.Visible = True
            triangle25_4.BringToFront()
            ' Leaving here skips the flag reset below, so the tr* flags, the chiffre* values and
            ' the counter keep whatever the previous drop left in them.
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A button value other than 1 or 2 also runs the
        ' placement logic, but leaves _mouseDown as it was.
        If e.button = 1 Then _mouseDown = False
        ' All nine flags are cleared on each drop. The case tests further down, such as "trg1 = 0
        ' And trg2 = 0", assume they start at zero, and an accepted case sets its own trg and
        ' trd/trh flags only when it finds a match.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own numbers. chiffre1g (9) is always paired with a number read
        ' from a tile on its left, chiffre1d (9) with one on its right, and chiffre1b (4) with one
        ' below it.
        chiffre1g = 9
        chiffre1d = 9
        chiffre1b = 4
        ' Case 1 looks for a placed tile that this one can sit to the right of. Names are built as
        ' triangle<a>_<b> with a from 1 to 61 and b in 2, 4, 6, so only even-suffixed tiles are
        ' candidates. Each name is matched by scanning Panel1.Controls, and the scan does not stop
        ' after a match.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed. The Top test keeps only
                        ' tiles whose Top is above socle1.Top minus one tile height
                        ' (triangle1_1.Height), so tiles lower than that are never snap targets.
                        If Not ctrl.Enabled And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from character 9 drops the eight-letter "triangle" prefix and
                            ' keeps the whole suffix, because 12 exceeds any suffix length here.
                            ' For example, "triangle12_6" becomes "coul12_6d". The "d" key is the
                            ' one read from a tile to this tile's left.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' The snap window is ±10 pixels around the slot 30 pixels right of the
                            ' candidate, at the same Top. Example: a candidate at Left 200, Top
                            ' 100 and a drop at Left 237, Top 95 give 237 − 230 = 7 and 95 − 100 =
                            ' −5. Both are inside the window, so the tile snaps to Left 230, Top
                            ' 100.
                            If triangle25_3.Top - ctrl.Top <= 10 And triangle25_3.Top - ctrl.Top >= -10 And triangle25_3.Left - (ctrl.Left + 30) <= 10 And triangle25_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' The candidate's code must be 1 or 4. Any other code sends the
                                ' tile back to triangle25_2's position and ends the handler, so no
                                ' window opens and the counter does not move.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage reads the number for the same key into chiffred.
                                    ' That number is kept as chiffre2d for row 1 of the
                                    ' calculation window.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle25_3.Top = ctrl.Top
                                    triangle25_3.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, which is the same
                                    ' test the searches apply to other tiles. The later rejection
                                    ' branches set Enabled back to True when they send it home.
                                    triangle25_3.Enabled = False
                                    trg1 = 1

                                Else
                                    triangle25_3.Top = triangle25_2.Top
                                    triangle25_3.Left = triangle25_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' After snapping, this search looks for a neighbour exactly 30 pixels to the right at the
        ' same Top, using that tile's "g" code. Exact coordinates are compared here rather than
        ' the ±10 window, so only a tile aligned to this tile's snapped position counts. A code
        ' other than 2 or 4 undoes the whole placement.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If Not ctrl2.Enabled Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Example: this tile snapped at Left 230, Top 100, so a neighbour
                                ' only counts if it sits at Left 260, Top 100.
                                If triangle25_3.Left + 30 = ctrl2.Left And triangle25_3.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 makes row 2 of the window use chiffre3g paired with
                                        ' chiffre1d.
                                        trd1 = 1


                                    Else
                                        triangle25_3.Top = triangle25_2.Top
                                        triangle25_3.Left = triangle25_2.Left
                                        triangle25_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This search looks for a neighbour directly below: exactly 53 pixels down at the same
        ' Left, checked by its "h" code (3 or 4). Example: at Top 100 the tile looks for Top 153.
        ' A match stores chiffre4h and sets trh1.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                If triangle25_3.Top + 53 = ctrl3.Top And triangle25_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle25_3.Top = triangle25_2.Top
                                        triangle25_3.Left = triangle25_2.Left
                                        triangle25_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check against disabled odd-suffixed tiles (_1, _3, _5) at exactly this tile's
        ' position. A hit undoes the snap and exits before any window opens or the counter moves.
        ' This check runs even when case 1 found nothing.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not ctrl4.Enabled Then
                            ' triangle25_3 itself has an odd suffix and is disabled once snapped.
                            ' Without the name test it would always collide with itself and every
                            ' placement would be cancelled.
                            If triangle25_3.Top = ctrl4.Top And triangle25_3.Left = ctrl4.Left And ctrl4.Name <> "triangle25_3" Then
                                triangle25_3.Enabled = True
                                triangle25_3.Top = triangle25_2.Top
                                triangle25_3.Left = triangle25_2.Left
                                triangle25_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        If trg1 = 1 Then
            ' A new calculseul is created for each accepted drop and shown before its labels are
            ' filled. Row 1 always pairs the snapped neighbour's number with this tile's own
            ' number; rows 2 and 3 are filled only when their flag is set.
            Dim calcul As New calculseul
            calcul.Show()
            ' operation picks the sign label: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives
            ' ":". Any other value leaves the operand and sign labels of every row as calculseul
            ' has them.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For "-" and ":" the larger number goes first. With chiffre2d = 3 and chiffre1g =
                ' 9, the row reads 9 - 3. When the two are equal the Else path runs, which gives
                ' the same row.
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
                ' Randomize reseeds from the system timer, and Rnd returns a value in [0, 1), so
                ' Int(2 * Rnd() + 1) is always 1 or 2. For example, Rnd 0.7 gives Int(2.4) = 2,
                ' which puts this tile's number first. The order of the "x" operands is therefore
                ' random.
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
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If
                calcul.signe1.Text = ":"

            End If
            ' Row 2 uses the right-hand neighbour found by the exact search: chiffre3g against
            ' chiffre1d, with the same ordering rules as row 1.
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
            ' Row 3 pairs the lower neighbour's chiffre4h with chiffre1b (4). For "-" and ":", the
            ' 4 goes first whenever chiffre4h is not larger.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"

                End If
            End If
            ' A row with no neighbour shows "/" in its operands and result, and its result box is
            ' disabled. When both extra rows are missing, the total box is disabled as well,
            ' leaving only row 1 active.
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
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the label pairs m1/m2, m3/m4 and m5/m6 follow rows 1, 2
            ' and 3. Each pair gets nombrechiffre followed by " x", and only for rows that were
            ' filled.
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

        ' Case 2 runs only when case 1 found nothing. It repeats the scan, but the slot lies 30
        ' pixels left of the candidate and the candidate's "g" code must be 2 or 4. Example: a
        ' candidate at Left 200 gives a slot at 170, so a drop at Left 163 is 7 pixels away and
        ' snaps to 170.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                If triangle25_3.Top - ctrl.Top <= 10 And triangle25_3.Top - ctrl.Top >= -10 And triangle25_3.Left - (ctrl.Left - 30) <= 10 And triangle25_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffreg from the right-hand candidate becomes
                                        ' chiffre2g. In the window it is always paired with
                                        ' chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle25_3.Top = ctrl.Top
                                        triangle25_3.Left = ctrl.Left - 30
                                        triangle25_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1

                                    Else
                                        triangle25_3.Top = triangle25_2.Top
                                        triangle25_3.Left = triangle25_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the tile now left of its neighbour, this search looks for another tile exactly
            ' 30 pixels further left, using that tile's "d" code (1 or 4). A match stores
            ' chiffre3d and sets trd2; any other code undoes the placement.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle25_3.Left - 30 = ctrl2.Left And triangle25_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle25_3.Top = triangle25_2.Top
                                            triangle25_3.Left = triangle25_2.Left
                                            triangle25_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The lower-neighbour search is the same as in case 1. It reuses chiffre4h and sets
            ' trh2 instead.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle25_3.Top + 53 = ctrl3.Top And triangle25_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle25_3.Top = triangle25_2.Top
                                            triangle25_3.Left = triangle25_2.Left
                                            triangle25_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as in case 1. It cancels the case-2 placement before the window
            ' is built.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle25_3.Top = ctrl4.Top And triangle25_3.Left = ctrl4.Left And ctrl4.Name <> "triangle25_3" Then
                                    triangle25_3.Enabled = True
                                    triangle25_3.Top = triangle25_2.Top
                                    triangle25_3.Left = triangle25_2.Left
                                    triangle25_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Window for case 2. Row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d with
            ' chiffre1g, and row 3 pairs chiffre4h with chiffre1b. Signs and ordering follow the
            ' same operation rules as case 1.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then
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
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = ":"

                    End If
                End If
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
        ' Case 3 runs only when neither side placement succeeded. The tile is placed 53 pixels
        ' above a candidate whose "h" code is 3 or 4. Example: a candidate at Top 200 and a drop
        ' at Top 150 give 150 − 200 + 53 = 3, which is inside the window, so the tile snaps to Top
        ' 147 at the candidate's Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                If triangle25_3.Top - ctrl.Top + 53 <= 10 And triangle25_3.Top - ctrl.Top + 53 >= -10 And triangle25_3.Left - ctrl.Left <= 10 And triangle25_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle25_3.Top = ctrl.Top - 53
                                        triangle25_3.Left = ctrl.Left
                                        triangle25_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle25_3.Top = triangle25_2.Top
                                        triangle25_3.Left = triangle25_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In case 3 a neighbour on the left is sought exactly 30 pixels away, using its "d"
            ' code (1 or 4). A match stores chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle25_3.Left - 30 = ctrl2.Left And triangle25_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle25_3.Top = triangle25_2.Top
                                            triangle25_3.Left = triangle25_2.Left
                                            triangle25_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A neighbour on the right is sought exactly 30 pixels away, using its "g" code (2 or
            ' 4). A match stores chiffre3g and also sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle25_3.Left + 30 = ctrl3.Left And triangle25_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle25_3.Top = triangle25_2.Top
                                            triangle25_3.Left = triangle25_2.Left
                                            triangle25_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle25_3.Top = ctrl4.Top And triangle25_3.Left = ctrl4.Left And ctrl4.Name <> "triangle25_3" Then
                                    triangle25_3.Enabled = True
                                    triangle25_3.Top = triangle25_2.Top
                                    triangle25_3.Left = triangle25_2.Left
                                    triangle25_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Window for case 3. Row 1 pairs chiffre2h with chiffre1b. When trd3 is set, row 2 is
            ' built from chiffre3d and chiffre1g.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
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
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = ":"

                    End If
                End If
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
        ' In a single-line If, the statements after the colon belong to the Then clause. So the
        ' counter is incremented and shown only when one of the three cases placed the tile; paths
        ' that ended with Exit Sub never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then compteurtriangle = compteurtriangle + 1 : compteur.Text = compteurtriangle
        ' No case matched, so the tile returns to triangle25_2's position, the same home every
        ' rejection branch uses. Enabled is set to False only together with a trg flag, so on this
        ' path the tile is still enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle25_3.Top = triangle25_2.Top
            triangle25_3.Left = triangle25_2.Left
        End If
    End Sub
End Class
