' Handles the release of the draggable piece triangle54_2 inside Panel1 and tries to attach it to
' pieces already placed there, which the code marks by disabling them. Three placement strategies
' are tried in a fixed order: to the right of a placed piece, then to its left, then directly
' below it. Each later strategy runs only when the earlier ones found no anchor. For every side
' that touches a placed piece, the code sets couleur1 before calling couleur_triangle and then
' reads couleur to accept or reject the contact. It sets chiffre before calling chiffrage and then
' reads chiffred, chiffreg or chiffreb to get that side's digit. An accepted drop opens one
' calculseul window whose rows pair each neighbour digit with this piece's own fixed digits,
' starts Timer2 and increments the placement counter. A rejected or unanchored drop puts the piece
' back at triangle54_1's position.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every exit path either leaves the piece snapped and disabled as placed, or moves it back to
    ''' triangle54_1's coordinates. Any rejection found during a scan ends the handler at once,
    ''' before any window is opened or the counter changes.
    ''' </summary>
    Private Sub triangle54_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle54_2.MouseUpEvent
        ' The three strategies below exclude each other, so at most one of these three windows is
        ' created per release.
        Dim calcul1, calcul2, calcul3 As calculseul
        If e.button = 2 Then
            triangle54_2.Visible = False
            triangle54_3.Visible = True
            ' The right button swaps this piece for triangle54_3 at the front. The snap logic below
            ' does not run for triangle54_2 on the same release.
            triangle54_3.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is cleared only for button code 1. Any other code except 2 still reaches the
        ' snap logic, with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags are not declared here, so they outlive this call and must be cleared
        ' first. Otherwise a previous release's flags could add rows to this release's window.
        ' trg1, trg2 and trg3 record which strategy found an anchor. The d and h flags of the same
        ' number record whether a second and a third touching neighbour were accepted.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own three side digits (9, 3 and 2). Each is paired with the digit
        ' of whichever neighbour side touches it. chiffre1g always faces a piece on the left,
        ' chiffre1d a piece on the right, and chiffre1h a piece above.
        chiffre1g = 9
        chiffre1d = 3
        chiffre1h = 2
        ' Strategy 1 builds every name triangle1_1 through triangle61_5 with an odd suffix, which
        ' is 61 × 3 = 183 names. For each name it walks the whole Panel1 control list to find the
        ' control with that name.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' For example, a = 12 and b = 3 give "triangle12_3".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    ' A matching name does not stop the For Each, so the rest of the controls are
                    ' still scanned for the same name.
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as anchors, because a disabled piece is one
                        ' that is already placed. The drop must also be above socle1.Top -
                        ' triangle1_1.Height, so a release low enough to overlap the socle1 area
                        ' cannot snap in this strategy.
                        If ctrl.Enabled = False And triangle54_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 removes the 8-character prefix "triangle". A
                            ' length of 12 reaches past the end, so the whole suffix is kept:
                            ' "triangle12_3" becomes "coul12_3d". couleur1 must be set before
                            ' couleur_triangle is called, because the code reads couleur right
                            ' after.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The piece must lie within ±10 pixels, on both axes, of the spot 30
                            ' pixels right of the anchor. Example: anchor at Left 100, Top 200 and
                            ' piece at Left 137, Top 195 give 137 − 130 = 7 and 195 − 200 = −5.
                            ' Both are inside the window, so the piece snaps to Left 130, Top 200.
                            If triangle54_2.Top - ctrl.Top <= 10 And triangle54_2.Top - ctrl.Top >= -10 And triangle54_2.Left - (ctrl.Left + 30) <= 10 And triangle54_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only codes 1 and 4 are accepted on the anchor's side facing the
                                ' piece. Any other code sends the piece back and ends the handler,
                                ' so the left and below strategies are never tried for this
                                ' release.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads chiffre, and its result for this side is
                                    ' taken from chiffred. The order "set chiffre, call, read"
                                    ' must be kept.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is what makes the
                                    ' exact-equality tests in the following scans possible. The
                                    ' loop keeps running, so later names are compared against the
                                    ' snapped position.
                                    triangle54_2.Top = ctrl.Top
                                    triangle54_2.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed for every other
                                    ' piece's scans. This is also why the overlap scan below has
                                    ' to skip this piece's own name.
                                    triangle54_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Enabled is not touched here, unlike the later rejections,
                                    ' because no earlier step of this handler has disabled the
                                    ' piece on this path.
                                    triangle54_2.Top = triangle54_1.Top
                                    triangle54_2.Left = triangle54_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next b
        Next a
        ' Runs only after an anchor was accepted. It looks for a placed piece exactly 30 pixels to
        ' the right on the same row, whose facing side must carry code 3 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works only because the piece was snapped to
                                ' coordinates derived from a placed piece. Unsnapped pieces never
                                ' match.
                                If triangle54_2.Left + 30 = ctrl2.Left And triangle54_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' This neighbour's digit is later paired with chiffre1d in
                                        ' the second row of the window.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle54_2.Top = triangle54_1.Top
                                        triangle54_2.Left = triangle54_1.Left
                                        triangle54_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next d
            Next c
        End If
        ' Looks for a placed piece directly above: its Top must be exactly 53 less than the
        ' piece's Top, at the same Left. Example: a piece at Top 200 needs a neighbour at Top 147.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle54_2.Top - 53 = ctrl3.Top And triangle54_2.Left = ctrl3.Left Then
                                    ' Any code from 1 to 4 is accepted on the upper neighbour's
                                    ' lower side. Any other code rejects the whole drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' The digit from above is paired with chiffre1h in the
                                        ' third row.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle54_2.Top = triangle54_1.Top
                                        triangle54_2.Left = triangle54_1.Left
                                        triangle54_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next g
            Next f
        End If
        ' Overlap check over the even-suffix names 2, 4 and 6, the same family as this piece's own
        ' name. Any placed piece at exactly the same Top and Left rejects the drop. The name test
        ' excludes this piece, which is now disabled at that very spot and would always match
        ' itself.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle54_2.Top = ctrl4.Top And triangle54_2.Left = ctrl4.Left And ctrl4.Name <> "triangle54_2" Then
                                ' The piece is restored and the handler ends. Flags such as trg1
                                ' may still be 1, but the window and counter code after this point
                                ' never runs.
                                triangle54_2.Enabled = True
                                triangle54_2.Top = triangle54_1.Top
                                triangle54_2.Left = triangle54_1.Left
                                triangle54_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next i
        Next h
        ' One calculseul window is opened for this strategy. The code fills the window's labels
        ' after Show, so the window is already visible while its rows are written.
        If trg1 = 1 Then
            calcul1 = New calculseul
            calcul1.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation chooses the operator for every row. Row 1 pairs the left neighbour's digit
            ' chiffre2d with chiffre1g (9). Example: with operation 1 and chiffre2d 4, the row
            ' reads 4, "+", 9.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so 2 *
                ' Rnd() + 1 lies in [1, 3) and Int gives 1 or 2. A result of 1 keeps the
                ' neighbour's digit first and 2 swaps the operands.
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
            Else
                ' Division also puts the larger operand first. If operation is outside 1 to 4, no
                ' branch writes row 1's operands or sign.
                If operation = 4 Then
                    If chiffre2d > chiffre1g Then
                        calcul1.chiffre1.Text = chiffre2d
                        calcul1.chiffre2.Text = chiffre1g
                    Else
                        calcul1.chiffre1.Text = chiffre1g
                        calcul1.chiffre2.Text = chiffre2d
                    End If
                    calcul1.signe1.Text = ":"
                End If
            End If
            ' Row 2 exists only if a right-hand neighbour was accepted. It pairs that neighbour's
            ' chiffre3g with chiffre1d (3) under the same operator rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        ' Example: chiffre3g 7 against 3 gives 7 − 3. chiffre3g 2 gives 3 − 2.
                        If chiffre3g > chiffre1d Then
                            calcul1.chiffre3.Text = chiffre3g
                            calcul1.chiffre4.Text = chiffre1d
                        Else
                            calcul1.chiffre3.Text = chiffre1d
                            calcul1.chiffre4.Text = chiffre3g
                        End If
                        calcul1.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            ' Each row draws its own random order, so two multiplication rows can
                            ' show their operands in different orders.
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
                        Else
                            If operation = 4 Then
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
                    End If
                End If
            End If
            ' Row 3 exists only if a neighbour above was accepted. It pairs chiffre4b with
            ' chiffre1h (2).
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4b
                    calcul1.chiffre6.Text = chiffre1h
                    calcul1.signe3.Text = "+"
                Else

                    If operation = 2 Then
                        ' Example: chiffre4b 5 gives 5 − 2. chiffre4b 2 ties and takes the Else
                        ' branch, showing 2 − 2 with chiffre1h first.
                        If chiffre4b > chiffre1h Then
                            calcul1.chiffre5.Text = chiffre4b
                            calcul1.chiffre6.Text = chiffre1h
                        Else

                            calcul1.chiffre5.Text = chiffre1h
                            calcul1.chiffre6.Text = chiffre4b
                        End If
                        calcul1.signe3.Text = "-"
                    Else
                        If operation = 3 Then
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
                        Else
                            If operation = 4 Then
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
                    End If
                End If
            End If
            ' An unused row shows "/" in both operands and its answer box, and the answer box is
            ' disabled so nothing can be typed there.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = ("/")
                calcul1.chiffre4.Text = ("/")
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            ' The same placeholder rule applies to row 3 when nothing was accepted above the
            ' piece.
            If trh1 = 0 Then
                calcul1.chiffre5.Text = ("/")
                calcul1.chiffre6.Text = ("/")
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If
            ' The total box is disabled only when row 1 is the single row, so a total appears
            ' whenever at least two rows exist.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of a row in use gets nombrechiffre
            ' followed by " x". Example: nombrechiffre 10 gives "10 x". Labels of unused rows keep
            ' whatever the window starts with.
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
        ' Strategy 2 runs only when no anchor was found to the piece's left. It tries to place the
        ' piece 30 pixels to the left of a placed piece and reads that anchor's side facing the
        ' piece, which must carry code 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle54_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: anchor at Left 100, Top 200 and piece at Left 64, Top
                                ' 204 give 64 − 70 = −6 and 204 − 200 = 4. The piece snaps to Left
                                ' 70, Top 200.
                                If triangle54_2.Top - ctrl.Top <= 10 And triangle54_2.Top - ctrl.Top >= -10 And triangle54_2.Left - (ctrl.Left - 30) <= 10 And triangle54_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle54_2.Top = ctrl.Top
                                        triangle54_2.Left = ctrl.Left - 30
                                        triangle54_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this strategy and is not
                                        ' reset at the start of this handler.
                                        gauche = 1
                                    Else
                                        triangle54_2.Top = triangle54_1.Top
                                        triangle54_2.Left = triangle54_1.Left
                                        ' The piece was not disabled on this path, so only its
                                        ' position is restored before the handler ends.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next b
            Next a
            ' With the piece snapped, it looks for a placed piece exactly 30 pixels to its left on
            ' the same row. That piece's facing side needs code 1 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle54_2.Left - 30 = ctrl2.Left And triangle54_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A bad code on the second neighbour undoes the snap
                                            ' and re-enables the piece. No window is opened.
                                            triangle54_2.Top = triangle54_1.Top
                                            triangle54_2.Left = triangle54_1.Left
                                            triangle54_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next d
                Next c
            End If
            ' Checks the piece directly above with the same 53-pixel rule as strategy 1, and
            ' writes the shared chiffre4b field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle54_2.Top - 53 = ctrl3.Top And triangle54_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle54_2.Top = triangle54_1.Top
                                            triangle54_2.Left = triangle54_1.Left
                                            triangle54_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next g
                Next f
            End If
            ' Same overlap rejection as in strategy 1: any other placed even-suffix piece at
            ' exactly this spot sends the piece back.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle54_2.Top = ctrl4.Top And triangle54_2.Left = ctrl4.Left And ctrl4.Name <> "triangle54_2" Then
                                    triangle54_2.Enabled = True
                                    triangle54_2.Top = triangle54_1.Top
                                    triangle54_2.Left = triangle54_1.Left
                                    triangle54_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h
            ' Rows are built as in strategy 1, but the sides are mirrored. The right-hand anchor's
            ' chiffre2g pairs with chiffre1d (3), and the left neighbour's chiffre3d pairs with
            ' chiffre1g (9).
            If trg2 = 1 Then
                calcul2 = New calculseul
                calcul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' Larger operand first again. Example: chiffre2g 8 against 3 gives 8 − 3.
                        If chiffre2g > chiffre1d Then
                            calcul2.chiffre1.Text = chiffre2g
                            calcul2.chiffre2.Text = chiffre1d
                        Else
                            calcul2.chiffre1.Text = chiffre1d
                            calcul2.chiffre2.Text = chiffre2g
                        End If
                        calcul2.signe1.Text = "-"
                    Else
                        If operation = 3 Then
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
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calcul2.chiffre1.Text = chiffre2g
                                    calcul2.chiffre2.Text = chiffre1d
                                Else
                                    calcul2.chiffre1.Text = chiffre1d
                                    calcul2.chiffre2.Text = chiffre2g
                                End If
                                calcul2.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row 2 appears only if a left neighbour was accepted. It puts chiffre3d against
                ' chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    Else

                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul2.chiffre3.Text = chiffre3d
                                calcul2.chiffre4.Text = chiffre1g
                            Else
                                calcul2.chiffre3.Text = chiffre1g
                                calcul2.chiffre4.Text = chiffre3d
                            End If
                            calcul2.signe2.Text = "-"
                        Else
                            If operation = 3 Then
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
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If
                ' Row 3 uses the digit from the piece above against chiffre1h, just as in strategy
                ' 1.
                If trh2 = 1 Then

                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                calcul2.chiffre5.Text = chiffre4b
                                calcul2.chiffre6.Text = chiffre1h
                            Else
                                calcul2.chiffre5.Text = chiffre1h
                                calcul2.chiffre6.Text = chiffre4b
                            End If
                            calcul2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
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
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If
                ' Missing rows get "/" placeholders and disabled answer boxes, as in strategy 1.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = ("/")
                    calcul2.chiffre4.Text = ("/")
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul2.chiffre5.Text = ("/")
                    calcul2.chiffre6.Text = ("/")
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                ' The prefix labels are written only for the rows that exist in this window.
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
        ' Strategy 3 runs only when both horizontal strategies failed. It places the piece
        ' directly under a placed piece, 53 pixels lower at the same Left. Example: anchor Top 147
        ' and piece Top 205 give 205 − 147 − 53 = 5, so the piece snaps to Top 200.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle54_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                If triangle54_2.Top - ctrl.Top - 53 <= 10 And triangle54_2.Top - ctrl.Top - 53 >= -10 And triangle54_2.Left - ctrl.Left <= 10 And triangle54_2.Left - ctrl.Left >= -10 Then
                                    ' Every code from 1 to 4 is accepted on the anchor's lower
                                    ' side. Any other code returns the piece and ends the handler.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle54_2.Top = ctrl.Top + 53
                                        triangle54_2.Left = ctrl.Left
                                        triangle54_2.Enabled = False
                                        ' In this strategy the anchor is above the piece, so its
                                        ' digit chiffre2b becomes row 1 and pairs with chiffre1h.
                                        trg3 = 1
                                    Else
                                        triangle54_2.Top = triangle54_1.Top
                                        triangle54_2.Left = triangle54_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next b
            Next a
            ' Looks for a placed piece exactly 30 pixels to the left on the new row. Its facing
            ' side needs code 1 or 4, and its digit goes to chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle54_2.Left - 30 = ctrl2.Left And triangle54_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle54_2.Top = triangle54_1.Top
                                            triangle54_2.Left = triangle54_1.Left
                                            triangle54_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next d
                Next c
            End If
            ' Looks for a placed piece exactly 30 pixels to the right. Its facing side needs code
            ' 3 or 4, and its digit goes to chiffre4g for row 3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle54_2.Left + 30 = ctrl3.Left And triangle54_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle54_2.Top = triangle54_1.Top
                                            triangle54_2.Left = triangle54_1.Left
                                            triangle54_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next g
                Next f
            End If
            ' The overlap rejection is repeated here because this strategy snaps to a different
            ' spot than the first two.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle54_2.Top = ctrl4.Top And triangle54_2.Left = ctrl4.Left And ctrl4.Name <> "triangle54_2" Then
                                    triangle54_2.Enabled = True
                                    triangle54_2.Top = triangle54_1.Top
                                    triangle54_2.Left = triangle54_1.Left
                                    triangle54_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h
            ' Rows: chiffre2b against chiffre1h (2), chiffre3d against chiffre1g (9), and
            ' chiffre4g against chiffre1d (3).
            If trg3 = 1 Then
                calcul3 = New calculseul
                calcul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' Example: chiffre2b 6 against 2 gives 6 − 2.
                        If chiffre2b > chiffre1h Then
                            calcul3.chiffre1.Text = chiffre2b
                            calcul3.chiffre2.Text = chiffre1h
                        Else
                            calcul3.chiffre1.Text = chiffre1h
                            calcul3.chiffre2.Text = chiffre2b
                        End If
                        calcul3.signe1.Text = "-"
                    Else
                        If operation = 3 Then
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
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    calcul3.chiffre1.Text = chiffre2b
                                    calcul3.chiffre2.Text = chiffre1h
                                Else
                                    calcul3.chiffre1.Text = chiffre1h
                                    calcul3.chiffre2.Text = chiffre2b
                                End If
                                calcul3.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul3.chiffre3.Text = chiffre3d
                                calcul3.chiffre4.Text = chiffre1g
                            Else
                                calcul3.chiffre3.Text = chiffre1g
                                calcul3.chiffre4.Text = chiffre3d
                            End If
                            calcul3.signe2.Text = "-"
                        Else
                            If operation = 3 Then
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
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If
                ' Unlike the first two strategies, row 3 here comes from a right-hand neighbour,
                ' not from a piece above.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                calcul3.chiffre5.Text = chiffre4g
                                calcul3.chiffre6.Text = chiffre1d
                            Else
                                calcul3.chiffre5.Text = chiffre1d
                                calcul3.chiffre6.Text = chiffre4g
                            End If
                            calcul3.signe3.Text = "-"
                        Else
                            If operation = 3 Then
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
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If

                ' The same placeholder handling as before applies to whichever of rows 2 and 3 was
                ' not found.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = ("/")
                    calcul3.chiffre4.Text = ("/")
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul3.chiffre5.Text = ("/")
                    calcul3.chiffre6.Text = ("/")
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If
                ' The prefix labels are written for the rows in use, as in the other strategies.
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
        ' No strategy found an anchor, so the piece goes back to triangle54_1's position. It was
        ' never disabled on this path and stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle54_2.Top = triangle54_1.Top
            triangle54_2.Left = triangle54_1.Left
        End If
        ' Only a placement that passed every check reaches here, because each rejection exits
        ' earlier. compteur therefore shows how many releases of this piece were accepted, counted
        ' in the shared compteurtriangle.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
