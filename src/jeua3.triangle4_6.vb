' Handles the mouse release on the draggable piece triangle4_6. A right click swaps it for
' triangle4_1; any other release tries to snap it against an already placed (disabled)
' odd-numbered piece in Panel1, trying three anchor spots in a fixed order: 30 px right of a
' piece, 30 px left of a piece, then 53 px below one. After a snap, the same Panel1 scans look for
' placed neighbours on the piece's two other edges, check each touching edge's colour code through
' couleur_triangle, and read its number through chiffrage. The handler then opens a calculseul
' window with one exercise per touching edge pair, built according to operation. A colour
' mismatch, or landing exactly on a placed even-numbered piece, sends the piece back to
' triangle4_1's position and ends the call, leaving the counter unchanged.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form


''' <summary>
''' Each call ends one of two ways. Either triangle4_6 is snapped, disabled, described in a
''' calculseul window and counted in compteurtriangle, or it is put back at triangle4_1's Top and
''' Left.
''' </summary>
Private Sub triangle4_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle4_6.MouseUpEvent
        ' At most one of these windows is created per call, because attempt 2 runs only when
        ' attempt 1 did not snap and attempt 3 only when neither did.
        Dim fenetre1 As calculseul
        Dim fenetre2 As calculseul
        Dim fenetre3 As calculseul

        ' A right click only swaps which of the two pieces is visible and puts triangle4_1 on top;
        ' no flags, counters or positions are touched.
        If e.button = vbRightButton Then
            Me.triangle4_6.Visible = False
            Me.triangle4_1.Visible = True
            Me.triangle4_1.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown; other non-right buttons leave it unchanged but
        ' still go through all the placement checks below.
        If e.button = vbLeftButton Then
            _mouseDown = False
        End If

        ' Per-attempt flags, cleared on every call: trgN becomes 1 when attempt N snapped the
        ' piece, trdN and trhN when its second and third edges found a matching placed neighbour.
        ' Together they decide which rows of the calculseul window get filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers on triangle4_6's own g, d and h edges. Every exercise pairs one of them
        ' with the number read from the neighbour edge that touches it.
        chiffre1g = 1
        chiffre1d = 8
        chiffre1h = 6

        ' Attempt 1 walks the names triangle1_1 through triangle61_5, second index odd only. For
        ' every name it scans all of Panel1.Controls, so the work is 61 × 3 × the number of
        ' controls.
        For a = 1 To 61

            For b = 1 To 5 Step 2

                ' For example, a = 12 and b = 3 give "triangle12_3".
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' Only pieces already placed (Enabled False) can serve as anchors. The
                        ' drop must also be above socle1 by more than one triangle1_1 height;
                        ' otherwise the candidate is skipped without any colour check.
                        If ctrl.Enabled = False And triangle4_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-letter "triangle" prefix, so
                            ' "triangle12_3" gives "coul12_3d". couleur_triangle runs for every
                            ' placed candidate before the distance test, and its answer is read
                            ' back from couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' The snap tolerance is ±10 px on both axes around the spot 30 px
                            ' right of the anchor. Example: anchor Left 100 and piece Left 137
                            ' give 137 − 130 = 7, which is accepted.
                            If triangle4_6.Top - ctrl.Top <= 10 And triangle4_6.Top - ctrl.Top >= -10 And triangle4_6.Left - (ctrl.Left + 30) <= 10 And triangle4_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's d edge must carry colour code 3 or 4. Any other
                                ' code at a spot within tolerance rejects the drop at once instead
                                ' of trying further anchors or attempts.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage receives the same coul name through chiffre, and
                                    ' the edge number comes back in chiffred.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is what lets the later
                                    ' neighbour scans use exact equality instead of a tolerance.
                                    triangle4_6.Top = ctrl.Top
                                    triangle4_6.Left = ctrl.Left + 30
                                    ' Disabling is the marker for a placed piece; it is the same
                                    ' test the scans apply to every other piece.
                                    triangle4_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On rejection the piece goes back to triangle4_1's position,
                                    ' and the exit skips the window and the counter.
                                    Me.triangle4_6.Top = Me.triangle4_1.Top
                                    Me.triangle4_6.Left = Me.triangle4_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second edge: a placed odd piece exactly 30 px further right at the same Top touches this
        ' piece's d edge with its g edge.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle4_6.Left + 30 = ctrl2.Left And triangle4_6.Top = ctrl2.Top Then
                                    ' A g edge is accepted with colour code 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else

                                        ' A mismatch on a secondary edge undoes the whole
                                        ' placement and re-enables the piece. trg1 is still 1, but
                                        ' leaving here skips the window and the counter.
                                        Me.triangle4_6.Top = Me.triangle4_1.Top
                                        Me.triangle4_6.Left = Me.triangle4_1.Left
                                        triangle4_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third edge: a placed odd piece exactly 53 px higher with the same Left touches this
        ' piece's h edge with its b edge. Codes 2 or 4 are accepted.
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                ' The 53 px vertical and 30 px horizontal offsets are the same
                                ' grid steps used by the snap positions.
                                If triangle4_6.Top - 53 = ctrl3.Top And triangle4_6.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        Me.triangle4_6.Top = Me.triangle4_1.Top
                                        Me.triangle4_6.Left = Me.triangle4_1.Left
                                        triangle4_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' Overlap check against the even-numbered pieces triangle1_2 through triangle61_6. A
        ' placed one sitting at exactly the same Top and Left forces a return; triangle4_6 itself
        ' is excluded because it is now disabled at its own position. This check runs even when
        ' trg1 is 0, so an exact overlap returns the piece before attempts 2 and 3 are tried.
        For h = 1 To 61

            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle4_6.Top = ctrl4.Top And triangle4_6.Left = ctrl4.Left And ctrl4.Name <> "triangle4_6" Then
                                triangle4_6.Enabled = True
                                Me.triangle4_6.Top = Me.triangle4_1.Top
                                Me.triangle4_6.Left = Me.triangle4_1.Left
                                triangle4_6.Enabled = True
                                Exit Sub
                            End If

                        End If

                    End If
                Next
            Next
        Next

        ' Row 1 pairs the anchor's d number (chiffre2d) with this piece's g value (1).
        If trg1 = 1 Then
            fenetre1 = New calculseul
            fenetre1.Show()

            ' Operation codes used here: 1 gives "+", 2 gives "-", 3 gives "x", 4 gives ":". Any
            ' other value leaves row 1 as calculseul created it.
            If operation = 1 Then

                fenetre1.chiffre1.Text = chiffre2d
                fenetre1.chiffre2.Text = chiffre1g
                fenetre1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger operand goes first, so the first number is never smaller than the
                ' second. Example: chiffre2d = 3 and chiffre1g = 1 give "3 - 1". On a tie the Else
                ' branch puts chiffre1g first, which displays the same.
                If chiffre2d > chiffre1g Then
                    fenetre1.chiffre1.Text = chiffre2d
                    fenetre1.chiffre2.Text = chiffre1g
                Else
                    fenetre1.chiffre1.Text = chiffre1g
                    fenetre1.chiffre2.Text = chiffre2d
                End If
                fenetre1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd() lies in [0, 1), so 2 × Rnd() + 1 lies in [1, 3) and Int yields 1 or 2,
                ' picking the operand order at random. Randomize reseeds the generator before each
                ' draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    fenetre1.chiffre1.Text = chiffre2d
                    fenetre1.chiffre2.Text = chiffre1g
                Else
                    fenetre1.chiffre1.Text = chiffre1g
                    fenetre1.chiffre2.Text = chiffre2d
                End If
                fenetre1.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same larger-first order. Example: chiffre2d = 2 and chiffre1g
                ' = 1 give "2 : 1".
                If chiffre2d > chiffre1g Then
                    fenetre1.chiffre1.Text = chiffre2d
                    fenetre1.chiffre2.Text = chiffre1g
                Else
                    fenetre1.chiffre1.Text = chiffre1g
                    fenetre1.chiffre2.Text = chiffre2d
                End If
                fenetre1.signe1.Text = ":"

            End If

            ' Row 2 is filled only when the right-hand neighbour was found, pairing chiffre3g with
            ' this piece's d value (8).
            If trd1 = 1 Then

                If operation = 1 Then
                    fenetre1.chiffre3.Text = chiffre3g
                    fenetre1.chiffre4.Text = chiffre1d
                    fenetre1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        fenetre1.chiffre3.Text = chiffre3g
                        fenetre1.chiffre4.Text = chiffre1d
                    Else
                        fenetre1.chiffre3.Text = chiffre1d
                        fenetre1.chiffre4.Text = chiffre3g
                    End If
                    fenetre1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre1.chiffre3.Text = chiffre3g
                        fenetre1.chiffre4.Text = chiffre1d
                    Else
                        fenetre1.chiffre3.Text = chiffre1d
                        fenetre1.chiffre4.Text = chiffre3g
                    End If
                    fenetre1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        fenetre1.chiffre3.Text = chiffre3g
                        fenetre1.chiffre4.Text = chiffre1d
                    Else
                        fenetre1.chiffre3.Text = chiffre1d
                        fenetre1.chiffre4.Text = chiffre3g
                    End If
                    fenetre1.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the upper neighbour's chiffre4b with this piece's h value (6).
            If trh1 = 1 Then
                If operation = 1 Then
                    fenetre1.chiffre5.Text = chiffre4b
                    fenetre1.chiffre6.Text = chiffre1h
                    fenetre1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        fenetre1.chiffre5.Text = chiffre4b
                        fenetre1.chiffre6.Text = chiffre1h
                    Else
                        fenetre1.chiffre5.Text = chiffre1h
                        fenetre1.chiffre6.Text = chiffre4b
                    End If
                    fenetre1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre1.chiffre5.Text = chiffre4b
                        fenetre1.chiffre6.Text = chiffre1h
                    Else
                        fenetre1.chiffre5.Text = chiffre1h
                        fenetre1.chiffre6.Text = chiffre4b
                    End If
                    fenetre1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        fenetre1.chiffre5.Text = chiffre4b
                        fenetre1.chiffre6.Text = chiffre1h
                    Else
                        fenetre1.chiffre5.Text = chiffre1h
                        fenetre1.chiffre6.Text = chiffre4b
                    End If
                    fenetre1.signe3.Text = ":"
                End If
            End If

            ' Rows without a neighbour get "/" in every field, and their result box is disabled so
            ' it cannot be typed in.
            If trd1 = 0 Then
                fenetre1.chiffre3.Text = "/"
                fenetre1.chiffre4.Text = "/"
                fenetre1.resultat2.Text = "/"
                fenetre1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                fenetre1.chiffre5.Text = "/"
                fenetre1.chiffre6.Text = "/"
                fenetre1.resultat3.Text = "/"
                fenetre1.resultat3.Enabled = False
            End If

            ' total is disabled only when row 1 is the window's single exercise.
            If trd1 = 0 And trh1 = 0 Then
                fenetre1.total.Text = "/"
                fenetre1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of a filled row reads nombrechiffre
            ' followed by " x". Labels of rows without a neighbour are left as they are.
            If chiffremultiple = 1 Then
                fenetre1.m1.Text = nombrechiffre & " x"
                fenetre1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    fenetre1.m3.Text = nombrechiffre & " x"
                    fenetre1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    fenetre1.m5.Text = nombrechiffre & " x"
                    fenetre1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Attempt 2 runs only if attempt 1 found no anchor in range. Here the piece lands 30 px
        ' left of a placed odd piece, whose g edge (codes 1 or 4) meets this piece's d edge.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle4_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' The tolerance is now centred on ctrl.Left − 30. Example: anchor
                                ' Left 100 and piece Left 64 give 64 − 70 = −6, which is accepted,
                                ' and the piece snaps to Left 70.
                                If triangle4_6.Top - ctrl.Top <= 10 And triangle4_6.Top - ctrl.Top >= -10 And triangle4_6.Left - (ctrl.Left - 30) <= 10 And triangle4_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle4_6.Top = ctrl.Top
                                        triangle4_6.Left = ctrl.Left - 30
                                        triangle4_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path; this handler never
                                        ' reads or clears it.
                                        gauche = 1
                                    Else
                                        Me.triangle4_6.Top = Me.triangle4_1.Top
                                        Me.triangle4_6.Left = Me.triangle4_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second edge for attempt 2: a placed odd piece exactly 30 px further left, whose d
            ' edge must carry code 3 or 4; its number goes to chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle4_6.Left - 30 = ctrl2.Left And triangle4_6.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            Me.triangle4_6.Top = Me.triangle4_1.Top
                                            Me.triangle4_6.Left = Me.triangle4_1.Left
                                            triangle4_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Third edge is checked exactly as in attempt 1: a neighbour 53 px higher, whose b
            ' edge fills chiffre4b.
            If trg2 = 1 Then

                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle4_6.Top - 53 = ctrl3.Top And triangle4_6.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            Me.triangle4_6.Top = Me.triangle4_1.Top
                                            Me.triangle4_6.Left = Me.triangle4_1.Left
                                            triangle4_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated after attempt 2's snap, with the same return-and-exit
            ' outcome.
            For h = 1 To 61

                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle4_6.Top = ctrl4.Top And triangle4_6.Left = ctrl4.Left And ctrl4.Name <> "triangle4_6" Then
                                    triangle4_6.Enabled = True
                                    Me.triangle4_6.Top = Me.triangle4_1.Top
                                    Me.triangle4_6.Left = Me.triangle4_1.Left
                                    triangle4_6.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If
                    Next
                Next
            Next

            ' Attempt 2's rows pair chiffre2g with chiffre1d (8), chiffre3d with chiffre1g (1),
            ' and chiffre4b with chiffre1h (6). Ordering follows the same rules as in attempt 1.
            If trg2 = 1 Then
                fenetre2 = New calculseul
                fenetre2.Show()

                If operation = 1 Then

                    fenetre2.chiffre1.Text = chiffre2g
                    fenetre2.chiffre2.Text = chiffre1d
                    fenetre2.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' Subtraction keeps the larger operand first. Example: chiffre2g = 5 and
                    ' chiffre1d = 8 give "8 - 5".
                    If chiffre2g > chiffre1d Then
                        fenetre2.chiffre1.Text = chiffre2g
                        fenetre2.chiffre2.Text = chiffre1d
                    Else
                        fenetre2.chiffre1.Text = chiffre1d
                        fenetre2.chiffre2.Text = chiffre2g

                    End If
                    fenetre2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Multiplication picks operand order with the same 1-or-2 random draw.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre2.chiffre1.Text = chiffre2g
                        fenetre2.chiffre2.Text = chiffre1d
                    Else
                        fenetre2.chiffre1.Text = chiffre1d
                        fenetre2.chiffre2.Text = chiffre2g
                    End If
                    fenetre2.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        fenetre2.chiffre1.Text = chiffre2g
                        fenetre2.chiffre2.Text = chiffre1d
                    Else
                        fenetre2.chiffre1.Text = chiffre1d
                        fenetre2.chiffre2.Text = chiffre2g

                    End If
                    fenetre2.signe1.Text = ":"

                End If

                ' Row 2 appears only when the left neighbour's d edge matched.
                If trd2 = 1 Then

                    If operation = 1 Then
                        fenetre2.chiffre3.Text = chiffre3d
                        fenetre2.chiffre4.Text = chiffre1g
                        fenetre2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetre2.chiffre3.Text = chiffre3d
                            fenetre2.chiffre4.Text = chiffre1g
                        Else
                            fenetre2.chiffre3.Text = chiffre1g
                            fenetre2.chiffre4.Text = chiffre3d
                        End If
                        fenetre2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre2.chiffre3.Text = chiffre3d
                            fenetre2.chiffre4.Text = chiffre1g
                        Else
                            fenetre2.chiffre3.Text = chiffre1g
                            fenetre2.chiffre4.Text = chiffre3d
                        End If
                        fenetre2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetre2.chiffre3.Text = chiffre3d
                            fenetre2.chiffre4.Text = chiffre1g
                        Else
                            fenetre2.chiffre3.Text = chiffre1g
                            fenetre2.chiffre4.Text = chiffre3d
                        End If
                        fenetre2.signe2.Text = ":"
                    End If
                End If

                ' Row 3 appears only when the upper neighbour's b edge matched.
                If trh2 = 1 Then

                    If operation = 1 Then
                        fenetre2.chiffre5.Text = chiffre4b
                        fenetre2.chiffre6.Text = chiffre1h
                        fenetre2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            fenetre2.chiffre5.Text = chiffre4b
                            fenetre2.chiffre6.Text = chiffre1h
                        Else
                            fenetre2.chiffre5.Text = chiffre1h
                            fenetre2.chiffre6.Text = chiffre4b
                        End If
                        fenetre2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre2.chiffre5.Text = chiffre4b
                            fenetre2.chiffre6.Text = chiffre1h
                        Else
                            fenetre2.chiffre5.Text = chiffre1h
                            fenetre2.chiffre6.Text = chiffre4b
                        End If
                        fenetre2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            fenetre2.chiffre5.Text = chiffre4b
                            fenetre2.chiffre6.Text = chiffre1h
                        Else
                            fenetre2.chiffre5.Text = chiffre1h
                            fenetre2.chiffre6.Text = chiffre4b
                        End If
                        fenetre2.signe3.Text = ":"
                    End If
                End If

                ' Rows without a neighbour are filled with "/" and their result boxes disabled, as
                ' in attempt 1.
                If trd2 = 0 Then
                    fenetre2.chiffre3.Text = "/"
                    fenetre2.chiffre4.Text = "/"
                    fenetre2.resultat2.Text = "/"
                    fenetre2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    fenetre2.chiffre5.Text = "/"
                    fenetre2.chiffre6.Text = "/"
                    fenetre2.resultat3.Text = "/"
                    fenetre2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    fenetre2.total.Text = "/"
                    fenetre2.total.Enabled = False
                End If


                ' Operand labels are set only for the rows that were filled.
                If chiffremultiple = 1 Then
                    fenetre2.m1.Text = nombrechiffre & " x"
                    fenetre2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        fenetre2.m3.Text = nombrechiffre & " x"
                        fenetre2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        fenetre2.m5.Text = nombrechiffre & " x"
                        fenetre2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' Attempt 3 runs only when neither side attempt snapped. The piece lands 53 px below a
        ' placed odd piece, whose b edge (codes 2 or 4) meets this piece's h edge.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle4_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' The tolerance is centred on ctrl.Top + 53. Example: anchor Top
                                ' 200 and piece Top 258 give 258 − 200 − 53 = 5, which is
                                ' accepted, and the piece snaps to Top 253.
                                If triangle4_6.Top - ctrl.Top - 53 <= 10 And triangle4_6.Top - ctrl.Top - 53 >= -10 And triangle4_6.Left - ctrl.Left <= 10 And triangle4_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle4_6.Top = ctrl.Top + 53
                                        triangle4_6.Left = ctrl.Left
                                        triangle4_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        Me.triangle4_6.Top = Me.triangle4_1.Top
                                        Me.triangle4_6.Left = Me.triangle4_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The remaining edges here are the side ones: a neighbour 30 px left, whose d edge
            ' (codes 3 or 4) fills chiffre3d.
            If trg3 = 1 Then

                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle4_6.Left - 30 = ctrl2.Left And triangle4_6.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            Me.triangle4_6.Top = Me.triangle4_1.Top
                                            Me.triangle4_6.Left = Me.triangle4_1.Left
                                            triangle4_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Then a neighbour 30 px right, whose g edge (codes 1 or 4) fills chiffre4g; success
            ' sets trh3 even though this is a side edge.
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle4_6.Left + 30 = ctrl3.Left And triangle4_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            Me.triangle4_6.Top = Me.triangle4_1.Top
                                            Me.triangle4_6.Left = Me.triangle4_1.Left
                                            triangle4_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check runs once more for attempt 3's snapped position.
            For h = 1 To 61

                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle4_6.Top = ctrl4.Top And triangle4_6.Left = ctrl4.Left And ctrl4.Name <> "triangle4_6" Then
                                    triangle4_6.Enabled = True
                                    Me.triangle4_6.Top = Me.triangle4_1.Top
                                    Me.triangle4_6.Left = Me.triangle4_1.Left
                                    triangle4_6.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If
                    Next
                Next
            Next

            ' Attempt 3's rows pair chiffre2b with chiffre1h (6), chiffre3d with chiffre1g (1),
            ' and chiffre4g with chiffre1d (8).
            If trg3 = 1 Then
                fenetre3 = New calculseul
                fenetre3.Show()

                If operation = 1 Then
                    fenetre3.chiffre1.Text = chiffre2b
                    fenetre3.chiffre2.Text = chiffre1h
                    fenetre3.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Example: chiffre2b = 9 and chiffre1h = 6 give "9 - 6"; with chiffre2b = 4
                    ' the result is "6 - 4".
                    If chiffre2b > chiffre1h Then
                        fenetre3.chiffre1.Text = chiffre2b
                        fenetre3.chiffre2.Text = chiffre1h
                    Else
                        fenetre3.chiffre1.Text = chiffre1h
                        fenetre3.chiffre2.Text = chiffre2b
                    End If
                    fenetre3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre3.chiffre1.Text = chiffre2b
                        fenetre3.chiffre2.Text = chiffre1h
                    Else
                        fenetre3.chiffre1.Text = chiffre1h
                        fenetre3.chiffre2.Text = chiffre2b
                    End If
                    fenetre3.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        fenetre3.chiffre1.Text = chiffre2b
                        fenetre3.chiffre2.Text = chiffre1h
                    Else
                        fenetre3.chiffre1.Text = chiffre1h
                        fenetre3.chiffre2.Text = chiffre2b
                    End If
                    fenetre3.signe1.Text = ":"

                End If

                ' Row 2 is filled only when the left neighbour matched.
                If trd3 = 1 Then

                    If operation = 1 Then
                        fenetre3.chiffre3.Text = chiffre3d
                        fenetre3.chiffre4.Text = chiffre1g
                        fenetre3.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            fenetre3.chiffre3.Text = chiffre3d
                            fenetre3.chiffre4.Text = chiffre1g
                        Else

                            fenetre3.chiffre3.Text = chiffre1g
                            fenetre3.chiffre4.Text = chiffre3d
                        End If
                        fenetre3.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre3.chiffre3.Text = chiffre3d
                            fenetre3.chiffre4.Text = chiffre1g
                        Else
                            fenetre3.chiffre3.Text = chiffre1g
                            fenetre3.chiffre4.Text = chiffre3d
                        End If
                        fenetre3.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            fenetre3.chiffre3.Text = chiffre3d
                            fenetre3.chiffre4.Text = chiffre1g
                        Else

                            fenetre3.chiffre3.Text = chiffre1g
                            fenetre3.chiffre4.Text = chiffre3d
                        End If
                        fenetre3.signe2.Text = ":"

                    End If

                End If

                ' Row 3 is filled only when the right neighbour matched, using chiffre4g.
                If trh3 = 1 Then

                    If operation = 1 Then
                        fenetre3.chiffre5.Text = chiffre4g
                        fenetre3.chiffre6.Text = chiffre1d
                        fenetre3.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then
                            fenetre3.chiffre5.Text = chiffre4g
                            fenetre3.chiffre6.Text = chiffre1d
                        Else
                            fenetre3.chiffre5.Text = chiffre1d
                            fenetre3.chiffre6.Text = chiffre4g
                        End If
                        fenetre3.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre3.chiffre5.Text = chiffre4g
                            fenetre3.chiffre6.Text = chiffre1d
                        Else

                            fenetre3.chiffre5.Text = chiffre1d
                            fenetre3.chiffre6.Text = chiffre4g
                        End If
                        fenetre3.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            fenetre3.chiffre5.Text = chiffre4g
                            fenetre3.chiffre6.Text = chiffre1d
                        Else
                            fenetre3.chiffre5.Text = chiffre1d
                            fenetre3.chiffre6.Text = chiffre4g
                        End If
                        fenetre3.signe3.Text = ":"

                    End If

                End If

                ' Missing rows get the same "/" placeholders and disabled result fields as in the
                ' other attempts.
                If trd3 = 0 Then
                    fenetre3.chiffre3.Text = "/"
                    fenetre3.chiffre4.Text = "/"
                    fenetre3.resultat2.Text = "/"
                    fenetre3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    fenetre3.chiffre5.Text = "/"
                    fenetre3.chiffre6.Text = "/"
                    fenetre3.resultat3.Text = "/"
                    fenetre3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    fenetre3.total.Text = "/"
                    fenetre3.total.Enabled = False
                End If

                ' Operand labels again appear only on filled rows.
                If chiffremultiple = 1 Then
                    fenetre3.m1.Text = nombrechiffre & " x"
                    fenetre3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        fenetre3.m3.Text = nombrechiffre & " x"
                        fenetre3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        fenetre3.m5.Text = nombrechiffre & " x"
                        fenetre3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If


        ' No attempt snapped, for example because the drop was too low relative to socle1 or far
        ' from every placed piece, so the piece returns to triangle4_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle4_6.Top = triangle4_1.Top
            triangle4_6.Left = triangle4_1.Left
        End If

        ' Each successful placement raises compteurtriangle by exactly one, whichever attempt
        ' succeeded, and the new count is written into compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
