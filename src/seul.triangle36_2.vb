' Handles the mouse release of the triangle36_2 piece on the seul form. The handler tries to snap
' the piece against an already placed odd-numbered triangle in Panel1, checks the colour code and
' number on each touching edge, and on success opens a calculseul window holding up to three
' arithmetic exercises. It tries three placements in a fixed order: with the anchor to the piece's
' left, then to its right, then above it. Each later attempt runs only while the earlier ones
' found no anchor. Controls whose Enabled is False count as placed, and the handler disables
' triangle36_2 itself when it snaps. A colour mismatch, an overlap with a placed even-numbered
' triangle, or finding no anchor sends the piece back to triangle36_1's position without raising
' the counter.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' The result is built in stages that share class-level state. Each stage fills the tr* flags
    ''' and chiffre* values, then a form-filling block reads them, so the order of the stages
    ''' matters. couleur_triangle is always called with couleur1 set just before, and chiffrage with
    ''' chiffre set just before. The handler leaves through Exit Sub as soon as a check fails, so
    ''' nothing after that point runs for this drop.
    ''' </summary>
    Private Sub triangle36_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle36_2.MouseUpEvent

        ' Button 2 is the right button. It swaps this piece for triangle36_3, which is brought to
        ' the front in its place. The drop handling below does not run afterwards.
        If e.button = 2 Then
            triangle36_2.Visible = False
            triangle36_3.Visible = True
            triangle36_3.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown. Other buttons, apart from the right button
        ' handled above, leave it untouched.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are not declared in this method, so they would still hold the previous
        ' drop's outcome unless cleared here. trg*, trd* and trh* are set per attempt: 1 for the
        ' left-anchor attempt, 2 for the right-anchor attempt and 3 for the above-anchor attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are fixed values for this piece's own edges, under the suffixes g, d and h. Each
        ' exercise pairs one of them with the number read from the touching edge of a neighbour.
        chiffre1g = 6
        chiffre1d = 6
        chiffre1h = 3

        ' First attempt: the anchor sits to the left of the piece. Only names with an odd second
        ' number (_1, _3, _5) are tried, for rows 1 to 61. Every candidate name is compared
        ' against every control in Panel1.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' A disabled control is treated as already placed. The piece must also be
                        ' dropped higher than socle1.Top minus one triangle height. A drop at that
                        ' level or lower never snaps here.
                        If ctrl.Enabled = False And triangle36_2.Top < socle1.Top - triangle1_1.Height Then
                            ' "triangle" is eight characters, so Mid from position 9 keeps the
                            ' suffix. For example, "triangle12_3" gives "12_3", and the key
                            ' becomes "coul12_3d". A length of 12 simply takes whatever remains.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is tested right after this call, and couleur1 is the key
                            ' prepared for it.
                            couleur_triangle()

                            ' This is a ±10 pixel tolerance around the spot 30 pixels right of the
                            ' anchor. Example: an anchor at Left 200, Top 100 and a drop at Left
                            ' 236, Top 95 give 236 − 230 = 6 and 95 − 100 = −5. Both are within
                            ' range, so the piece snaps.
                            If triangle36_2.Top - ctrl.Top <= 10 And triangle36_2.Top - ctrl.Top >= -10 And triangle36_2.Left - (ctrl.Left + 30) <= 10 And triangle36_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only codes 2 and 4 accept a neighbour on this side. Any other
                                ' code on a matching anchor rejects the drop outright.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with chiffre naming the anchor's d edge,
                                    ' and chiffred is read right after it.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece snaps exactly, to Left 230 and Top 100 in the
                                    ' example above. The later neighbour tests depend on this,
                                    ' because they compare positions for strict equality.
                                    triangle36_2.Top = ctrl.Top
                                    triangle36_2.Left = ctrl.Left + 30
                                    ' Disabling the piece makes it count as placed for every later
                                    ' scan.
                                    triangle36_2.Enabled = False

                                    trg1 = 1

                                Else
                                    ' A wrong colour on a matching anchor returns the piece to
                                    ' triangle36_1's spot, and the handler stops before any
                                    ' exercise is built.
                                    triangle36_2.Top = triangle36_1.Top
                                    triangle36_2.Left = triangle36_1.Left
                                    Exit Sub
                                End If


                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' This runs only after a snap. It looks for a placed piece exactly 30 pixels to the right
        ' on the same row and checks that neighbour's g edge.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is used, with no tolerance. With the piece at
                                ' Left 230, Top 100, the neighbour must sit at exactly Left 260,
                                ' Top 100.
                                If triangle36_2.Left + 30 = ctrl2.Left And triangle36_2.Top = ctrl2.Top Then
                                    ' Codes 3 and 4 accept this side. A neighbour with any other
                                    ' code undoes the whole drop, even though the left anchor
                                    ' matched.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Enabled is restored here because the snap disabled the
                                        ' piece. Otherwise the piece would keep counting as placed
                                        ' after being sent back.
                                        triangle36_2.Top = triangle36_1.Top
                                        triangle36_2.Left = triangle36_1.Left
                                        triangle36_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If

        ' This is the third edge for this attempt: a placed piece directly above, sharing Left,
        ' whose b edge is checked.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Rows are 53 pixels apart. A piece at Top 100 needs the neighbour
                                ' at exactly Top 47 with the same Left.
                                If triangle36_2.Top - 53 = ctrl3.Top And triangle36_2.Left = ctrl3.Left Then
                                    ' Codes 1 and 4 accept this edge. The value read is stored in
                                    ' chiffre4b, which the right-anchor attempt also uses.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle36_2.Top = triangle36_1.Top
                                        triangle36_2.Left = triangle36_1.Left
                                        triangle36_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If
        ' This overlap check runs whether or not the piece snapped. Any disabled even-numbered
        ' triangle (_2, _4, _6) at exactly the piece's Top and Left rejects the drop.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops the piece from matching itself. triangle36_2 is
                            ' even-numbered and has just been disabled by the snap.
                            If triangle36_2.Top = ctrl4.Top And triangle36_2.Left = ctrl4.Left And ctrl4.Name <> "triangle36_2" Then
                                triangle36_2.Enabled = True
                                triangle36_2.Top = triangle36_1.Top
                                triangle36_2.Left = triangle36_1.Left
                                triangle36_2.Enabled = True
                                ' Leaving here also skips the exercise window and the counter
                                ' update further down.
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' The exercise window is built only for this attempt's snap. trd1 and trh1 then decide
        ' which of the three exercise rows are filled.
        If trg1 = 1 Then
            ' A new calculseul window is created and shown on every successful drop. Its fields
            ' are filled after Show.
            Dim triangle36 As New calculseul
            triangle36.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            '************************************************add et subtract 1

            If operation = 1 Then
                ' For addition, the anchor's number comes first and the piece's g value second,
                ' e.g. chiffre2d 4 gives "4 + 6".
                triangle36.chiffre1.Text = chiffre2d
                triangle36.chiffre2.Text = chiffre1g
                triangle36.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the larger value comes first. Example: chiffre2d 4 against 6
                ' gives "6 − 4". On a tie, the Else order is used, and both operands are equal
                ' anyway.
                If chiffre2d > chiffre1g Then
                    triangle36.chiffre1.Text = chiffre2d
                    triangle36.chiffre2.Text = chiffre1g
                Else
                    triangle36.chiffre1.Text = chiffre1g
                    triangle36.chiffre2.Text = chiffre2d
                End If

                triangle36.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so the expression lies in
                ' [1, 3) and Int gives 1 or 2. For example, 0.7 gives 2.4, then 2. The operand
                ' order is therefore random.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    triangle36.chiffre1.Text = chiffre2d
                    triangle36.chiffre2.Text = chiffre1g
                Else
                    triangle36.chiffre1.Text = chiffre1g
                    triangle36.chiffre2.Text = chiffre2d
                End If

                triangle36.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first rule as subtraction. The sign shown is ":".
                If chiffre2d > chiffre1g Then
                    triangle36.chiffre1.Text = chiffre2d
                    triangle36.chiffre2.Text = chiffre1g
                Else
                    triangle36.chiffre1.Text = chiffre1g
                    triangle36.chiffre2.Text = chiffre2d
                End If

                triangle36.signe1.Text = ":"
            End If

            '******************************************************* add et subtract 2
            If trd1 = 1 Then
                ' The second row pairs the right neighbour's g value with the piece's d value,
                ' using the same per-operation ordering rules.
                If operation = 1 Then
                    triangle36.chiffre3.Text = chiffre3g
                    triangle36.chiffre4.Text = chiffre1d
                    triangle36.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first: e.g. chiffre3g 9 against chiffre1d 6 gives "9 − 6".
                    If chiffre3g > chiffre1d Then
                        triangle36.chiffre3.Text = chiffre3g
                        triangle36.chiffre4.Text = chiffre1d
                    Else
                        triangle36.chiffre3.Text = chiffre1d
                        triangle36.chiffre4.Text = chiffre3g
                    End If

                    triangle36.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' A fresh random draw decides the order for this row independently of the
                    ' first row.
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        triangle36.chiffre3.Text = chiffre3g
                        triangle36.chiffre4.Text = chiffre1d
                    Else
                        triangle36.chiffre3.Text = chiffre1d
                        triangle36.chiffre4.Text = chiffre3g
                    End If

                    triangle36.signe2.Text = "x"
                ElseIf operation = 4 Then
                    ' For division, the larger value again goes first.
                    If chiffre3g > chiffre1d Then
                        triangle36.chiffre3.Text = chiffre3g
                        triangle36.chiffre4.Text = chiffre1d
                    Else
                        triangle36.chiffre3.Text = chiffre1d
                        triangle36.chiffre4.Text = chiffre3g
                    End If

                    triangle36.signe2.Text = ":"
                End If

            End If
            '******************************************************* add et subtract 3
            If trh1 = 1 Then
                ' The third row pairs the upper neighbour's b value with the piece's h value.
                If operation = 1 Then
                    triangle36.chiffre5.Text = chiffre4b
                    triangle36.chiffre6.Text = chiffre1h
                    triangle36.signe3.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first: e.g. chiffre4b 2 against chiffre1h 3 gives "3 − 2".
                    If chiffre4b > chiffre1h Then
                        triangle36.chiffre5.Text = chiffre4b
                        triangle36.chiffre6.Text = chiffre1h
                    Else
                        triangle36.chiffre5.Text = chiffre1h
                        triangle36.chiffre6.Text = chiffre4b
                    End If

                    triangle36.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' This row gets its own draw of 1 or 2 to decide the operand order.
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        triangle36.chiffre5.Text = chiffre4b
                        triangle36.chiffre6.Text = chiffre1h
                    Else
                        triangle36.chiffre5.Text = chiffre1h
                        triangle36.chiffre6.Text = chiffre4b
                    End If

                    triangle36.signe3.Text = "x"
                ElseIf operation = 4 Then
                    ' For division, the larger of chiffre4b and chiffre1h goes first.
                    If chiffre4b > chiffre1h Then
                        triangle36.chiffre5.Text = chiffre4b
                        triangle36.chiffre6.Text = chiffre1h
                    Else
                        triangle36.chiffre5.Text = chiffre1h
                        triangle36.chiffre6.Text = chiffre4b
                    End If

                    triangle36.signe3.Text = ":"
                End If

            End If

            ' Without a right neighbour, the second row is shown as "/" and its answer box is
            ' disabled.
            If trd1 = 0 Then
                triangle36.chiffre3.Text = "/"
                triangle36.chiffre4.Text = "/"
                triangle36.resultat2.Text = "/"
                triangle36.resultat2.Enabled = False

            End If
            ' Without an upper neighbour, the third row is blanked the same way.
            If trh1 = 0 Then
                triangle36.chiffre5.Text = "/"
                triangle36.chiffre6.Text = "/"
                triangle36.resultat3.Text = "/"
                triangle36.resultat3.Enabled = False

            End If
            ' The total is disabled only when both extra rows are empty. With just one extra row
            ' present, it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                triangle36.total.Text = "/"
                triangle36.total.Enabled = False

            End If
            '****************************** multiplier
            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, each filled operand gets a "nombrechiffre x" prefix
                ' label. Rows that were blanked above get none.
                triangle36.m1.Text = nombrechiffre & " x"
                triangle36.m2.Text = nombrechiffre & " x"
                ' The m3 and m4 labels are set only when the second row exists.
                If trd1 = 1 Then
                    triangle36.m3.Text = nombrechiffre & " x"
                    triangle36.m4.Text = nombrechiffre & " x"
                End If
                ' The m5 and m6 labels are set only when the third row exists.
                If trh1 = 1 Then
                    triangle36.m5.Text = nombrechiffre & " x"
                    triangle36.m6.Text = nombrechiffre & " x"

                End If
            End If
        End If

        ' Second attempt, tried only if the first found no anchor: the anchor is now to the right,
        ' and the piece goes 30 pixels left of it.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            ' The same socle height limit applies as in the first attempt.
                            If ctrl.Enabled = False And triangle36_2.Top < socle1.Top - triangle1_1.Height Then
                                ' This time the anchor's g edge is the one facing the piece.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: an anchor at Left 200 gives a target of 170, and a drop
                                ' at Left 163 gives 163 − 170 = −7, which is within ±10.
                                If triangle36_2.Top - ctrl.Top <= 10 And triangle36_2.Top - ctrl.Top >= -10 And triangle36_2.Left - (ctrl.Left - 30) <= 10 And triangle36_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Codes 3 and 4 accept this side, and chiffreg is read after
                                    ' chiffrage.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle36_2.Top = ctrl.Top
                                        ' Snapping to exactly 30 pixels left lets the
                                        ' exact-equality neighbour tests below line up.
                                        triangle36_2.Left = ctrl.Left - 30
                                        triangle36_2.Enabled = False

                                        trg2 = 1
                                        ' gauche is not among the flags cleared at the start, so
                                        ' it stays 1 after later drops.
                                        gauche = 1
                                    Else
                                        ' As in the first attempt, a colour mismatch sends the
                                        ' piece back without any exercise.
                                        triangle36_2.Top = triangle36_1.Top
                                        triangle36_2.Left = triangle36_1.Left
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' This looks for a placed piece 30 pixels further left, whose d edge faces the piece's
            ' g edge.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' For example, a piece at Left 170 needs the neighbour at
                                    ' exactly Left 140 on the same Top.
                                    If triangle36_2.Left - 30 = ctrl2.Left And triangle36_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A wrong code here undoes the snap and re-enables the
                                            ' piece before leaving.
                                            triangle36_2.Top = triangle36_1.Top
                                            triangle36_2.Left = triangle36_1.Left
                                            triangle36_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' This checks a piece directly above, 53 pixels up at the same Left, through its b
            ' edge.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' Example: a piece at Top 100 needs a neighbour at Top 47.
                                    If triangle36_2.Top - 53 = ctrl3.Top And triangle36_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            ' Any other code on the upper neighbour rejects the
                                            ' drop and restores the piece.
                                            triangle36_2.Top = triangle36_1.Top
                                            triangle36_2.Left = triangle36_1.Left
                                            triangle36_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' This is the same overlap check against placed even-numbered triangles, now for the
            ' right-anchor position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' An exact match on both Top and Left is needed, and the piece's
                                ' own name is skipped.
                                If triangle36_2.Top = ctrl4.Top And triangle36_2.Left = ctrl4.Left And ctrl4.Name <> "triangle36_2" Then
                                    triangle36_2.Enabled = True
                                    triangle36_2.Top = triangle36_1.Top
                                    triangle36_2.Left = triangle36_1.Left
                                    triangle36_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The window is filled only when the right-anchor attempt succeeded.
            If trg2 = 1 Then
                ' Inside this block the local name triangle36_2 refers to the new calculseul
                ' window, not to the piece control. Every triangle36_2 field set below belongs to
                ' the window.
                Dim triangle36_2 As New calculseul
                triangle36_2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                ' The first row pairs the anchor's g value with the piece's d value.
                If operation = 1 Then
                    triangle36_2.chiffre1.Text = chiffre2g
                    triangle36_2.chiffre2.Text = chiffre1d
                    triangle36_2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger first: e.g. chiffre2g 3 against 6 gives "6 − 3".
                    If chiffre2g > chiffre1d Then
                        triangle36_2.chiffre1.Text = chiffre2g
                        triangle36_2.chiffre2.Text = chiffre1d
                    Else
                        triangle36_2.chiffre1.Text = chiffre1d
                        triangle36_2.chiffre2.Text = chiffre2g
                    End If

                    triangle36_2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    ' A draw of 1 puts the anchor's value first, and a draw of 2 puts the piece's
                    ' value first.
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        triangle36_2.chiffre1.Text = chiffre2g
                        triangle36_2.chiffre2.Text = chiffre1d
                    Else
                        triangle36_2.chiffre1.Text = chiffre1d
                        triangle36_2.chiffre2.Text = chiffre2g
                    End If

                    triangle36_2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    ' For division, the larger value leads.
                    If chiffre2g > chiffre1d Then
                        triangle36_2.chiffre1.Text = chiffre2g
                        triangle36_2.chiffre2.Text = chiffre1d
                    Else
                        triangle36_2.chiffre1.Text = chiffre1d
                        triangle36_2.chiffre2.Text = chiffre2g
                    End If

                    triangle36_2.signe1.Text = ":"
                End If
                ' The second row pairs the left neighbour's d value with the piece's g value.
                If trd2 = 1 Then
                    If operation = 1 Then
                        triangle36_2.chiffre3.Text = chiffre3d
                        triangle36_2.chiffre4.Text = chiffre1g
                        triangle36_2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        ' Ties fall to the Else branch, so chiffre1g is shown first.
                        If chiffre3d > chiffre1g Then
                            triangle36_2.chiffre3.Text = chiffre3d
                            triangle36_2.chiffre4.Text = chiffre1g


                        Else
                            triangle36_2.chiffre3.Text = chiffre1g
                            triangle36_2.chiffre4.Text = chiffre3d

                        End If

                        triangle36_2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        ' This row has its own random operand order.
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            triangle36_2.chiffre3.Text = chiffre3d
                            triangle36_2.chiffre4.Text = chiffre1g
                        Else
                            triangle36_2.chiffre3.Text = chiffre1g
                            triangle36_2.chiffre4.Text = chiffre3d
                        End If

                        triangle36_2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        ' For division, the larger value leads, as for subtraction.
                        If chiffre3d > chiffre1g Then
                            triangle36_2.chiffre3.Text = chiffre3d
                            triangle36_2.chiffre4.Text = chiffre1g


                        Else
                            triangle36_2.chiffre3.Text = chiffre1g
                            triangle36_2.chiffre4.Text = chiffre3d

                        End If

                        triangle36_2.signe2.Text = ":"
                    End If

                End If
                ' The third row again uses the upper neighbour's b value against the piece's h
                ' value.
                If trh2 = 1 Then
                    If operation = 1 Then
                        triangle36_2.chiffre5.Text = chiffre4b
                        triangle36_2.chiffre6.Text = chiffre1h
                        triangle36_2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        ' Larger first: e.g. 5 against 3 gives "5 − 3".
                        If chiffre4b > chiffre1h Then
                            triangle36_2.chiffre5.Text = chiffre4b
                            triangle36_2.chiffre6.Text = chiffre1h

                        Else
                            triangle36_2.chiffre5.Text = chiffre1h
                            triangle36_2.chiffre6.Text = chiffre4b
                        End If

                        triangle36_2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        ' A draw of 1 or 2 picks the operand order.
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            triangle36_2.chiffre5.Text = chiffre4b
                            triangle36_2.chiffre6.Text = chiffre1h
                        Else
                            triangle36_2.chiffre5.Text = chiffre1h
                            triangle36_2.chiffre6.Text = chiffre4b
                        End If

                        triangle36_2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        ' For division, the larger of the two leads.
                        If chiffre4b > chiffre1h Then
                            triangle36_2.chiffre5.Text = chiffre4b
                            triangle36_2.chiffre6.Text = chiffre1h

                        Else
                            triangle36_2.chiffre5.Text = chiffre1h
                            triangle36_2.chiffre6.Text = chiffre4b
                        End If

                        triangle36_2.signe3.Text = ":"
                    End If

                End If

                ' Without a left neighbour, the second row is blanked and its answer box disabled.
                If trd2 = 0 Then
                    triangle36_2.chiffre3.Text = "/"
                    triangle36_2.chiffre4.Text = "/"
                    triangle36_2.resultat2.Text = "/"
                    triangle36_2.resultat2.Enabled = False

                End If
                ' Without an upper neighbour, the third row is blanked.
                If trh2 = 0 Then
                    triangle36_2.chiffre5.Text = "/"
                    triangle36_2.chiffre6.Text = "/"
                    triangle36_2.resultat3.Text = "/"
                    triangle36_2.resultat3.Enabled = False

                End If
                ' The total box is disabled only when neither extra row exists.
                If trd2 = 0 And trh2 = 0 Then
                    triangle36_2.total.Text = "/"
                    triangle36_2.total.Enabled = False

                End If
                '****************************** multiplier
                If chiffremultiple = 1 Then
                    ' Multiplier labels are added only to rows that hold an exercise.
                    triangle36_2.m1.Text = nombrechiffre & " x"
                    triangle36_2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        triangle36_2.m3.Text = nombrechiffre & " x"
                        triangle36_2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        triangle36_2.m5.Text = nombrechiffre & " x"
                        triangle36_2.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If
        End If
        ' Third attempt, reached only when neither side anchor matched: the anchor is above, and
        ' the piece goes 53 pixels below it.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            ' The socle height limit still applies to this attempt.
                            If ctrl.Enabled = False And triangle36_2.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's b edge is the one facing the piece here.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' Example: an anchor at Top 100, Left 200 and a drop at Top 150,
                                ' Left 207 give 150 − 100 − 53 = −3 and 7. Both are within ±10.
                                If triangle36_2.Top - ctrl.Top - 53 <= 10 And triangle36_2.Top - ctrl.Top - 53 >= -10 And triangle36_2.Left - ctrl.Left <= 10 And triangle36_2.Left - ctrl.Left >= -10 Then
                                    ' Codes 1 and 4 accept this edge, and chiffreb is read after
                                    ' chiffrage.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' In the example, the piece snaps to exactly Top 153, Left
                                        ' 200.
                                        triangle36_2.Top = ctrl.Top + 53
                                        triangle36_2.Left = ctrl.Left
                                        triangle36_2.Enabled = False

                                        trg3 = 1

                                    Else
                                        ' A wrong code on a matching upper anchor sends the piece
                                        ' back with no exercise.
                                        triangle36_2.Top = triangle36_1.Top
                                        triangle36_2.Left = triangle36_1.Left
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' This checks a placed piece 30 pixels to the left on the same row, through its d
            ' edge.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' With the piece at Left 200, the neighbour must be at exactly
                                    ' Left 170.
                                    If triangle36_2.Left - 30 = ctrl2.Left And triangle36_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            ' A mismatch re-enables the piece and restores its
                                            ' position.
                                            triangle36_2.Top = triangle36_1.Top
                                            triangle36_2.Left = triangle36_1.Left
                                            triangle36_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' This checks a placed piece 30 pixels to the right, through its g edge.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' With the piece at Left 200, the neighbour must be at exactly
                                    ' Left 230.
                                    If triangle36_2.Left + 30 = ctrl3.Left And triangle36_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            ' A wrong code here also undoes the snap before
                                            ' leaving.
                                            triangle36_2.Top = triangle36_1.Top
                                            triangle36_2.Left = triangle36_1.Left
                                            triangle36_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' The last overlap check, for the below-anchor position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' Any disabled even-numbered triangle at the same exact spot,
                                ' other than the piece itself, rejects the drop.
                                If triangle36_2.Top = ctrl4.Top And triangle36_2.Left = ctrl4.Left And ctrl4.Name <> "triangle36_2" Then
                                    triangle36_2.Enabled = True
                                    triangle36_2.Top = triangle36_1.Top
                                    triangle36_2.Left = triangle36_1.Left
                                    triangle36_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The window is filled only when the below-anchor attempt succeeded.
            If trg3 = 1 Then
                ' As in the right-anchor block, triangle36_2 names the new calculseul window
                ' within this block.
                Dim triangle36_2 As New calculseul
                triangle36_2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                ' The first row pairs the upper anchor's b value with the piece's h value.
                If operation = 1 Then
                    triangle36_2.chiffre1.Text = chiffre2b
                    triangle36_2.chiffre2.Text = chiffre1h
                    triangle36_2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Larger first: e.g. chiffre2b 1 against 3 gives "3 − 1".
                    If chiffre2b > chiffre1h Then
                        triangle36_2.chiffre1.Text = chiffre2b
                        triangle36_2.chiffre2.Text = chiffre1h
                    Else
                        triangle36_2.chiffre1.Text = chiffre1h
                        triangle36_2.chiffre2.Text = chiffre2b
                    End If

                    triangle36_2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    ' Int(2 * Rnd() + 1) yields 1 or 2, which decides the order.
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        triangle36_2.chiffre1.Text = chiffre2b
                        triangle36_2.chiffre2.Text = chiffre1h
                    Else
                        triangle36_2.chiffre1.Text = chiffre1h
                        triangle36_2.chiffre2.Text = chiffre2b
                    End If

                    triangle36_2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    ' For division, the larger value leads.
                    If chiffre2b > chiffre1h Then
                        triangle36_2.chiffre1.Text = chiffre2b
                        triangle36_2.chiffre2.Text = chiffre1h
                    Else
                        triangle36_2.chiffre1.Text = chiffre1h
                        triangle36_2.chiffre2.Text = chiffre2b
                    End If

                    triangle36_2.signe1.Text = ":"
                End If

                ' The second row uses the left neighbour's d value against the piece's g value.
                If trd3 = 1 Then

                    If operation = 1 Then
                        triangle36_2.chiffre3.Text = chiffre3d
                        triangle36_2.chiffre4.Text = chiffre1g
                        triangle36_2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        ' Larger first, with a tie putting chiffre1g first.
                        If chiffre3d > chiffre1g Then
                            triangle36_2.chiffre3.Text = chiffre3d
                            triangle36_2.chiffre4.Text = chiffre1g
                        Else
                            triangle36_2.chiffre3.Text = chiffre1g
                            triangle36_2.chiffre4.Text = chiffre3d
                        End If

                        triangle36_2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        ' This row's operand order is drawn separately.
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            triangle36_2.chiffre3.Text = chiffre3d
                            triangle36_2.chiffre4.Text = chiffre1g
                        Else
                            triangle36_2.chiffre3.Text = chiffre1g
                            triangle36_2.chiffre4.Text = chiffre3d
                        End If

                        triangle36_2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        ' For division, the larger value leads.
                        If chiffre3d > chiffre1g Then
                            triangle36_2.chiffre3.Text = chiffre3d
                            triangle36_2.chiffre4.Text = chiffre1g
                        Else
                            triangle36_2.chiffre3.Text = chiffre1g
                            triangle36_2.chiffre4.Text = chiffre3d
                        End If

                        triangle36_2.signe2.Text = ":"
                    End If
                End If
                ' The third row uses the right neighbour's g value against the piece's d value.
                If trh3 = 1 Then
                    If operation = 1 Then
                        triangle36_2.chiffre5.Text = chiffre4g
                        triangle36_2.chiffre6.Text = chiffre1d
                        triangle36_2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        ' Larger first: e.g. chiffre4g 8 against 6 gives "8 − 6".
                        If chiffre4g > chiffre1d Then
                            triangle36_2.chiffre5.Text = chiffre4g
                            triangle36_2.chiffre6.Text = chiffre1d
                        Else
                            triangle36_2.chiffre5.Text = chiffre1d
                            triangle36_2.chiffre6.Text = chiffre4g
                        End If

                        triangle36_2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        ' A fresh draw orders this row's operands.
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            triangle36_2.chiffre5.Text = chiffre4g
                            triangle36_2.chiffre6.Text = chiffre1d
                        Else
                            triangle36_2.chiffre5.Text = chiffre1d
                            triangle36_2.chiffre6.Text = chiffre4g
                        End If

                        triangle36_2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        ' For division, the larger of chiffre4g and chiffre1d leads.
                        If chiffre4g > chiffre1d Then
                            triangle36_2.chiffre5.Text = chiffre4g
                            triangle36_2.chiffre6.Text = chiffre1d
                        Else
                            triangle36_2.chiffre5.Text = chiffre1d
                            triangle36_2.chiffre6.Text = chiffre4g
                        End If

                        triangle36_2.signe3.Text = ":"
                    End If

                End If

                ' A missing left neighbour blanks the second row.
                If trd3 = 0 Then
                    triangle36_2.chiffre3.Text = "/"
                    triangle36_2.chiffre4.Text = "/"
                    triangle36_2.resultat2.Text = "/"
                    triangle36_2.resultat2.Enabled = False

                End If
                ' A missing right neighbour blanks the third row.
                If trh3 = 0 Then
                    triangle36_2.chiffre5.Text = "/"
                    triangle36_2.chiffre6.Text = "/"
                    triangle36_2.resultat3.Text = "/"
                    triangle36_2.resultat3.Enabled = False

                End If
                ' The total is disabled only when both extra rows are missing.
                If trd3 = 0 And trh3 = 0 Then
                    triangle36_2.total.Text = "/"
                    triangle36_2.total.Enabled = False

                End If
                '****************************** multiplier
                If chiffremultiple = 1 Then
                    ' Labels are added only for the rows that were filled.
                    triangle36_2.m1.Text = nombrechiffre & " x"
                    triangle36_2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        triangle36_2.m3.Text = nombrechiffre & " x"
                        triangle36_2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        triangle36_2.m5.Text = nombrechiffre & " x"
                        triangle36_2.m6.Text = nombrechiffre & " x"

                    End If
                End If
            End If
        End If
        ' None of the three attempts found an anchor, so the piece returns to triangle36_1's
        ' position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle36_2.Top = triangle36_1.Top
            triangle36_2.Left = triangle36_1.Left
        End If
        ' Only a drop that reached this point with a snap raises the counter. Every rejected drop
        ' exited earlier.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub


End Class
