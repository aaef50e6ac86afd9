' Handles the release of the draggable piece triangle6_2 on the board in Panel1: it decides
' whether the piece snaps beside a placed triangle and, if so, opens a calculseul exercise built
' from the numbers on the touching edges. A release tries three attachment modes in a fixed
' priority: to the right of a placed odd-suffixed triangle, then to its left, then below it; the
' first mode that finds an anchor sets trg1, trg2 or trg3, which keeps the later modes from
' running. Each mode snaps the piece, looks for two more neighbours whose edges also touch it,
' tests couleur after calling couleur_triangle with each neighbour's side name, and reads that
' side's number through chiffrage. It then rejects the drop if an even-suffixed piece already sits
' on the same spot. A colour mismatch or an overlap sends the piece back to triangle6_1's position
' and ends the handler early, while a successful drop raises the counter shown in compteur.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub triangle6_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle6_2.MouseUpEvent
        ' A right click swaps triangle6_2 for triangle6_3. The handler leaves here, so the placement
        ' checks below do not run.
        If e.button = 2 Then triangle6_2.visible = 0 : triangle6_3.Visible = 1 : triangle6_3.BringToFront() : Exit Sub
        ' Only the left button clears the drag flag. Any other button that is not a right click
        ' (button 2 already left above) still runs the whole placement logic below, with
        ' _mouseDown left as it was.
        If e.button = 1 Then _mouseDown = False
        ' These flags are not declared in this handler, so they keep their values between
        ' releases; clearing them here stops a previous drop's matches from leaking into this one.
        ' trgN marks that mode N snapped the piece, and trdN and trhN mark the second and third
        ' neighbour found in that mode.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own edge numbers. chiffre1g is paired with a neighbour's "d" side,
        ' chiffre1d with a neighbour's "g" side and chiffre1h with a neighbour's "b" side, as the
        ' exercise lines filled below show.
        chiffre1g = 5
        chiffre1d = 8
        chiffre1h = 8
        ' Mode 1 searches for a placed anchor among the odd suffixes 1, 3 and 5 only, so the piece
        ' itself (suffix 2) is never its own anchor. Each of the 61 × 3 candidate names costs a
        ' full scan of Panel1.Controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' The name is built from the loop counters and matched by exact Name, so only
                ' controls named "triangle<row>_<suffix>" with an odd suffix take part.
                triangle = ("triangle" & a & "_" & b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as fixed on the board; this handler itself
                        ' sets Enabled to 0 when it snaps the piece. The second test allows
                        ' snapping only while the piece's Top is above socle1's Top by at least
                        ' one triangle1_1 height.
                        If ctrl.Enabled = 0 And triangle6_2.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the 8-letter "triangle" prefix. For
                            ' "triangle12_3" it yields "12_3", so couleur1 becomes "coul12_3d",
                            ' which names the anchor's "d" side, the side that faces the piece in
                            ' this mode.
                            couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' This is a ±10 pixel window around the slot right of the anchor (same
                            ' Top, Left + 30). Example: with an anchor at Left 100, Top 200, a
                            ' drop at Left 137, Top 205 gives 137 - 130 = 7 and 205 - 200 = 5.
                            ' Both are within range, so the piece snaps to Left 130, Top 200.
                            If triangle6_2.Top - ctrl.Top <= 10 And triangle6_2.Top - ctrl.Top >= -10 And triangle6_2.Left - (ctrl.Left + 30) <= 10 And triangle6_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' The value in couleur after couleur_triangle must be 1 or 4 for a
                                ' "d" side. Every side check in this handler also accepts 4.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "d"
                                    ' chiffrage runs with chiffre naming the same side, and its
                                    ' result is taken from chiffred. It is copied to chiffre2d at
                                    ' once because later chiffrage calls in this handler read
                                    ' chiffred again for other triangles.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    triangle6_2.Top = ctrl.Top
                                    triangle6_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. The loop does not stop
                                    ' here, so the remaining anchors are still tested against the
                                    ' snapped position.
                                    triangle6_2.Enabled = 0
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece goes back to triangle6_1's
                                    ' position and the handler exits, so no exercise opens and the
                                    ' counter is not raised.
                                    triangle6_2.Top = triangle6_1.top
                                    triangle6_2.Left = triangle6_1.left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The second neighbour in mode 1 is an odd triangle exactly one slot to the right (Left +
        ' 30, same Top). Exact equality is usable because the snap above placed the piece on the
        ' grid.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = ("triangle" & c & "_" & d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = 0 Then
                                ' This neighbour's "g" side faces the piece, so its name ends in
                                ' "g" and the accepted colours are 3 or 4.
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle6_2.Left + 30 = ctrl2.Left And triangle6_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The piece was already disabled by the snap, so Enabled
                                        ' is restored to 1 before it is sent back.
                                        triangle6_2.Top = triangle6_1.top
                                        triangle6_2.Left = triangle6_1.left
                                        triangle6_2.Enabled = 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The third neighbour in mode 1 is an odd triangle directly above (Top - 53, same Left).
        ' Its "b" side touches the piece and must have colour 2 or 4, and its number becomes
        ' chiffre4b, which is paired with chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = ("triangle" & f & "_" & g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = 0 Then
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                ' An exact match is required: the piece's Top minus 53 must equal
                                ' the neighbour's Top, one row height higher.
                                If triangle6_2.Top - 53 = ctrl3.Top And triangle6_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle6_2.Top = triangle6_1.top
                                        triangle6_2.Left = triangle6_1.left
                                        triangle6_2.Enabled = 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This is the overlap check against placed even-suffixed triangles (2, 4, 6). If one sits
        ' exactly where the piece ended up, the drop is undone. The name test excludes the piece,
        ' which is itself disabled once snapped. It runs before the exercise form is created, so a
        ' rejected drop never shows one.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = ("triangle" & h & "_" & i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = 0 Then
                            If triangle6_2.Top = ctrl4.Top And triangle6_2.Left = ctrl4.Left And ctrl4.Name <> "triangle6_2" Then
                                triangle6_2.Enabled = 1
                                triangle6_2.Top = triangle6_1.top
                                triangle6_2.Left = triangle6_1.left
                                triangle6_2.Enabled = 1
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        If trg1 = 1 Then
            ' A new calculseul instance is created and shown on every accepted drop.
            Dim seul As New calculseul
            seul.Show()
            ' operation picks the sign. With 1 the anchor's number comes first, with 2 and 4 the
            ' value that compares greater comes first, and with 3 the order is drawn at random.
            If operation = 1 Then
                seul.chiffre1.Text = chiffre2d
                seul.chiffre2.Text = chiffre1g
                seul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the greater value goes first: with chiffre2d = 3 and chiffre1g =
                ' 5 the line reads 5 - 3.
                If chiffre2d > chiffre1g Then
                    seul.chiffre1.Text = chiffre2d
                    seul.chiffre2.Text = chiffre1g
                Else
                    seul.chiffre1.Text = chiffre1g
                    seul.chiffre2.Text = chiffre2d
                End If
                seul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer, and Rnd returns a value in [0, 1), so
                ' Int(2 * Rnd() + 1) is 1 or 2. For example, Rnd 0.7 gives Int(2.4) = 2, which
                ' puts the piece's chiffre1g first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    seul.chiffre1.Text = chiffre2d
                    seul.chiffre2.Text = chiffre1g
                Else
                    seul.chiffre1.Text = chiffre1g
                    seul.chiffre2.Text = chiffre2d
                End If
                seul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    seul.chiffre1.Text = chiffre2d
                    seul.chiffre2.Text = chiffre1g
                Else
                    seul.chiffre1.Text = chiffre1g
                    seul.chiffre2.Text = chiffre2d
                End If
                ' Division uses the same greater-first order as subtraction.
                seul.signe1.Text = ":"
            End If
            If trd1 = 1 Then
                If operation = 1 Then
                    seul.chiffre3.Text = chiffre3g
                    seul.chiffre4.Text = chiffre1d
                    seul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        seul.chiffre3.Text = chiffre3g
                        seul.chiffre4.Text = chiffre1d
                    Else
                        seul.chiffre3.Text = chiffre1d
                        seul.chiffre4.Text = chiffre3g
                    End If
                    seul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each line makes its own random draw, so the lines of one exercise can end up
                    ' in different operand orders.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        seul.chiffre3.Text = chiffre3g
                        seul.chiffre4.Text = chiffre1d
                    Else
                        seul.chiffre3.Text = chiffre1d
                        seul.chiffre4.Text = chiffre3g
                    End If
                    seul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        seul.chiffre3.Text = chiffre3g
                        seul.chiffre4.Text = chiffre1d
                    Else
                        seul.chiffre3.Text = chiffre1d
                        seul.chiffre4.Text = chiffre3g
                    End If
                    seul.signe2.Text = ":"
                End If
            End If
            If trh1 = 1 Then
                If operation = 1 Then
                    seul.chiffre5.Text = chiffre4b
                    seul.chiffre6.Text = chiffre1h
                    seul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        seul.chiffre5.Text = chiffre4b
                        seul.chiffre6.Text = chiffre1h
                    Else
                        seul.chiffre5.Text = chiffre1h
                        seul.chiffre6.Text = chiffre4b
                    End If
                    seul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        seul.chiffre5.Text = chiffre4b
                        seul.chiffre6.Text = chiffre1h
                    Else
                        seul.chiffre5.Text = chiffre1h
                        seul.chiffre6.Text = chiffre4b
                    End If
                    seul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        seul.chiffre5.Text = chiffre4b
                        seul.chiffre6.Text = chiffre1h
                    Else
                        seul.chiffre5.Text = chiffre1h
                        seul.chiffre6.Text = chiffre4b
                    End If
                    seul.signe3.Text = ":"
                End If
            End If
            ' A line without a matching neighbour shows "/" in both operands and its result, and
            ' that result field is disabled.
            If trd1 = 0 Then
                seul.chiffre3.Text = "/"
                seul.chiffre4.Text = "/"
                seul.resultat2.Text = "/"
                seul.resultat2.Enabled = 0
            End If
            If trh1 = 0 Then
                seul.chiffre5.Text = "/"
                seul.chiffre6.Text = "/"
                seul.resultat3.Text = "/"
                seul.resultat3.Enabled = 0
            End If
            ' When only the anchor line is in use, the total field is also set to "/" and
            ' disabled.
            If trd1 = 0 And trh1 = 0 Then
                seul.total.Text = "/"
                seul.total.Enabled = 0
            End If
            ' When chiffremultiple is 1, each operand in use gets the text nombrechiffre followed
            ' by " x". m3 to m6 are set only for lines whose neighbour exists.
            If chiffremultiple = 1 Then
                seul.m1.Text = nombrechiffre & " x"
                seul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    seul.m3.Text = nombrechiffre & " x"
                    seul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    seul.m5.Text = nombrechiffre & " x"
                    seul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Mode 2 is tried only when mode 1 found no anchor. It puts the piece on the left of a
        ' placed odd triangle (ctrl.Left - 30), so the anchor's "g" side touches the piece and
        ' must have colour 3 or 4. Its number is paired with chiffre1d.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = ("triangle" & a & "_" & b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And triangle6_2.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The side name is derived as in mode 1, but with the "g" suffix
                                ' for the anchor side that faces the piece.
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' The same ±10 window is now centred on Left - 30. With an anchor
                                ' at Left 100, a drop at Left 64 gives 64 - 70 = -6, so the piece
                                ' snaps to Left 70.
                                If triangle6_2.Top - ctrl.Top <= 10 And triangle6_2.Top - ctrl.Top >= -10 And triangle6_2.Left - (ctrl.Left - 30) <= 10 And triangle6_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle6_2.Top = ctrl.Top
                                        triangle6_2.Left = ctrl.Left - 30
                                        triangle6_2.Enabled = 0
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle6_2.Top = triangle6_1.top
                                        triangle6_2.Left = triangle6_1.left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The second neighbour in mode 2 is one slot further left (Left - 30). Its "d" side
            ' touches the piece and needs colour 1 or 4, and its number becomes chiffre3d, paired
            ' with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = ("triangle" & c & "_" & d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then
                                    ' This neighbour's side is named with the "d" suffix because
                                    ' its right-hand side is the one facing the piece here.
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle6_2.Left - 30 = ctrl2.Left And triangle6_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle6_2.Top = triangle6_1.top
                                            triangle6_2.Left = triangle6_1.left
                                            triangle6_2.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The third neighbour in mode 2 uses the same top check as mode 1 (Top - 53, colour 2
            ' or 4), filling chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = ("triangle" & f & "_" & g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle6_2.Top - 53 = ctrl3.Top And triangle6_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle6_2.Top = triangle6_1.top
                                            triangle6_2.Left = triangle6_1.left
                                            triangle6_2.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap rejection is repeated here because this mode moved the piece to a
            ' different slot than mode 1 would.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = ("triangle" & h & "_" & i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then
                                If triangle6_2.Top = ctrl4.Top And triangle6_2.Left = ctrl4.Left And ctrl4.Name <> "triangle6_2" Then
                                    triangle6_2.Enabled = 1
                                    triangle6_2.Top = triangle6_1.top
                                    triangle6_2.Left = triangle6_1.left
                                    triangle6_2.Enabled = 1
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg2 = 1 Then
                Dim seul As New calculseul
                seul.Show()
                If operation = 1 Then
                    seul.chiffre1.Text = chiffre2g
                    seul.chiffre2.Text = chiffre1d
                    seul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        seul.chiffre1.Text = chiffre2g
                        seul.chiffre2.Text = chiffre1d
                    Else
                        seul.chiffre1.Text = chiffre1d
                        seul.chiffre2.Text = chiffre2g
                    End If
                    seul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        seul.chiffre1.Text = chiffre2g
                        seul.chiffre2.Text = chiffre1d
                    Else
                        seul.chiffre1.Text = chiffre1d
                        seul.chiffre2.Text = chiffre2g
                    End If
                    seul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        seul.chiffre1.Text = chiffre2g
                        seul.chiffre2.Text = chiffre1d
                    Else
                        seul.chiffre1.Text = chiffre1d
                        seul.chiffre2.Text = chiffre2g
                    End If
                    seul.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        seul.chiffre3.Text = chiffre3d
                        seul.chiffre4.Text = chiffre1g
                        seul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            seul.chiffre3.Text = chiffre3d
                            seul.chiffre4.Text = chiffre1g
                        Else
                            seul.chiffre3.Text = chiffre1g
                            seul.chiffre4.Text = chiffre3d
                        End If
                        seul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            seul.chiffre3.Text = chiffre3d
                            seul.chiffre4.Text = chiffre1g
                        Else
                            seul.chiffre3.Text = chiffre1g
                            seul.chiffre4.Text = chiffre3d
                        End If
                        seul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            seul.chiffre3.Text = chiffre3d
                            seul.chiffre4.Text = chiffre1g
                        Else
                            seul.chiffre3.Text = chiffre1g
                            seul.chiffre4.Text = chiffre3d
                        End If
                        seul.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        seul.chiffre5.Text = chiffre4b
                        seul.chiffre6.Text = chiffre1h
                        seul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            seul.chiffre5.Text = chiffre4b
                            seul.chiffre6.Text = chiffre1h
                        Else
                            seul.chiffre5.Text = chiffre1h
                            seul.chiffre6.Text = chiffre4b
                        End If
                        seul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            seul.chiffre5.Text = chiffre4b
                            seul.chiffre6.Text = chiffre1h
                        Else
                            seul.chiffre5.Text = chiffre1h
                            seul.chiffre6.Text = chiffre4b
                        End If
                        seul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            seul.chiffre5.Text = chiffre4b
                            seul.chiffre6.Text = chiffre1h
                        Else
                            seul.chiffre5.Text = chiffre1h
                            seul.chiffre6.Text = chiffre4b
                        End If
                        seul.signe3.Text = ":"
                    End If
                End If
                ' Lines without a neighbour are set to "/" and their result fields disabled, as in
                ' mode 1.
                If trd2 = 0 Then
                    seul.chiffre3.Text = "/"
                    seul.chiffre4.Text = "/"
                    seul.resultat2.Text = "/"
                    seul.resultat2.Enabled = 0
                End If
                If trh2 = 0 Then
                    seul.chiffre5.Text = "/"
                    seul.chiffre6.Text = "/"
                    seul.resultat3.Text = "/"
                    seul.resultat3.Enabled = 0
                End If
                If trd2 = 0 And trh2 = 0 Then
                    seul.total.Text = "/"
                    seul.total.Enabled = 0
                End If
                ' The " x" texts follow the mode 1 rule, limited to the lines found in this mode.
                If chiffremultiple = 1 Then
                    seul.m1.Text = nombrechiffre & " x"
                    seul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        seul.m3.Text = nombrechiffre & " x"
                        seul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        seul.m5.Text = nombrechiffre & " x"
                        seul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Mode 3 is tried only when neither side attachment happened. It puts the piece directly
        ' below a placed odd triangle (ctrl.Top + 53, same Left), so the anchor's "b" side touches
        ' chiffre1h and must have colour 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = ("triangle" & a & "_" & b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And triangle6_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' The window is centred on Top + 53. With an anchor at Top 100, a
                                ' drop at Top 160 gives 160 - 100 - 53 = 7, inside ±10, so the
                                ' piece snaps to Top 153.
                                If triangle6_2.Top - ctrl.Top - 53 <= 10 And triangle6_2.Top - ctrl.Top - 53 >= -10 And triangle6_2.Left - ctrl.Left <= 10 And triangle6_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        ' This places the piece exactly 53 pixels below the
                                        ' anchor, the same row offset that the top-neighbour
                                        ' checks in modes 1 and 2 look for.
                                        triangle6_2.Top = ctrl.Top + 53
                                        triangle6_2.Left = ctrl.Left
                                        triangle6_2.Enabled = 0
                                        trg3 = 1
                                    Else
                                        triangle6_2.Top = triangle6_1.top
                                        triangle6_2.Left = triangle6_1.left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In mode 3 the other two neighbours sit beside the piece. First comes Left - 30,
            ' whose "d" side must have colour 1 or 4 and whose number is paired with chiffre1g
            ' (trd3).
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = ("triangle" & c & "_" & d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    ' Exact grid positions are compared because the piece has
                                    ' already been snapped.
                                    If triangle6_2.Left - 30 = ctrl2.Left And triangle6_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle6_2.Top = triangle6_1.top
                                            triangle6_2.Left = triangle6_1.left
                                            triangle6_2.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = ("triangle" & f & "_" & g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle6_2.Left + 30 = ctrl3.Left And triangle6_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Microsoft.VisualBasic.Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle6_2.Top = triangle6_1.top
                                            triangle6_2.Left = triangle6_1.left
                                            triangle6_2.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the overlap rejection for the slot chosen by mode 3.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = ("triangle" & h & "_" & i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then
                                If triangle6_2.Top = ctrl4.Top And triangle6_2.Left = ctrl4.Left And ctrl4.Name <> "triangle6_2" Then
                                    triangle6_2.Enabled = 1
                                    triangle6_2.Top = triangle6_1.top
                                    triangle6_2.Left = triangle6_1.left
                                    triangle6_2.Enabled = 1
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then
                Dim seul As New calculseul
                seul.Show()
                If operation = 1 Then
                    seul.chiffre1.Text = chiffre2b
                    seul.chiffre2.Text = chiffre1h
                    seul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        seul.chiffre1.Text = chiffre2b
                        seul.chiffre2.Text = chiffre1h
                    Else
                        seul.chiffre1.Text = chiffre1h
                        seul.chiffre2.Text = chiffre2b
                    End If
                    seul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        seul.chiffre1.Text = chiffre2b
                        seul.chiffre2.Text = chiffre1h
                    Else
                        seul.chiffre1.Text = chiffre1h
                        seul.chiffre2.Text = chiffre2b
                    End If
                    seul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        seul.chiffre1.Text = chiffre2b
                        seul.chiffre2.Text = chiffre1h
                    Else
                        seul.chiffre1.Text = chiffre1h
                        seul.chiffre2.Text = chiffre2b
                    End If
                    seul.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        seul.chiffre3.Text = chiffre3d
                        seul.chiffre4.Text = chiffre1g
                        seul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            seul.chiffre3.Text = chiffre3d
                            seul.chiffre4.Text = chiffre1g
                        Else
                            seul.chiffre3.Text = chiffre1g
                            seul.chiffre4.Text = chiffre3d
                        End If
                        seul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            seul.chiffre3.Text = chiffre3d
                            seul.chiffre4.Text = chiffre1g
                        Else
                            seul.chiffre3.Text = chiffre1g
                            seul.chiffre4.Text = chiffre3d
                        End If
                        seul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            seul.chiffre3.Text = chiffre3d
                            seul.chiffre4.Text = chiffre1g
                        Else
                            seul.chiffre3.Text = chiffre1g
                            seul.chiffre4.Text = chiffre3d
                        End If
                        seul.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        seul.chiffre5.Text = chiffre4g
                        seul.chiffre6.Text = chiffre1d
                        seul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            seul.chiffre5.Text = chiffre4g
                            seul.chiffre6.Text = chiffre1d
                        Else
                            seul.chiffre5.Text = chiffre1d
                            seul.chiffre6.Text = chiffre4g
                        End If
                        seul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            seul.chiffre5.Text = chiffre4g
                            seul.chiffre6.Text = chiffre1d
                        Else
                            seul.chiffre5.Text = chiffre1d
                            seul.chiffre6.Text = chiffre4g
                        End If
                        seul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            seul.chiffre5.Text = chiffre4g
                            seul.chiffre6.Text = chiffre1d
                        Else
                            seul.chiffre5.Text = chiffre1d
                            seul.chiffre6.Text = chiffre4g
                        End If
                        seul.signe3.Text = ":"
                    End If
                End If
                ' Missing neighbours are set to "/" and their result fields disabled, as in the
                ' other modes.
                If trd3 = 0 Then
                    seul.chiffre3.Text = "/"
                    seul.chiffre4.Text = "/"
                    seul.resultat2.Text = "/"
                    seul.resultat2.Enabled = 0
                End If
                If trh3 = 0 Then
                    seul.chiffre5.Text = "/"
                    seul.chiffre6.Text = "/"
                    seul.resultat3.Text = "/"
                    seul.resultat3.Enabled = 0
                End If
                If trd3 = 0 And trh3 = 0 Then
                    seul.total.Text = "/"
                    seul.total.Enabled = 0
                End If
                ' These are the same " x" texts as in modes 1 and 2, limited to lines whose
                ' neighbour was found.
                If chiffremultiple = 1 Then
                    seul.m1.Text = nombrechiffre & " x"
                    seul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        seul.m3.Text = nombrechiffre & " x"
                        seul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        seul.m5.Text = nombrechiffre & " x"
                        seul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' When no mode found an anchor, the piece is simply returned to triangle6_1's position and
        ' its Enabled state is left unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle6_2.Top = triangle6_1.top
            triangle6_2.Left = triangle6_1.left
        End If
        ' This is reached only when no Exit Sub fired, so the counter counts accepted drops. It is
        ' kept in compteurtriangle and copied into compteur's Text.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = (compteurtriangle + 1)
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
