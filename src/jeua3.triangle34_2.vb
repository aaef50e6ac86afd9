' Handles the release of the draggable piece triangle34_2 on Panel1. It tries to snap the piece
' beside a piece that is already placed (disabled), then checks the couleur codes of every
' touching side. If the drop is accepted, it opens a calculseul form whose one to three rows pair
' the piece's own side numbers with the touching sides' numbers. Three anchor cases are tried in
' order: an anchor to the left, then one to the right, then one above, and each case runs only if
' no earlier case snapped. All cases share the couleur1/couleur and chiffre hand-off through
' couleur_triangle and chiffrage; a rejection puts the piece back at triangle34_1's position and
' leaves, while an accepted drop is counted in compteur.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Everything this handler reads and writes apart from its event arguments is state declared
    ''' outside the method: the tr flags, the chiffre values, couleur, mul, gauche and
    ''' compteurtriangle. Other code sees whatever this handler leaves behind.
    ''' </summary>
    Private Sub triangle34_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle34_2.MouseUpEvent
        ' A right click hides this piece and shows triangle34_3 in its place, on top. The handler
        ' leaves here, so the placement checks below do not run for triangle34_2.
        If e.button = 2 Then
            triangle34_2.Visible = False
            triangle34_3.Visible = True
            triangle34_3.BringToFront()
            Exit Sub
        End If
        ' Clears _mouseDown only on a left-button release. The placement checks below run for any
        ' button but the right one.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine flags record which contacts this drop made. trg1, trg2 and trg3 mark which
        ' anchor case snapped, and the trd/trh pair of the same number marks a second and third
        ' touching neighbour for that case. They are reset first so that matches from a previous
        ' drop cannot carry into this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own fixed side numbers. Each is shown on the calculseul form
        ' against the value of the neighbour side it touches; for example chiffre1g (2) is paired
        ' with a left neighbour's d value.
        chiffre1g = 2
        chiffre1d = 3
        chiffre1h = 8
        ' Case 1, anchor on the left. Only the odd suffixes 1, 3 and 5 are scanned, so
        ' triangle34_2 (suffix 2) can never be its own anchor. Each generated name is looked up by
        ' walking all of Panel1.Controls, so a name with no matching control is simply skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' A name is built as prefix, number, underscore and suffix; for example a = 12 and
                ' b = 3 give triangle12_3.
                triangle = "triangle" & CStr(a) & "_" & CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is treated as a piece already on the board. The
                        ' height test limits the anchor search to drops more than one triangle1_1
                        ' height above socle1's top. A lower drop matches no anchor and, if no
                        ' case snaps, is sent back at the end.
                        If ctrl.Enabled = False And triangle34_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-letter "triangle" prefix, so
                            ' triangle12_3 gives the key "coul12_3d", naming that piece's d side.
                            ' couleur_triangle runs for every placed piece, whether or not it lies
                            ' near the drop. The couleur test below reads the value as it stands
                            ' after that call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' The snap tolerance is 10 on each axis around the slot just right of
                            ' the anchor, (anchor.Left + 30, anchor.Top). Example: an anchor at
                            ' Left 100, Top 200 and a drop at Left 137, Top 205 give 137 - 130 = 7
                            ' and 205 - 200 = 5. Both are within 10, so the piece snaps.
                            If triangle34_2.Top - ctrl.Top <= 10 And triangle34_2.Top - ctrl.Top >= (-10) And triangle34_2.Left - (ctrl.Left + 30) <= 10 And triangle34_2.Left - (ctrl.Left + 30) >= (-10) Then
                                ' Codes 2 and 4 accept contact with the anchor's d side. Any other
                                ' code rejects the whole drop before any form is built or any
                                ' count is made.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage runs with chiffre naming the anchor's d side, and
                                    ' the result is taken from chiffred as chiffre2d, the
                                    ' neighbour operand of the first row.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece takes the anchor's exact Top and exactly
                                    ' anchor.Left + 30. That exact position is what lets the
                                    ' neighbour checks below compare coordinates with equality
                                    ' rather than a tolerance.
                                    triangle34_2.Top = ctrl.Top
                                    triangle34_2.Left = ctrl.Left + 30
                                    ' Disabling the piece gives it the same placed mark that these
                                    ' scans test for. The scan keeps running after a snap, so a
                                    ' later control in scan order can still be tested against the
                                    ' new position.
                                    triangle34_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejected anchor sends the piece back to triangle34_1's
                                    ' position, and Exit Sub skips the overlap guard, the form and
                                    ' the counter.
                                    triangle34_2.Top = triangle34_1.Top
                                    triangle34_2.Left = triangle34_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second contact for case 1: a placed piece whose Left is exactly 30 more and whose Top is
        ' equal touches the piece's right side. For example, a piece snapped at Left 130 looks for
        ' a neighbour at Left 160 with the same Top.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The right neighbour faces the piece with its g side, so its key
                                ' ends in "g" and only codes 3 or 4 pass.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle34_2.Left + 30 = ctrl2.Left And triangle34_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre3g is later paired with chiffre1d on the form's
                                        ' second row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A conflicting right neighbour undoes the whole drop. The
                                        ' piece returns to triangle34_1's position and is enabled
                                        ' again so it can be dragged anew, and the anchor match is
                                        ' discarded with it.
                                        triangle34_2.Top = triangle34_1.Top
                                        triangle34_2.Left = triangle34_1.Left
                                        triangle34_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third contact for case 1: a placed piece exactly 53 higher with the same Left touches
        ' the piece's h side through its own b side. Only codes 1 or 4 pass, and the match
        ' supplies chiffre4b for the third row. Example: a piece snapped at Top 200 matches a
        ' placed piece at Top 147.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                If triangle34_2.Top - 53 = ctrl3.Top And triangle34_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle34_2.Top = triangle34_1.Top
                                        triangle34_2.Left = triangle34_1.Left
                                        triangle34_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This overlap guard runs whether or not case 1 snapped. It scans the even suffixes 2, 4
        ' and 6; a placed one at exactly the piece's position means the slot is taken, so the
        ' piece is sent back and enabled. The name test excludes triangle34_2 itself, which this
        ' scan would otherwise find at its own position once disabled.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle34_2.Top = ctrl4.Top And triangle34_2.Left = ctrl4.Left And ctrl4.Name <> "triangle34_2" Then
                                triangle34_2.Enabled = True
                                triangle34_2.Top = triangle34_1.Top
                                triangle34_2.Left = triangle34_1.Left
                                triangle34_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Builds the exercise for case 1. A new calculseul form is shown first and then filled.
        ' Each touching pair becomes one row of two operands and a sign chosen by operation: 1
        ' gives +, 2 gives -, 3 gives x and 4 gives :. For any other operation value, no row's
        ' operands or sign are written.
        If trg1 = 1 Then
            Dim u As New calculseul
            u.Show()
            ' Row 1 pairs the left anchor's chiffre2d with the piece's own chiffre1g. Addition
            ' always puts the neighbour's value first.
            If operation = 1 Then
                u.chiffre1.Text = chiffre2d
                u.chiffre2.Text = chiffre1g
                u.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' For subtraction the larger value goes first so the difference is not
                    ' negative. For example, chiffre2d = 5 against chiffre1g = 2 shows "5 - 2".
                    ' Equal values take the else branch, which shows the same numbers.
                    If chiffre2d > chiffre1g Then
                        u.chiffre1.Text = chiffre2d
                        u.chiffre2.Text = chiffre1g
                    Else
                        u.chiffre1.Text = chiffre1g
                        u.chiffre2.Text = chiffre2d
                    End If
                    u.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' The multiplication order is random. Rnd returns a value in [0, 1), so
                        ' Int(2 * Rnd() + 1) is either 1 or 2. A result of 1 puts the neighbour's
                        ' value first and 2 puts the piece's own value first.
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            u.chiffre1.Text = chiffre2d
                            u.chiffre2.Text = chiffre1g
                        Else
                            u.chiffre1.Text = chiffre1g
                            u.chiffre2.Text = chiffre2d
                        End If
                        u.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            ' Division also puts the larger value first. For example, a neighbour
                            ' value of 1 against chiffre1g = 2 shows "2 : 1".
                            If chiffre2d > chiffre1g Then
                                u.chiffre1.Text = chiffre2d
                                u.chiffre2.Text = chiffre1g
                            Else
                                u.chiffre1.Text = chiffre1g
                                u.chiffre2.Text = chiffre2d
                            End If
                            u.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' Row 2 is filled only when a right neighbour was matched. It pairs that neighbour's
            ' chiffre3g with chiffre1d under the same ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    u.chiffre3.Text = chiffre3g
                    u.chiffre4.Text = chiffre1d
                    u.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            u.chiffre3.Text = chiffre3g
                            u.chiffre4.Text = chiffre1d
                        Else
                            u.chiffre3.Text = chiffre1d
                            u.chiffre4.Text = chiffre3g
                        End If
                        u.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                u.chiffre3.Text = chiffre3g
                                u.chiffre4.Text = chiffre1d
                            Else
                                u.chiffre3.Text = chiffre1d
                                u.chiffre4.Text = chiffre3g
                            End If
                            u.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    u.chiffre3.Text = chiffre3g
                                    u.chiffre4.Text = chiffre1d
                                Else
                                    u.chiffre3.Text = chiffre1d
                                    u.chiffre4.Text = chiffre3g
                                End If
                                u.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' Row 3 is filled only when an upper neighbour was matched. It pairs chiffre4b with
            ' chiffre1h, again with the same ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    u.chiffre5.Text = chiffre4b
                    u.chiffre6.Text = chiffre1h
                    u.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            u.chiffre5.Text = chiffre4b
                            u.chiffre6.Text = chiffre1h
                        Else
                            u.chiffre5.Text = chiffre1h
                            u.chiffre6.Text = chiffre4b
                        End If
                        u.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                u.chiffre5.Text = chiffre4b
                                u.chiffre6.Text = chiffre1h
                            Else
                                u.chiffre5.Text = chiffre1h
                                u.chiffre6.Text = chiffre4b
                            End If
                            u.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    u.chiffre5.Text = chiffre4b
                                    u.chiffre6.Text = chiffre1h
                                Else
                                    u.chiffre5.Text = chiffre1h
                                    u.chiffre6.Text = chiffre4b
                                End If
                                u.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' A row with no matching neighbour gets "/" in both operands and in its result box,
            ' and the box is disabled so only rows holding a real pair can be answered.
            If trd1 = 0 Then
                u.chiffre3.Text = "/"
                u.chiffre4.Text = "/"
                u.resultat2.Text = "/"
                u.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                u.chiffre5.Text = "/"
                u.chiffre6.Text = "/"
                u.resultat3.Text = "/"
                u.resultat3.Enabled = False
            End If
            ' When only row 1 is active, the total box is also set to "/" and disabled. It stays
            ' usable only when at least two rows are filled.
            If trd1 = 0 And trh1 = 0 Then
                u.total.Text = "/"
                u.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the operand labels of each active row show nombrechiffre
            ' followed by " x"; for example, 10 gives "10 x". Labels of inactive rows are not
            ' touched.
            If chiffremultiple = 1 Then
                u.m1.Text = CStr(nombrechiffre) & " x"
                u.m2.Text = CStr(nombrechiffre) & " x"
                If trd1 = 1 Then
                    u.m3.Text = CStr(nombrechiffre) & " x"
                    u.m4.Text = CStr(nombrechiffre) & " x"
                End If
                If trh1 = 1 Then
                    u.m5.Text = CStr(nombrechiffre) & " x"
                    u.m6.Text = CStr(nombrechiffre) & " x"
                End If
            End If
        End If
        ' Case 2, anchor on the right, runs only when case 1 did not snap. The piece must lie
        ' within 10 of (anchor.Left - 30, anchor.Top). The anchor meets the piece with its g side,
        ' so codes 3 or 4 pass and chiffre2g becomes the neighbour operand for row 1.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle34_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Example: an anchor at Left 130 and a drop at Left 95 give 95 -
                                ' (130 - 30) = -5, which is within tolerance, so the piece snaps
                                ' to Left 100.
                                If triangle34_2.Top - ctrl.Top <= 10 And triangle34_2.Top - ctrl.Top >= (-10) And triangle34_2.Left - (ctrl.Left - 30) <= 10 And triangle34_2.Left - (ctrl.Left - 30) >= (-10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle34_2.Top = ctrl.Top
                                        triangle34_2.Left = ctrl.Left - 30
                                        triangle34_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, and this method
                                        ' never clears it.
                                        gauche = 1
                                    Else
                                        triangle34_2.Top = triangle34_1.Top
                                        triangle34_2.Left = triangle34_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the anchor on the right, the second contact is on the left. A placed piece
            ' exactly 30 further left with the same Top faces the piece with its d side, codes 2
            ' or 4 pass, and it supplies chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle34_2.Left - 30 = ctrl2.Left And triangle34_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle34_2.Top = triangle34_1.Top
                                            triangle34_2.Left = triangle34_1.Left
                                            triangle34_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The upper contact uses the same test as in case 1: exactly 53 higher, same Left, b
            ' side, codes 1 or 4. It feeds chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle34_2.Top - 53 = ctrl3.Top And triangle34_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle34_2.Top = triangle34_1.Top
                                            triangle34_2.Left = triangle34_1.Left
                                            triangle34_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap guard is repeated here because case 2 may have moved the piece since the
            ' first guard ran.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle34_2.Top = ctrl4.Top And triangle34_2.Left = ctrl4.Left And ctrl4.Name <> "triangle34_2" Then
                                    triangle34_2.Enabled = True
                                    triangle34_2.Top = triangle34_1.Top
                                    triangle34_2.Left = triangle34_1.Left
                                    triangle34_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The case 2 form uses rows (chiffre2g, chiffre1d), (chiffre3d, chiffre1g) and
            ' (chiffre4b, chiffre1h). Each row follows the same sign and ordering rules as case 1.
            If trg2 = 1 Then
                Dim u As New calculseul
                u.Show()
                If operation = 1 Then
                    u.chiffre1.Text = chiffre2g
                    u.chiffre2.Text = chiffre1d
                    u.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' As in case 1, the larger of chiffre2g and chiffre1d is placed first for
                        ' subtraction.
                        If chiffre2g > chiffre1d Then
                            u.chiffre1.Text = chiffre2g
                            u.chiffre2.Text = chiffre1d
                        Else
                            u.chiffre1.Text = chiffre1d
                            u.chiffre2.Text = chiffre2g
                        End If
                        u.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            ' mul is drawn afresh for each row, so the rows of one form can be
                            ' ordered differently.
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                u.chiffre1.Text = chiffre2g
                                u.chiffre2.Text = chiffre1d
                            Else
                                u.chiffre1.Text = chiffre1d
                                u.chiffre2.Text = chiffre2g
                            End If
                            u.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    u.chiffre1.Text = chiffre2g
                                    u.chiffre2.Text = chiffre1d
                                Else
                                    u.chiffre1.Text = chiffre1d
                                    u.chiffre2.Text = chiffre2g
                                End If
                                u.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row 2 here pairs the left neighbour's chiffre3d with the piece's own chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        u.chiffre3.Text = chiffre3d
                        u.chiffre4.Text = chiffre1g
                        u.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                u.chiffre3.Text = chiffre3d
                                u.chiffre4.Text = chiffre1g
                            Else
                                u.chiffre3.Text = chiffre1g
                                u.chiffre4.Text = chiffre3d
                            End If
                            u.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    u.chiffre3.Text = chiffre3d
                                    u.chiffre4.Text = chiffre1g
                                Else
                                    u.chiffre3.Text = chiffre1g
                                    u.chiffre4.Text = chiffre3d
                                End If
                                u.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        u.chiffre3.Text = chiffre3d
                                        u.chiffre4.Text = chiffre1g
                                    Else
                                        u.chiffre3.Text = chiffre1g
                                        u.chiffre4.Text = chiffre3d
                                    End If
                                    u.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Row 3 pairs the upper neighbour's chiffre4b with chiffre1h, as in case 1.
                If trh2 = 1 Then
                    If operation = 1 Then
                        u.chiffre5.Text = chiffre4b
                        u.chiffre6.Text = chiffre1h
                        u.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                u.chiffre5.Text = chiffre4b
                                u.chiffre6.Text = chiffre1h
                            Else
                                u.chiffre5.Text = chiffre1h
                                u.chiffre6.Text = chiffre4b
                            End If
                            u.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    u.chiffre5.Text = chiffre4b
                                    u.chiffre6.Text = chiffre1h
                                Else
                                    u.chiffre5.Text = chiffre1h
                                    u.chiffre6.Text = chiffre4b
                                End If
                                u.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        u.chiffre5.Text = chiffre4b
                                        u.chiffre6.Text = chiffre1h
                                    Else
                                        u.chiffre5.Text = chiffre1h
                                        u.chiffre6.Text = chiffre4b
                                    End If
                                    u.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Rows without a neighbour are blanked with "/" and their result boxes disabled,
                ' as in case 1.
                If trd2 = 0 Then
                    u.chiffre3.Text = "/"
                    u.chiffre4.Text = "/"
                    u.resultat2.Text = "/"
                    u.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    u.chiffre5.Text = "/"
                    u.chiffre6.Text = "/"
                    u.resultat3.Text = "/"
                    u.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    u.total.Text = "/"
                    u.total.Enabled = False
                End If
                ' The nombrechiffre labels are applied only to rows that have a pair.
                If chiffremultiple = 1 Then
                    u.m1.Text = CStr(nombrechiffre) & " x"
                    u.m2.Text = CStr(nombrechiffre) & " x"
                    If trd2 = 1 Then
                        u.m3.Text = CStr(nombrechiffre) & " x"
                        u.m4.Text = CStr(nombrechiffre) & " x"
                    End If
                    If trh2 = 1 Then
                        u.m5.Text = CStr(nombrechiffre) & " x"
                        u.m6.Text = CStr(nombrechiffre) & " x"
                    End If
                End If
            End If


        End If
        ' Case 3, anchor above, runs only when neither side case snapped. The piece must lie
        ' within 10 of (anchor.Left, anchor.Top + 53), directly beneath the anchor. Example: an
        ' anchor at Top 147 and a drop at Top 205 give 205 - 147 - 53 = 5, so the piece snaps to
        ' Top 200.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle34_2.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's b side faces the piece's h side here, so the key
                                ' ends in "b" and codes 1 or 4 pass.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                If triangle34_2.Top - ctrl.Top - 53 <= 10 And triangle34_2.Top - ctrl.Top - 53 >= (-10) And triangle34_2.Left - ctrl.Left <= 10 And triangle34_2.Left - ctrl.Left >= (-10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        ' The piece is placed exactly 53 below the anchor, the
                                        ' same vertical step the upper-neighbour checks in cases 1
                                        ' and 2 look for.
                                        triangle34_2.Top = ctrl.Top + 53
                                        triangle34_2.Left = ctrl.Left
                                        triangle34_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle34_2.Top = triangle34_1.Top
                                        triangle34_2.Left = triangle34_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Beneath an anchor, the extra contacts are sideways. A left neighbour exactly 30 to
            ' the left meets the piece with its d side, codes 2 or 4 pass, and it gives chiffre3d
            ' and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle34_2.Left - 30 = ctrl2.Left And triangle34_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle34_2.Top = triangle34_1.Top
                                            triangle34_2.Left = triangle34_1.Left
                                            triangle34_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A right neighbour exactly 30 to the right meets the piece with its g side, codes 3
            ' or 4 pass, and it gives chiffre4g. In this case trh3 therefore marks the right
            ' contact, not an upper one.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle34_2.Left + 30 = ctrl3.Left And triangle34_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle34_2.Top = triangle34_1.Top
                                            triangle34_2.Left = triangle34_1.Left
                                            triangle34_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap guard is repeated once more for the position set by case 3.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle34_2.Top = ctrl4.Top And triangle34_2.Left = ctrl4.Left And ctrl4.Name <> "triangle34_2" Then
                                    triangle34_2.Enabled = True
                                    triangle34_2.Top = triangle34_1.Top
                                    triangle34_2.Left = triangle34_1.Left
                                    triangle34_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The case 3 form uses rows (chiffre2b, chiffre1h), (chiffre3d, chiffre1g) and
            ' (chiffre4g, chiffre1d).
            If trg3 = 1 Then
                Dim u As New calculseul
                u.Show()
                If operation = 1 Then
                    u.chiffre1.Text = chiffre2b
                    u.chiffre2.Text = chiffre1h
                    u.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' For subtraction and division, the larger of chiffre2b and chiffre1h goes
                        ' first.
                        If chiffre2b > chiffre1h Then
                            u.chiffre1.Text = chiffre2b
                            u.chiffre2.Text = chiffre1h
                        Else
                            u.chiffre1.Text = chiffre1h
                            u.chiffre2.Text = chiffre2b
                        End If
                        u.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd() + 1)
                            If mul = 1 Then
                                u.chiffre1.Text = chiffre2b
                                u.chiffre2.Text = chiffre1h
                            Else
                                u.chiffre1.Text = chiffre1h
                                u.chiffre2.Text = chiffre2b
                            End If
                            u.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    u.chiffre1.Text = chiffre2b
                                    u.chiffre2.Text = chiffre1h
                                Else
                                    u.chiffre1.Text = chiffre1h
                                    u.chiffre2.Text = chiffre2b
                                End If
                                u.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row 2 pairs the left neighbour's chiffre3d with the piece's own chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        u.chiffre3.Text = chiffre3d
                        u.chiffre4.Text = chiffre1g
                        u.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                u.chiffre3.Text = chiffre3d
                                u.chiffre4.Text = chiffre1g
                            Else
                                u.chiffre3.Text = chiffre1g
                                u.chiffre4.Text = chiffre3d
                            End If
                            u.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    u.chiffre3.Text = chiffre3d
                                    u.chiffre4.Text = chiffre1g
                                Else
                                    u.chiffre3.Text = chiffre1g
                                    u.chiffre4.Text = chiffre3d
                                End If
                                u.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        u.chiffre3.Text = chiffre3d
                                        u.chiffre4.Text = chiffre1g
                                    Else
                                        u.chiffre3.Text = chiffre1g
                                        u.chiffre4.Text = chiffre3d
                                    End If
                                    u.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Row 3 pairs the right neighbour's chiffre4g with the piece's own chiffre1d,
                ' using the same ordering rules as the other rows.
                If trh3 = 1 Then
                    If operation = 1 Then
                        u.chiffre5.Text = chiffre4g
                        u.chiffre6.Text = chiffre1d
                        u.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                u.chiffre5.Text = chiffre4g
                                u.chiffre6.Text = chiffre1d
                            Else
                                u.chiffre5.Text = chiffre1d
                                u.chiffre6.Text = chiffre4g
                            End If
                            u.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd() + 1)
                                If mul = 1 Then
                                    u.chiffre5.Text = chiffre4g
                                    u.chiffre6.Text = chiffre1d
                                Else
                                    u.chiffre5.Text = chiffre1d
                                    u.chiffre6.Text = chiffre4g
                                End If
                                u.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        u.chiffre5.Text = chiffre4g
                                        u.chiffre6.Text = chiffre1d
                                    Else
                                        u.chiffre5.Text = chiffre1d
                                        u.chiffre6.Text = chiffre4g
                                    End If
                                    u.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Missing side contacts blank their rows and disable the result boxes exactly as
                ' in the other cases.
                If trd3 = 0 Then
                    u.chiffre3.Text = "/"
                    u.chiffre4.Text = "/"
                    u.resultat2.Text = "/"
                    u.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    u.chiffre5.Text = "/"
                    u.chiffre6.Text = "/"
                    u.resultat3.Text = "/"
                    u.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    u.total.Text = "/"
                    u.total.Enabled = False
                End If
                ' The nombrechiffre labels again follow which rows are active, here trd3 and trh3.
                If chiffremultiple = 1 Then
                    u.m1.Text = CStr(nombrechiffre) & " x"
                    u.m2.Text = CStr(nombrechiffre) & " x"
                    If trd3 = 1 Then
                        u.m3.Text = CStr(nombrechiffre) & " x"
                        u.m4.Text = CStr(nombrechiffre) & " x"
                    End If
                    If trh3 = 1 Then
                        u.m5.Text = CStr(nombrechiffre) & " x"
                        u.m6.Text = CStr(nombrechiffre) & " x"
                    End If
                End If
            End If
        End If
        ' If no case snapped, the piece goes back to triangle34_1's position and stays enabled; no
        ' form is shown and nothing is counted.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle34_2.Top = triangle34_1.Top
            triangle34_2.Left = triangle34_1.Left
        End If
        ' Each accepted drop adds one to compteurtriangle and shows the new value in compteur.
        ' Drops that left earlier through Exit Sub never reach this step.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
