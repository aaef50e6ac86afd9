' Handles the release of a draggable triangle piece. It snaps the piece against pieces already
' placed in Panel1 and, when it docks, opens a calculseul window with one to three arithmetic
' rows. Pieces are found by building names "triangle<n>_<m>" and matching them against
' Panel1.Controls; a disabled control counts as placed, odd-suffix pieces are docking targets, and
' even-suffix ones are checked only for overlap. Three placements are tried in order (to the right
' of a target, to its left, below it), each only if the earlier ones failed, and each snaps the
' piece and then looks for further neighbours at exact offsets of 30 and 53 pixels. Any side whose
' colour code does not fit sends the piece back to triangle7_1's position and ends the handler
' before the counter or a calculation window is touched.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Mouse-up handler for triangle7_4. The form-level flags trg1..trh3 and the values chiffre2*,
    ''' chiffre3* and chiffre4* carry results from the position scans to the calculation window
    ''' built at the end of each branch. The helpers couleur_triangle and chiffrage are driven
    ''' through the shared fields couleur1 and chiffre, and their results are read back from couleur
    ''' and from chiffred, chiffreg or chiffreb.
    ''' </summary>
    Private Sub triangle7_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle7_4.MouseUpEvent

        If e.button = 2 Then 'clic droit de la souris
            ' The rest of the handler does not run after this swap, so it does not test
            ' triangle7_4's current position.
            triangle7_4.Visible = False
            ' Only visibility and z-order change here, so triangle7_5 appears wherever it already
            ' sits.
            triangle7_5.Visible = True
            triangle7_5.BringToFront()
            Exit Sub
        End If
        ' A left-button release ends the drag state kept in _mouseDown; any other button except
        ' the right one still falls through to the docking logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' All nine flags are cleared on each release so a previous drop cannot leave a row marked
        ' as present. trg* records the main docking of each branch, and trd* and trh* record the
        ' two extra neighbours found after it.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The three side values of this piece. Each is paired with the facing side of a neighbour
        ' in the calculation rows; for example, with addition, a docking to the right of a
        ' neighbour whose d side is 4 gives the row 4 + 5.
        chiffre1g = 5
        chiffre1d = 3
        chiffre1h = 2

        ' First attempt: place the piece just to the right of a placed odd-suffix piece. The loops
        ' generate 61 x 3 names (suffixes 1, 3, 5) and, for each name, walk the whole of
        ' Panel1.Controls to find the control carrying it.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed targets count (Enabled False), and only when the piece was
                        ' dropped higher than socle1's top minus one piece height; a drop with Top
                        ' at or below that line never docks in this scan.
                        If ctrl.Enabled = False And triangle7_4.Top < (socle1.Top - (triangle1_1.Height)) Then
                            ' Mid from position 9 strips the eight letters of "triangle", so for a
                            ' target named triangle12_3 this builds "coul12_3d", the name passed
                            ' to couleur_triangle through couleur1. The couleur value tested below
                            ' is read after that call.
                            couleur1 = "coul" & (Mid(triangle, 9, 12)) & "d"
                            couleur_triangle()
                            ' There is a tolerance of 10 pixels on both axes around the spot 30
                            ' pixels to the right of the target. A target at Left 100, Top 200
                            ' accepts drops with Left 120..140 and Top 190..210, and the snap
                            ' below moves the piece to exactly Left 130, Top 200.
                            If triangle7_4.Top - ctrl.Top <= 10 And triangle7_4.Top - ctrl.Top >= -10 And triangle7_4.Left - (ctrl.Left + 30) <= 10 And triangle7_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' On the target's d side, colour codes 3 and 4 are accepted. A
                                ' near drop onto any other code sends the piece back to
                                ' triangle7_1's position and ends the handler.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage takes the side name from chiffre, and its result
                                    ' is read from chiffred, which becomes the neighbour's operand
                                    ' in row one.
                                    chiffre = "coul" & (Mid(triangle, 9, 12)) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates lets the later scans use exact
                                    ' equality at offsets of 30 and 53 instead of a tolerance.
                                    triangle7_4.Top = ctrl.Top
                                    triangle7_4.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, which is the same test
                                    ' every scan in this handler uses to recognise placed pieces.
                                    triangle7_4.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle7_4.Top = triangle7_1.Top
                                    triangle7_4.Left = triangle7_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With the piece snapped, this looks for a second placed odd piece exactly 30 pixels
        ' further right at the same height; that piece's g side faces this piece's d side. No
        ' socle test is made, since the piece's position is already fixed.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                couleur_triangle()
                                ' Only an exact match counts: a piece at Left 130, Top 200 finds a
                                ' neighbour only at Left 160, Top 200.
                                If triangle7_4.Left + 30 = ctrl2.Left And triangle7_4.Top = ctrl2.Top Then
                                    ' On the g side, codes 2 and 4 are accepted. On a mismatch the
                                    ' piece is returned home and re-enabled, because the snap
                                    ' disabled it and a disabled piece would otherwise be treated
                                    ' as placed by these scans.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds row two of the calculation, where it is
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle7_4.Top = triangle7_1.Top
                                        triangle7_4.Left = triangle7_1.Left
                                        triangle7_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third side: a placed odd piece exactly 53 pixels above with the same Left, whose b side
        ' meets this piece's h side.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "b"
                                couleur_triangle()
                                ' For example, a piece at Top 200, Left 130 needs a neighbour at
                                ' Top 147, Left 130.
                                If triangle7_4.Top - 53 = ctrl3.Top And triangle7_4.Left = ctrl3.Left Then
                                    ' On the b side, codes 1 and 4 are accepted; any other code
                                    ' undoes the placement in the same way as the g-side check.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle3, 9, 12)) & "b"
                                        chiffrage()
                                        ' chiffre4b feeds row three, where it is paired with
                                        ' chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle7_4.Top = triangle7_1.Top
                                        triangle7_4.Left = triangle7_1.Left
                                        triangle7_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check against even-suffix pieces (2, 4, 6), which are never docking targets
        ' here. A placed one at exactly the same Top and Left means the spot is taken. The name
        ' test skips triangle7_4 itself, which is also even-suffixed and may now be disabled at
        ' that very spot. This scan runs even when trg1 is 0.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle7_4.Top = ctrl4.Top And triangle7_4.Left = ctrl4.Left And ctrl4.Name <> "triangle7_4" Then
                                ' Returning the piece home and re-enabling it before Exit Sub
                                ' means a refused drop neither opens a calculation window nor
                                ' raises the counter.
                                triangle7_4.Enabled = True
                                triangle7_4.Top = triangle7_1.Top
                                triangle7_4.Left = triangle7_1.Left
                                triangle7_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A successful right-hand docking shows a new calculseul window, starts Timer2 and sets
        ' valide to "1" before the rows are written. The window is held only in a local variable.
        If trg1 = 1 Then
            Dim calcul1 As New calculseul()
            calcul1.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation selects the sign used in every row: 1 writes "+", 2 "-", 3 "x" and 4 ":".
            ' Any other value leaves the row's operands and sign unset.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first, so with chiffre2d 4 and chiffre1g 5 the
                ' row reads 5 - 4. Equal values take the Else path, which puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the operand order is random. Rnd returns a value in [0, 1),
                ' so Int(2 * Rnd() + 1) is 1 or 2: a 1 keeps the neighbour's value first, and a 2
                ' puts this piece's value first. Randomize reseeds from the system timer on every
                ' call.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first comparison as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If

            ' Row two exists only if the right-hand neighbour was found. Its operands are
            ' chiffre3g and this piece's chiffre1d, ordered by the same rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre3g 2 and chiffre1d 3 give 3 - 2 under subtraction and 3
                    ' : 2 under division.
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"
                End If
            End If

            ' Row three pairs the upper neighbour's chiffre4b with chiffre1h, under the same
            ' operation rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4b
                    calcul1.chiffre6.Text = chiffre1h
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre4b 7 and chiffre1h 2 give 7 - 2.
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If

            ' A row without a neighbour has its operands and result filled with "/" and its result
            ' box disabled, so the window shows which rows are absent.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If
            ' When only row one is present, the total box is disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of a present row gets nombrechiffre
            ' followed by " x"; the labels of absent rows are left untouched.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Second attempt, made only if the first did not dock: place the piece just to the left of
        ' a placed odd piece. This mirrors the first branch with the sides swapped.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle7_4.Top < (socle1.Top - (triangle1_1.Height)) Then
                                ' Here the target's g side faces the piece, so the colour name
                                ' ends in "g" and codes 2 and 4 are accepted.
                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "g"
                                couleur_triangle()
                                ' The same 10-pixel tolerance applies, centred 30 pixels to the
                                ' left of the target. A target at Left 100 accepts drops with Left
                                ' 60..80 and snaps the piece to Left 70.
                                If triangle7_4.Top - ctrl.Top <= 10 And triangle7_4.Top - ctrl.Top >= -10 And triangle7_4.Left - (ctrl.Left - 30) <= 10 And triangle7_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle7_4.Top = ctrl.Top
                                        triangle7_4.Left = ctrl.Left - 30
                                        triangle7_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this branch and is not read
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle7_4.Top = triangle7_1.Top
                                        triangle7_4.Left = triangle7_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Next neighbour: a placed odd piece exactly 30 pixels further left, whose d side
            ' (codes 3 or 4) meets this piece's g side. Its value goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()
                                    ' For example, a piece snapped to Left 70 finds this neighbour
                                    ' only at Left 40 with the same Top.
                                    If triangle7_4.Left - 30 = ctrl2.Left And triangle7_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle7_4.Top = triangle7_1.Top
                                            triangle7_4.Left = triangle7_1.Left
                                            triangle7_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Upper neighbour exactly 53 pixels above, with the same rule as in the first branch;
            ' its value again goes to chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "b"
                                    couleur_triangle()
                                    If triangle7_4.Top - 53 = ctrl3.Top And triangle7_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle7_4.Top = triangle7_1.Top
                                            triangle7_4.Left = triangle7_1.Left
                                            triangle7_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap check as after the first branch, run again because this branch may have
            ' snapped the piece to a new spot.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle7_4.Top = ctrl4.Top And triangle7_4.Left = ctrl4.Left And ctrl4.Name <> "triangle7_4" Then
                                    triangle7_4.Enabled = True
                                    triangle7_4.Top = triangle7_1.Top
                                    triangle7_4.Left = triangle7_1.Left
                                    triangle7_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Calculation window for the left-hand docking. Row one pairs chiffre2g with
            ' chiffre1d, row two chiffre3d with chiffre1g, and row three chiffre4b with chiffre1h,
            ' each using the operand-order rules of the first branch.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul()
                calcul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2g 6 and chiffre1d 3 give 6 - 3, while chiffre2g 1 gives
                    ' 3 - 1.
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

                ' Absent rows and the total are blanked with "/" and disabled exactly as in the
                ' first branch.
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

        ' Third attempt, made only when neither side docking happened: place the piece directly
        ' below a placed odd piece.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle7_4.Top < (socle1.Top - (triangle1_1.Height)) Then
                                ' Here the target's b side faces the piece, so codes 1 and 4 are
                                ' accepted.
                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "b"
                                couleur_triangle()
                                ' The tolerance is centred 53 pixels below the target. A target at
                                ' Top 200, Left 100 accepts drops with Top 243..263 and Left
                                ' 90..110, and the piece snaps to Top 253, Left 100.
                                If triangle7_4.Top - ctrl.Top - 53 <= 10 And triangle7_4.Top - ctrl.Top - 53 >= -10 And triangle7_4.Left - ctrl.Left <= 10 And triangle7_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle7_4.Top = ctrl.Top + 53
                                        triangle7_4.Left = ctrl.Left
                                        triangle7_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle7_4.Top = triangle7_1.Top
                                        triangle7_4.Left = triangle7_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Once the piece sits below the target, its side neighbours are checked. The first is
            ' a placed odd piece exactly 30 pixels to the left, whose d side must be 3 or 4; its
            ' value goes to chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()
                                    ' For example, a piece snapped to Left 100, Top 253 needs this
                                    ' neighbour at Left 70, Top 253.
                                    If triangle7_4.Left - 30 = ctrl2.Left And triangle7_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle7_4.Top = triangle7_1.Top
                                            triangle7_4.Left = triangle7_1.Left
                                            triangle7_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The second is a placed odd piece exactly 30 pixels to the right, whose g side must
            ' be 2 or 4. Its value goes to chiffre4g, and in this branch trh3 marks that
            ' right-hand neighbour rather than an upper one.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "g"
                                    couleur_triangle()
                                    If triangle7_4.Left + 30 = ctrl3.Left And triangle7_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle7_4.Top = triangle7_1.Top
                                            triangle7_4.Left = triangle7_1.Left
                                            triangle7_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The overlap check runs once more for this branch's snapped position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle7_4.Top = ctrl4.Top And triangle7_4.Left = ctrl4.Left And ctrl4.Name <> "triangle7_4" Then
                                    triangle7_4.Enabled = True
                                    triangle7_4.Top = triangle7_1.Top
                                    triangle7_4.Left = triangle7_1.Left
                                    triangle7_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Calculation window for the docking below a target. Row one pairs chiffre2b with
            ' chiffre1h, row two chiffre3d with chiffre1g, and row three chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul()
                calcul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2b 4 and chiffre1h 2 give 4 - 2 under subtraction and 4
                    ' : 2 under division.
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

                ' Blanking of absent rows and the total follows the same pattern as the other two
                ' branches.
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

        ' A drop that docked nowhere leaves the piece where it was released and still enabled,
        ' with neither the counter nor any window changed.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle7_4.Top = triangle7_4.Top
            triangle7_4.Left = triangle7_4.Left

        End If


        ' compteurtriangle counts successful dockings across releases. Only one of trg1, trg2 and
        ' trg3 can be 1, because each later branch runs only when the earlier flags are 0, so each
        ' release adds at most one.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
