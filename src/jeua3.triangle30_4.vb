' Snaps a dragged triangle piece onto pieces already placed in Panel1 and turns each matching
' shared edge into one line of an arithmetic exercise. Placed pieces are found by rebuilding
' control names such as "triangle12_3" and keeping only the disabled ones. Edge colours and
' numbers come back through shared fields: the code sets couleur1 or chiffre, calls
' couleur_triangle or chiffrage, then reads couleur or chiffred, chiffreg or chiffreb, so each
' field must be set before its call. Per-release results are held in the trg, trd and trh flags
' and the chiffre fields, which the exercise window setup reads at the end.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the release of piece triangle30_4. A right-button release swaps it for triangle30_5.
    ''' Every other release then tries three anchors in turn: a placed piece to the left, then one
    ''' to the right, then one above. The first anchor found snaps the piece, checks its other two
    ''' sides and opens one exercise window. Any mismatch or overlap sends the piece back to where
    ''' triangle30_1 sits and leaves through one of the labels 1 to 12 at the end.
    ''' </summary>
    Private Sub triangle30_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle30_4.MouseUpEvent
        If e.button = 2 Then


            ' Right-button release hides this piece and shows triangle30_5 in front; the snap logic
            ' below does not run for triangle30_4.
            triangle30_4.Visible = 0
            triangle30_5.Visible = 1
            ' Bringing triangle30_5 to the front puts it above any overlapping control in Panel1,
            ' so it is the one drawn and clicked next.
            triangle30_5.BringToFront()
            Exit Sub

        End If
        ' Only a left-button release clears _mouseDown; any other button except the right one
        ' still runs the snapping logic below but leaves _mouseDown as it was.
        If e.button = 1 Then

            _mouseDown = False

        End If
        ' These nine flags are class fields, so they are cleared on every release. Otherwise
        ' results from an earlier drop would leak into this one and could open a window or add
        ' rows with stale values.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers this piece brings to each pairing: chiffre1g is paired with
        ' the value read from the piece on its left, chiffre1d with the piece on its right, and
        ' chiffre1h with the piece 53 pixels above.
        chiffre1g = 1
        chiffre1d = 9
        chiffre1h = 4
        ' Anchors are searched by name, using only odd suffixes 1, 3 and 5 for rows 1 to 61, which
        ' gives 183 candidate names such as "triangle7_3". Each name is compared with every
        ' control in Panel1.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                triangle = "triangle" + a.ToString + "_" + b.ToString

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then


                        ' In this handler a disabled control counts as a placed piece, because a
                        ' successful snap sets Enabled to 0. The drop must also sit above the base
                        ' by at least one piece height. For example, with socle1 at Top 500 and a
                        ' height of 50, only a Top below 450 is accepted.
                        If ctrl.Enabled = 0 And triangle30_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the suffix, so "triangle12_3" gives "coul12_3d". The length of 12 is
                            ' more than any suffix up to "61_5" needs.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur1 is set before couleur_triangle runs, and couleur is read
                            ' only after the call returns.
                            couleur_triangle()
                            ' The drop is accepted within 10 pixels on each axis of the spot just
                            ' right of the anchor. With the anchor at Left 200 and Top 100, a drop
                            ' at Left 236 and Top 95 gives offsets of 6 and -5 and snaps. A drop
                            ' at Left 241 gives 11 and is ignored.
                            If (triangle30_4.Top - ctrl.Top <= 10 And triangle30_4.Top - ctrl.Top >= -10) And (triangle30_4.Left - (ctrl.Left + 30) <= 10 And triangle30_4.Left - (ctrl.Left + 30) >= -10) Then
                                ' Colour 4 is accepted on every side in this handler: 3 or 4 here,
                                ' 2 or 4 for a left-facing edge, and 1 or 4 for a bottom edge.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    ' chiffrage is fed through the chiffre field and is read back
                                    ' from chiffred, so the anchor's number is copied out
                                    ' immediately, before the next chiffrage call overwrites it.
                                    chiffre2d = chiffred
                                    ' The piece is placed on exact coordinates, 30 pixels right of
                                    ' the anchor. The neighbour checks that follow rely on this,
                                    ' because they use exact equality instead of the 10-pixel
                                    ' tolerance.
                                    triangle30_4.Top = ctrl.Top
                                    triangle30_4.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed. Its own name has an
                                    ' even suffix, so it never appears among the odd-suffix
                                    ' anchors scanned in this handler.
                                    triangle30_4.Enabled = 0
                                    trg1 = 1

                                Else
                                    ' On a colour mismatch the piece goes back to triangle30_1's
                                    ' position. Enabled is left alone because this path runs
                                    ' before the piece was disabled.
                                    triangle30_4.Top = triangle30_1.Top
                                    triangle30_4.Left = triangle30_1.Left

                                    ' Every GoTo in this handler lands on the labels at the end of
                                    ' the Sub. It skips all later checks, the exercise window and
                                    ' the placement counter.
                                    GoTo 1


                                End If
                            End If
                        End If

                    End If
                Next ctrl
            Next
        Next
        ' With the piece snapped, its right-hand side is checked against any placed piece sitting
        ' exactly 30 pixels further right. If no such piece exists, trd1 stays 0 and the second
        ' exercise row is shown as unused.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" + c.ToString + "_" + d.ToString

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then


                            If ctrl2.Enabled = 0 Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Exact match only: a piece snapped at Left 230 and Top 100 looks
                                ' for a neighbour at exactly Left 260 and Top 100.
                                If (triangle30_4.Left + 30) = ctrl2.Left And triangle30_4.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' The neighbour's left-side number is kept in chiffre3g
                                        ' for pairing with chiffre1d in the second row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle30_4.Top = triangle30_1.Top
                                        triangle30_4.Left = triangle30_1.Left
                                        ' Enabled is set back to 1 because the snap earlier
                                        ' disabled the piece, and a rejected piece must not stay
                                        ' marked as placed.
                                        triangle30_4.Enabled = 1


                                        GoTo 2
                                    End If
                                End If

                            End If
                        End If
                    Next ctrl2
                Next
            Next
        End If
        ' The piece directly above must sit exactly 53 pixels higher at the same Left, and its
        ' bottom edge must have colour 1 or 4. A match fills chiffre4b for the third row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" + f.ToString + "_" + g.ToString

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then


                            If ctrl3.Enabled = 0 Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                ' Example: a piece snapped at Top 153 and Left 230 matches a
                                ' placed piece at Top 100 and Left 230.
                                If (triangle30_4.Top - 53) = ctrl3.Top And triangle30_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle30_4.Top = triangle30_1.Top
                                        triangle30_4.Left = triangle30_1.Left
                                        triangle30_4.Enabled = 1


                                        GoTo 3
                                    End If

                                End If
                            End If
                        End If
                    Next ctrl3
                Next
            Next
        End If
        ' Overlap guard: even-suffix names 2, 4 and 6 are scanned, and any disabled one at exactly
        ' the same spot rejects the drop. This runs even when no anchor was found, so an unsnapped
        ' drop landing exactly on a placed even piece is also sent back.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" + h.ToString + "_" + i.ToString

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then


                        If ctrl4.Enabled = 0 Then
                            ' The piece's own name is excluded, since after snapping it is itself
                            ' disabled and would otherwise always collide with itself.
                            If triangle30_4.Top = ctrl4.Top And triangle30_4.Left = ctrl4.Left And ctrl4.Name <> "triangle30_4" Then
                                triangle30_4.Enabled = 1
                                triangle30_4.Top = triangle30_1.Top
                                triangle30_4.Left = triangle30_1.Left
                                triangle30_4.Enabled = 1

                                ' Reaching this GoTo means the piece was sent back and re-enabled,
                                ' so no window opens and the counter is not incremented.
                                GoTo 4
                            End If
                        End If
                    End If
                Next ctrl4
            Next
        Next

        ' This block runs only when the left anchor matched and no GoTo fired, so every edge that
        ' touches a placed piece has already passed its colour check.
        If trg1 = 1 Then
            ' A new window is created and shown on every successful drop. Its labels are filled
            ' after Show, so they update on a form that is already visible.
            Dim calculseul As New calculseul
            calculseul.Show()
            ' operation picks the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any other value
            ' sets no text, and the labels keep their design-time contents.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the value that compares greater is written first. With chiffre2d
                ' at 7 and chiffre1g at 1, the row reads "7 - 1".
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer before each draw, so the order of the
                ' two numbers is not repeated from run to run.
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is
                ' always 1 or 2. For example, 0.7 gives Int(2.4) = 2, which puts chiffre1g first.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division puts the value that compares greater first, just as subtraction does,
                ' so with 8 and 2 the row reads "8 : 2".
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If
            ' The second row appears only if the right-hand neighbour existed and matched. It
            ' pairs that neighbour's number with this piece's chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the number of the piece above with chiffre1h. It is filled only
            ' when trh1 was set by the check 53 pixels up.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4b
                    calculseul.chiffre6.Text = chiffre1h
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = ":"
                End If
            End If
            ' A side with no neighbour gets "/" in both operands and in its result box, and that
            ' result box is disabled so it cannot be filled in.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = 0
            End If
            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = 0
            End If
            ' The total box is disabled when only the first row is in use, so it stays active only
            ' when at least two pairs exist.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = 0
            End If
            ' When chiffremultiple is 1, the multiplier labels of the rows in use get
            ' nombrechiffre followed by " x". For example, 3 gives "3 x", while unused rows keep
            ' their labels unchanged.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If
            End If


        End If

        ' The second attempt runs only if no left anchor was within tolerance. It looks for a
        ' placed piece on the right, so this piece should sit 30 pixels to its left.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" + a.ToString + "_" + b.ToString

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = 0 And triangle30_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' This mirrors the first tolerance test. With the anchor at Left
                                ' 260, the target is Left 230, and drops from 220 to 240 are
                                ' accepted.
                                If (triangle30_4.Top - ctrl.Top <= 10 And triangle30_4.Top - ctrl.Top >= -10) And (triangle30_4.Left - (ctrl.Left - 30) <= 10 And triangle30_4.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle30_4.Top = ctrl.Top
                                        triangle30_4.Left = ctrl.Left - 30
                                        triangle30_4.Enabled = 0
                                        trg2 = 1
                                        ' gauche is set only on this path and is never cleared in
                                        ' this handler.
                                        gauche = 1
                                    Else
                                        triangle30_4.Top = triangle30_1.Top
                                        triangle30_4.Left = triangle30_1.Left

                                        GoTo 5
                                    End If
                                End If
                            End If

                        End If
                    Next ctrl
                Next
            Next
            ' Once snapped from the right, the other sides are checked: a piece exactly 30 pixels
            ' to the left must show colour 3 or 4 on its matching edge, and its number goes to
            ' chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" + c.ToString + "_" + d.ToString

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' Exact test: a piece snapped at Left 230 looks for a left
                                    ' neighbour at exactly Left 200 on the same Top.
                                    If (triangle30_4.Left - 30) = ctrl2.Left And triangle30_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle30_4.Top = triangle30_1.Top
                                            triangle30_4.Left = triangle30_1.Left
                                            triangle30_4.Enabled = 1


                                            GoTo 6
                                        End If
                                    End If

                                End If
                            End If
                        Next ctrl2
                    Next
                Next
            End If
            ' The check above is the same as in the first attempt and reuses chiffre4b. A mismatch
            ' re-enables the piece and sends it back.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" + f.ToString + "_" + g.ToString

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If (triangle30_4.Top - 53) = ctrl3.Top And triangle30_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle30_4.Top = triangle30_1.Top
                                            triangle30_4.Left = triangle30_1.Left
                                            triangle30_4.Enabled = 1


                                            GoTo 7
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next
                Next
            End If
            ' The same overlap guard runs again because this attempt may have moved the piece onto
            ' new exact coordinates.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" + h.ToString + "_" + i.ToString

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = 0 Then
                                If triangle30_4.Top = ctrl4.Top And triangle30_4.Left = ctrl4.Left And ctrl4.Name <> "triangle30_4" Then
                                    triangle30_4.Enabled = 1
                                    triangle30_4.Top = triangle30_1.Top
                                    triangle30_4.Left = triangle30_1.Left
                                    triangle30_4.Enabled = 1

                                    GoTo 8
                                End If
                            End If
                        End If
                    Next ctrl4
                Next
            Next


            ' In this attempt the first row pairs the right-hand anchor's number chiffre2g with
            ' chiffre1d. The second row pairs the left neighbour's chiffre3d with chiffre1g.
            If trg2 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = ":"
                End If
                ' The ordering rules are the same as in the first window: random for "x", and the
                ' value that compares greater first for "-" and ":".
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If
                ' The third row again pairs the piece above, chiffre4b, with chiffre1h, and it is
                ' shown only when trh2 is set.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If
                ' Unused rows are marked with "/" and disabled, just as in the first window, with
                ' trd2 and trh2 deciding which rows are unused.
                If trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = 0
                End If
                If trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = 0
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = 0
                End If
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' The third attempt runs only when neither side anchor was found. It looks for a placed
        ' piece above whose bottom edge this piece should sit 53 pixels under.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" + a.ToString + "_" + b.ToString

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then


                            If ctrl.Enabled = 0 And triangle30_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' Example: with the anchor at Top 100 and Left 230, a drop at Top
                                ' 160 and Left 225 gives offsets of 7 and -5 and snaps to Top 153
                                ' and Left 230.
                                If (triangle30_4.Top - ctrl.Top - 53 <= 10 And triangle30_4.Top - ctrl.Top - 53 >= -10) And (triangle30_4.Left - ctrl.Left <= 10 And triangle30_4.Left - ctrl.Left >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The piece is snapped exactly 53 pixels below the anchor
                                        ' so that the exact side checks that follow can match.
                                        triangle30_4.Top = ctrl.Top + 53
                                        triangle30_4.Left = ctrl.Left
                                        triangle30_4.Enabled = 0
                                        ' trg3 marks this attempt's anchor the same way trg1 and
                                        ' trg2 do, so the send-back and counter checks at the end
                                        ' treat all three attempts alike.
                                        trg3 = 1
                                    Else
                                        triangle30_4.Top = triangle30_1.Top
                                        triangle30_4.Left = triangle30_1.Left

                                        GoTo 9
                                    End If
                                End If
                            End If

                        End If
                    Next ctrl
                Next
            Next
            ' With an above anchor, the left neighbour, exactly 30 pixels left with colour 3 or 4,
            ' fills chiffre3d and trd3 for the second row.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" + c.ToString + "_" + d.ToString

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle30_4.Left - 30) = ctrl2.Left And triangle30_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle30_4.Top = triangle30_1.Top
                                            triangle30_4.Left = triangle30_1.Left
                                            triangle30_4.Enabled = 1


                                            GoTo 10
                                        End If
                                    End If

                                End If
                            End If
                        Next ctrl2
                    Next
                Next
            End If
            ' Here the third flag, trh3, records the right neighbour exactly 30 pixels right with
            ' colour 2 or 4. Its number goes to chiffre4g rather than chiffre4b.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" + f.ToString + "_" + g.ToString

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    ' Example: a piece snapped at Left 230 and Top 153 looks for a
                                    ' right neighbour at exactly Left 260 and Top 153.
                                    If (triangle30_4.Left + 30) = ctrl3.Left And triangle30_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle30_4.Top = triangle30_1.Top
                                            triangle30_4.Left = triangle30_1.Left
                                            triangle30_4.Enabled = 1


                                            GoTo 11
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next
                Next
            End If
            ' The overlap guard is repeated for the position reached through the above anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" + h.ToString + "_" + i.ToString

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = 0 Then
                                If triangle30_4.Top = ctrl4.Top And triangle30_4.Left = ctrl4.Left And ctrl4.Name <> "triangle30_4" Then
                                    triangle30_4.Enabled = 1
                                    triangle30_4.Top = triangle30_1.Top
                                    triangle30_4.Left = triangle30_1.Left
                                    triangle30_4.Enabled = 1

                                    GoTo 12
                                End If
                            End If
                        End If
                    Next ctrl4
                Next
            Next

            ' The first row pairs the above anchor's chiffre2b with chiffre1h. The second row
            ' pairs chiffre3d with chiffre1g, and the third pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2b
                    calculseul.chiffre2.Text = chiffre1h
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If
                ' The third row depends on trh3, the right-hand neighbour in this attempt, and
                ' uses the same ordering rules per sign.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4g
                        calculseul.chiffre6.Text = chiffre1d
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If
                ' Rows whose neighbours were absent get "/" and disabled result boxes. The total
                ' box is disabled as well when only the first row remains.
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = 0
                End If
                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = 0
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = 0
                End If
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' No anchor in any attempt: the piece returns to triangle30_1's position. It was never
        ' disabled on this path, so Enabled needs no reset.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle30_4.Top = triangle30_1.Top
            triangle30_4.Left = triangle30_1.Left
        End If

        ' This point is reached only when no GoTo fired, so the counter rises once per accepted
        ' placement, and the compteur label shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

1:
2:
3:
4:
5:
6:
7:
8:
9:
10:
11:
12:

    End Sub
End Class
