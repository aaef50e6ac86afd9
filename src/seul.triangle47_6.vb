' Handles the release of the piece triangle47_6 on Panel1. The handler tries, in turn, to snap the
' piece to the right of, to the left of, or below an already placed piece. It accepts a snap only
' when the colour codes of the touching edges fit, then checks the other sides and rejects any
' overlap with an even-numbered piece. A successful drop opens a calculseul window with one to
' three arithmetic rows, each pairing this piece's fixed edge numbers with its neighbours'
' numbers. The helpers couleur_triangle and chiffrage exchange data with the handler only through
' shared variables (couleur1/couleur, chiffre/chiffreg/chiffred/chiffreb), so each call must be
' preceded by setting its input name.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Any exit that rejects the drop puts the piece back at triangle47_1's position. A drop counts
    ''' as placed only if one of the three snap attempts succeeds and no later check undoes it.
    ''' </summary>
    Private Sub triangle47_6_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle47_6.MouseUpEvent
        ' The right button swaps this piece for triangle47_1. The handler leaves here, so the
        ' placement logic below does not run afterwards.
        If e.button = 2 Then
            triangle47_6.Visible = False
            triangle47_1.Visible = True
            triangle47_1.BringToFront()
            Exit Sub
        End If

        ' Only a left-button release ends the drag; the checks below run for any button other than
        ' the right one.
        If e.button = 1 Then _mouseDown = False
        ' The nine flags record which contacts were found. Attempt 1 uses trg1/trd1/trh1, attempt
        ' 2 uses trg2/trd2/trh2 and attempt 3 uses trg3/trd3/trh3. They must be cleared on every
        ' drop, because the final counting and the calculation rows depend on them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers carried by this piece's three edges: left 2, right 7, and the edge that
        ' meets a piece above it 3. Each calculation row pairs one of them with the number of the
        ' neighbouring edge it touches.
        chiffre1g = 2
        chiffre1d = 7
        chiffre1h = 3

        ' Attempt 1 scans the odd-numbered pieces (suffixes _1, _3, _5) of groups 1 to 61. It
        ' looks for one whose right side this piece was dropped against.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' Each built name is matched against every control in Panel1, so a name with no
                ' control simply yields no match.
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled pieces are the ones already placed. A drop is considered only
                        ' while the piece's Top is above socle1 by more than one triangle1_1
                        ' height. For example, if socle1.Top were 500 and the height 50, Top must
                        ' be below 450.
                        If ctrl.Enabled = False And triangle47_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 strips the eight letters of "triangle". For
                            ' "triangle47_1" it yields "47_1", so couleur1 becomes "coul47_1d",
                            ' the name of that piece's right-edge colour.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur_triangle takes couleur1 as its input; the test below reads
                            ' couleur after this call.
                            couleur_triangle()
                            ' Snap tolerance is 10 pixels in each direction around the slot at the
                            ' neighbour's Left + 30 and the same Top. With a neighbour at Left
                            ' 100, Top 200, a drop at Left 135, Top 195 gives differences 5 and
                            ' -5, so it qualifies.
                            If triangle47_6.Top - ctrl.Top <= 10 And triangle47_6.Top - ctrl.Top >= -10 And triangle47_6.Left - (ctrl.Left + 30) <= 10 And triangle47_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Any of the codes 1 to 4 accepts contact on the neighbour's right
                                ' edge. Any other value rejects the drop outright.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage is driven by the same edge name stored in chiffre.
                                    ' The right-edge number is then read from chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is moved exactly onto the slot. The later
                                    ' neighbour and overlap checks compare positions with strict
                                    ' equality, so they only work after this snap.
                                    triangle47_6.Top = ctrl.Top
                                    triangle47_6.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. It also makes this
                                    ' piece pass the Enabled = False tests of the scans below,
                                    ' which is why the overlap scan excludes its own name.
                                    triangle47_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A matching position with an unacceptable colour sends the
                                    ' piece back to triangle47_1's place and abandons the whole
                                    ' drop.
                                    triangle47_6.Top = triangle47_1.Top
                                    triangle47_6.Left = triangle47_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Once snapped, look for a placed piece directly to the right, exactly 30 pixels further
        ' along on the same row. Its left edge then touches this piece's right edge.
        If trg1 = 1 Then


            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's left-edge colour ("g") is the one that matters
                                ' for this contact.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Exact equality, not a tolerance, because this piece now sits on
                                ' the snapped grid. For example, with this piece at Left 130, the
                                ' neighbour must be at Left 160.
                                If triangle47_6.Left + 30 = ctrl2.Left And triangle47_6.Top = ctrl2.Top Then
                                    ' A left edge accepts only codes 1 and 4. Here a failure also
                                    ' re-enables the piece, since the snap above had disabled it.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' Stored for the second calculation row, where it is
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle47_6.Top = triangle47_1.Top
                                        triangle47_6.Left = triangle47_1.Left
                                        triangle47_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Look for a placed piece exactly 53 pixels higher at the same Left. Its "b" edge touches
        ' this piece's edge numbered by chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If triangle47_6.Top - 53 = ctrl3.Top And triangle47_6.Left = ctrl3.Left Then
                                    ' This contact accepts only codes 2 and 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        ' Stored for the third calculation row, where it is paired
                                        ' with chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle47_6.Top = triangle47_1.Top
                                        triangle47_6.Left = triangle47_1.Left
                                        triangle47_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap scan over the even-numbered pieces (_2, _4, _6). It runs whether or not a snap
        ' happened, and rejects the drop if a placed even piece occupies exactly the same
        ' position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the piece from matching itself, since it is
                            ' itself an even-numbered piece and may now be disabled.
                            If triangle47_6.Top = ctrl4.Top And triangle47_6.Left = ctrl4.Left And ctrl4.Name <> "triangle47_6" Then
                                triangle47_6.Enabled = True
                                triangle47_6.Top = triangle47_1.Top
                                triangle47_6.Left = triangle47_1.Left
                                triangle47_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Build the calculation window only when the main contact of attempt 1 was found. The
        ' first row always exists; rows two and three depend on trd1 and trh1.
        If trg1 = 1 Then

            Dim calcul_seul As calculseul = New calculseul
            calcul_seul.Show()
            ' Timer2 is started and valide.Text set to "1" each time a calculation window is
            ' opened.
            Timer2.Enabled = True
            valide.Text = "1"

            ' Row 1 pairs the neighbour's right-edge number with this piece's left number.
            ' Operation 1 is addition, written in a fixed order.
            If operation = 1 Then
                calcul_seul.chiffre1.Text = chiffre2d
                calcul_seul.chiffre2.Text = chiffre1g
                calcul_seul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, so the shown difference is never
                ' negative. For example, chiffre2d 5 and chiffre1g 2 give "5 - 2". On a tie, the
                ' else branch writes the same value twice either way.
                If chiffre2d > chiffre1g Then
                    calcul_seul.chiffre1.Text = chiffre2d
                    calcul_seul.chiffre2.Text = chiffre1g
                Else
                    calcul_seul.chiffre1.Text = chiffre1g
                    calcul_seul.chiffre2.Text = chiffre2d
                End If
                calcul_seul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. For example, Rnd 0.7 gives 2.4, which becomes 2 and puts chiffre1g first.
                ' Multiplication order is therefore shown at random.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul_seul.chiffre1.Text = chiffre2d
                    calcul_seul.chiffre2.Text = chiffre1g
                Else
                    calcul_seul.chiffre1.Text = chiffre1g
                    calcul_seul.chiffre2.Text = chiffre2d
                End If
                calcul_seul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul_seul.chiffre1.Text = chiffre2d
                    calcul_seul.chiffre2.Text = chiffre1g
                Else
                    calcul_seul.chiffre1.Text = chiffre1g
                    calcul_seul.chiffre2.Text = chiffre2d
                End If
                calcul_seul.signe1.Text = ":"
            End If

            ' Row 2 pairs the right neighbour's left-edge number with this piece's right number 7,
            ' following the same per-operation ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul_seul.chiffre3.Text = chiffre3g
                    calcul_seul.chiffre4.Text = chiffre1d
                    calcul_seul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul_seul.chiffre3.Text = chiffre3g
                        calcul_seul.chiffre4.Text = chiffre1d
                    Else
                        calcul_seul.chiffre3.Text = chiffre1d
                        calcul_seul.chiffre4.Text = chiffre3g
                    End If
                    calcul_seul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul.chiffre3.Text = chiffre3g
                        calcul_seul.chiffre4.Text = chiffre1d
                    Else
                        calcul_seul.chiffre3.Text = chiffre1d
                        calcul_seul.chiffre4.Text = chiffre3g
                    End If
                    calcul_seul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul_seul.chiffre3.Text = chiffre3g
                        calcul_seul.chiffre4.Text = chiffre1d
                    Else
                        calcul_seul.chiffre3.Text = chiffre1d
                        calcul_seul.chiffre4.Text = chiffre3g
                    End If
                    calcul_seul.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbour's "b" number with this piece's number 3.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul_seul.chiffre5.Text = chiffre4b
                    calcul_seul.chiffre6.Text = chiffre1h
                    calcul_seul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul_seul.chiffre5.Text = chiffre4b
                        calcul_seul.chiffre6.Text = chiffre1h
                    Else
                        calcul_seul.chiffre5.Text = chiffre1h
                        calcul_seul.chiffre6.Text = chiffre4b
                    End If
                    calcul_seul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul.chiffre5.Text = chiffre4b
                        calcul_seul.chiffre6.Text = chiffre1h
                    Else
                        calcul_seul.chiffre5.Text = chiffre1h
                        calcul_seul.chiffre6.Text = chiffre4b
                    End If
                    calcul_seul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul_seul.chiffre5.Text = chiffre4b
                        calcul_seul.chiffre6.Text = chiffre1h
                    Else
                        calcul_seul.chiffre5.Text = chiffre1h
                        calcul_seul.chiffre6.Text = chiffre4b
                    End If
                    calcul_seul.signe3.Text = ":"
                End If
            End If
            ' Rows with no matching contact are filled with "/" and their result box is disabled,
            ' so only rows that exist can be answered.
            If trd1 = 0 Then
                calcul_seul.chiffre3.Text = "/"
                calcul_seul.chiffre4.Text = "/"
                calcul_seul.resultat2.Text = "/"
                calcul_seul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul_seul.chiffre5.Text = "/"
                calcul_seul.chiffre6.Text = "/"
                calcul_seul.resultat3.Text = "/"
                calcul_seul.resultat3.Enabled = False
            End If
            ' With neither extra row present there is nothing to total, so the total box is
            ' disabled too.
            If trd1 = 0 And trh1 = 0 Then
                calcul_seul.total.Text = "/"
                calcul_seul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of the existing rows gets
            ' nombrechiffre followed by " x" as a prefix. The labels of absent rows are left
            ' untouched.
            If chiffremultiple = 1 Then
                calcul_seul.m1.Text = CStr(nombrechiffre) + " x"
                calcul_seul.m2.Text = CStr(nombrechiffre) + " x"
                If trd1 = 1 Then
                    calcul_seul.m3.Text = CStr(nombrechiffre) + " x"
                    calcul_seul.m4.Text = CStr(nombrechiffre) + " x"
                End If
                If trh1 = 1 Then
                    calcul_seul.m5.Text = CStr(nombrechiffre) + " x"
                    calcul_seul.m6.Text = CStr(nombrechiffre) + " x"
                End If
            End If
        End If


        ' Attempt 2 runs only when attempt 1 found no contact. It tries to place the piece to the
        ' left of a placed piece, so that this piece's right edge touches the neighbour's left
        ' edge.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle47_6.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The neighbour's left-edge colour ("g") decides this contact.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The target slot is 30 pixels left of the neighbour, with the
                                ' same 10-pixel tolerance. For a neighbour at Left 100, a drop at
                                ' Left 65 gives a difference of -5 and qualifies.
                                If triangle47_6.Top - ctrl.Top <= 10 And triangle47_6.Top - ctrl.Top >= -10 And triangle47_6.Left - (ctrl.Left - 30) <= 10 And triangle47_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' A left edge accepts only codes 1 and 4, as in attempt 1's
                                    ' second check.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle47_6.Top = ctrl.Top
                                        triangle47_6.Left = ctrl.Left - 30
                                        triangle47_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path, recording that the snap
                                        ' was made against a neighbour's left edge.
                                        gauche = 1
                                    Else
                                        triangle47_6.Top = triangle47_1.Top
                                        triangle47_6.Left = triangle47_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Once snapped, look for a placed piece exactly 30 pixels further left on the same
            ' row. Its right edge then meets this piece's left edge.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle47_6.Left - 30 = ctrl2.Left And triangle47_6.Top = ctrl2.Top Then
                                        ' A right edge accepts codes 1 to 4. The number goes to
                                        ' chiffre3d, where it is paired with chiffre1g.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle47_6.Top = triangle47_1.Top
                                            triangle47_6.Left = triangle47_1.Left
                                            triangle47_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The upper-neighbour check is identical to attempt 1's. It refills chiffre4b and sets
            ' trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle47_6.Top - 53 = ctrl3.Top And triangle47_6.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle47_6.Top = triangle47_1.Top
                                            triangle47_6.Left = triangle47_1.Left
                                            triangle47_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same exact-position overlap test against even-numbered pieces, applied to the
            ' position attempt 2 left the piece in.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_6.Top = ctrl4.Top And triangle47_6.Left = ctrl4.Left And ctrl4.Name <> "triangle47_6" Then
                                    triangle47_6.Enabled = True
                                    triangle47_6.Top = triangle47_1.Top
                                    triangle47_6.Left = triangle47_1.Left
                                    triangle47_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Window for attempt 2. Row 1 pairs the neighbour's left-edge number with this piece's
            ' right number, and row 2 pairs the left neighbour's right-edge number with this
            ' piece's left number.
            If trg2 = 1 Then

                Dim calcul_seul As calculseul = New calculseul
                calcul_seul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                ' The ordering rules per operation match attempt 1: fixed for +, larger first for
                ' - and :, random for x.
                If operation = 1 Then
                    calcul_seul.chiffre1.Text = chiffre2g
                    calcul_seul.chiffre2.Text = chiffre1d
                    calcul_seul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul_seul.chiffre1.Text = chiffre2g
                        calcul_seul.chiffre2.Text = chiffre1d
                    Else
                        calcul_seul.chiffre1.Text = chiffre1d
                        calcul_seul.chiffre2.Text = chiffre2g
                    End If
                    calcul_seul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul.chiffre1.Text = chiffre2g
                        calcul_seul.chiffre2.Text = chiffre1d
                    Else
                        calcul_seul.chiffre1.Text = chiffre1d
                        calcul_seul.chiffre2.Text = chiffre2g
                    End If
                    calcul_seul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul_seul.chiffre1.Text = chiffre2g
                        calcul_seul.chiffre2.Text = chiffre1d
                    Else
                        calcul_seul.chiffre1.Text = chiffre1d
                        calcul_seul.chiffre2.Text = chiffre2g
                    End If
                    calcul_seul.signe1.Text = ":"
                End If

                ' Row 2 exists only if a left neighbour was found in attempt 2.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul_seul.chiffre3.Text = chiffre3d
                        calcul_seul.chiffre4.Text = chiffre1g
                        calcul_seul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul.signe2.Text = ":"
                    End If
                End If

                ' Row 3 uses the upper neighbour exactly as in attempt 1.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul_seul.chiffre5.Text = chiffre4b
                        calcul_seul.chiffre6.Text = chiffre1h
                        calcul_seul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul_seul.chiffre5.Text = chiffre4b
                            calcul_seul.chiffre6.Text = chiffre1h
                        Else
                            calcul_seul.chiffre5.Text = chiffre1h
                            calcul_seul.chiffre6.Text = chiffre4b
                        End If
                        calcul_seul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul.chiffre5.Text = chiffre4b
                            calcul_seul.chiffre6.Text = chiffre1h
                        Else
                            calcul_seul.chiffre5.Text = chiffre1h
                            calcul_seul.chiffre6.Text = chiffre4b
                        End If
                        calcul_seul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul_seul.chiffre5.Text = chiffre4b
                            calcul_seul.chiffre6.Text = chiffre1h
                        Else
                            calcul_seul.chiffre5.Text = chiffre1h
                            calcul_seul.chiffre6.Text = chiffre4b
                        End If
                        calcul_seul.signe3.Text = ":"
                    End If
                End If
                ' Blank out and disable the rows attempt 2 did not find, just as attempt 1 does.
                If trd2 = 0 Then
                    calcul_seul.chiffre3.Text = "/"
                    calcul_seul.chiffre4.Text = "/"
                    calcul_seul.resultat2.Text = "/"
                    calcul_seul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul_seul.chiffre5.Text = "/"
                    calcul_seul.chiffre6.Text = "/"
                    calcul_seul.resultat3.Text = "/"
                    calcul_seul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul_seul.total.Text = "/"
                    calcul_seul.total.Enabled = False
                End If
                ' The same nombrechiffre prefixes as in attempt 1, keyed on attempt 2's flags.
                If chiffremultiple = 1 Then
                    calcul_seul.m1.Text = CStr(nombrechiffre) + " x"
                    calcul_seul.m2.Text = CStr(nombrechiffre) + " x"
                    If trd2 = 1 Then
                        calcul_seul.m3.Text = CStr(nombrechiffre) + " x"
                        calcul_seul.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh2 = 1 Then
                        calcul_seul.m5.Text = CStr(nombrechiffre) + " x"
                        calcul_seul.m6.Text = CStr(nombrechiffre) + " x"
                    End If

                End If
            End If
        End If


        ' Attempt 3 runs only if neither horizontal snap succeeded. It tries to hang the piece 53
        ' pixels below a placed piece.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle47_6.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The upper neighbour's "b" edge colour decides this contact.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()

                                ' Tolerance of 10 pixels around the slot 53 pixels below the
                                ' neighbour at the same Left. With the neighbour at Top 200, a
                                ' drop at Top 258 gives 258 - 200 - 53 = 5, which qualifies.
                                If triangle47_6.Top - ctrl.Top - 53 <= 10 And triangle47_6.Top - ctrl.Top - 53 >= -10 And triangle47_6.Left - ctrl.Left <= 10 And triangle47_6.Left - ctrl.Left >= -10 Then
                                    ' This vertical contact accepts only codes 2 and 4, matching
                                    ' the upper-neighbour checks of the other attempts.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snap places the piece exactly 53 pixels below, so
                                        ' the horizontal checks that follow can use strict
                                        ' equality.
                                        triangle47_6.Top = ctrl.Top + 53
                                        triangle47_6.Left = ctrl.Left
                                        triangle47_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle47_6.Top = triangle47_1.Top
                                        triangle47_6.Left = triangle47_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Look for a left neighbour whose right edge touches this piece. Its number goes to
            ' chiffre3d under trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()

                                    If triangle47_6.Left - 30 = ctrl2.Left And triangle47_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle47_6.Top = triangle47_1.Top
                                            triangle47_6.Left = triangle47_1.Left
                                            triangle47_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' Look for a right neighbour whose left edge touches this piece. Its number goes to
            ' chiffre4g under trh3, so in this attempt row 3 holds a horizontal contact.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle47_6.Left + 30 = ctrl3.Left And triangle47_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle47_6.Top = triangle47_1.Top
                                            triangle47_6.Left = triangle47_1.Left
                                            triangle47_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The final overlap rejection, the same as in the other attempts.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_6.Top = ctrl4.Top And triangle47_6.Left = ctrl4.Left And ctrl4.Name <> "triangle47_6" Then
                                    triangle47_6.Enabled = True
                                    triangle47_6.Top = triangle47_1.Top
                                    triangle47_6.Left = triangle47_1.Left
                                    triangle47_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Window for attempt 3. Row 1 pairs the upper neighbour's "b" number with chiffre1h.
            If trg3 = 1 Then

                Dim calcul_seul As calculseul = New calculseul
                calcul_seul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                ' The same per-operation ordering rules as the first two windows.
                If operation = 1 Then
                    calcul_seul.chiffre1.Text = chiffre2b
                    calcul_seul.chiffre2.Text = chiffre1h
                    calcul_seul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul_seul.chiffre1.Text = chiffre2b
                        calcul_seul.chiffre2.Text = chiffre1h
                    Else
                        calcul_seul.chiffre1.Text = chiffre1h
                        calcul_seul.chiffre2.Text = chiffre2b
                    End If
                    calcul_seul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul_seul.chiffre1.Text = chiffre2b
                        calcul_seul.chiffre2.Text = chiffre1h
                    Else
                        calcul_seul.chiffre1.Text = chiffre1h
                        calcul_seul.chiffre2.Text = chiffre2b
                    End If
                    calcul_seul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul_seul.chiffre1.Text = chiffre2b
                        calcul_seul.chiffre2.Text = chiffre1h
                    Else
                        calcul_seul.chiffre1.Text = chiffre1h
                        calcul_seul.chiffre2.Text = chiffre2b
                    End If
                    calcul_seul.signe1.Text = ":"
                End If

                ' Row 2 pairs the left neighbour's right-edge number with this piece's left number
                ' 2.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul_seul.chiffre3.Text = chiffre3d
                        calcul_seul.chiffre4.Text = chiffre1g
                        calcul_seul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul_seul.chiffre3.Text = chiffre3d
                            calcul_seul.chiffre4.Text = chiffre1g
                        Else
                            calcul_seul.chiffre3.Text = chiffre1g
                            calcul_seul.chiffre4.Text = chiffre3d
                        End If
                        calcul_seul.signe2.Text = ":"
                    End If
                End If

                ' Row 3 pairs the right neighbour's left-edge number with this piece's right
                ' number 7.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul_seul.chiffre5.Text = chiffre4g
                        calcul_seul.chiffre6.Text = chiffre1d
                        calcul_seul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul_seul.chiffre5.Text = chiffre4g
                            calcul_seul.chiffre6.Text = chiffre1d
                        Else
                            calcul_seul.chiffre5.Text = chiffre1d
                            calcul_seul.chiffre6.Text = chiffre4g
                        End If
                        calcul_seul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul_seul.chiffre5.Text = chiffre4g
                            calcul_seul.chiffre6.Text = chiffre1d
                        Else
                            calcul_seul.chiffre5.Text = chiffre1d
                            calcul_seul.chiffre6.Text = chiffre4g
                        End If
                        calcul_seul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul_seul.chiffre5.Text = chiffre4g
                            calcul_seul.chiffre6.Text = chiffre1d
                        Else
                            calcul_seul.chiffre5.Text = chiffre1d
                            calcul_seul.chiffre6.Text = chiffre4g
                        End If
                        calcul_seul.signe3.Text = ":"
                    End If
                End If
                ' Blank out and disable the rows attempt 3 did not find, and the total when
                ' neither exists.
                If trd3 = 0 Then
                    calcul_seul.chiffre3.Text = "/"
                    calcul_seul.chiffre4.Text = "/"
                    calcul_seul.resultat2.Text = "/"
                    calcul_seul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul_seul.chiffre5.Text = "/"
                    calcul_seul.chiffre6.Text = "/"
                    calcul_seul.resultat3.Text = "/"
                    calcul_seul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul_seul.total.Text = "/"
                    calcul_seul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul_seul.m1.Text = CStr(nombrechiffre) + " x"
                    calcul_seul.m2.Text = CStr(nombrechiffre) + " x"
                    If trd3 = 1 Then
                        calcul_seul.m3.Text = CStr(nombrechiffre) + " x"
                        calcul_seul.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh3 = 1 Then
                        calcul_seul.m5.Text = CStr(nombrechiffre) + " x"
                        calcul_seul.m6.Text = CStr(nombrechiffre) + " x"
                    End If
                End If
            End If
        End If

        ' No attempt found any neighbour, so the piece returns to triangle47_1's position. Enabled
        ' is not touched because no snap disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle47_6.Top = triangle47_1.Top
            triangle47_6.Left = triangle47_1.Left
        End If
        ' A drop that reached this point with a snap counts as one more placed piece. The
        ' rejecting paths above exit before the counter can change.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
