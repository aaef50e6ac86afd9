' Handles a mouse release over the movable triangle piece triangle37_6 on Panel1. Depending on the
' button value, it either swaps the piece for triangle37_1, or tries to lock it against pieces
' already placed and build an arithmetic exercise from the numbers on the edges that touch.
' Placement is tried in up to three anchor modes. Each mode scans the controls triangle1_1 to
' triangle61_5 with odd suffixes for a disabled piece within 10 px of a fixed offset, then looks
' for further neighbours at exact offsets. couleur_triangle and chiffrage are called after the
' shared fields couleur1 and chiffre are set, and their answers are read back from couleur and
' from chiffreg, chiffred or chiffreb. An accepted anchor opens a calculseul form whose three rows
' are filled according to the shared operation field; an edge mismatch, an overlap or no anchor at
' all sends the piece back to triangle37_1's position.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The piece's Top and Left at the moment of release are taken as the drop point for every
    ''' comparison that follows.
    ''' </summary>
    Private Sub triangle37_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle37_6.MouseUpEvent
        ' Button value 2 tries no placement. It hides this piece, shows triangle37_1 in its place
        ' and brings it in front of overlapping controls, then leaves before any flag or counter
        ' is touched.
        If e.button = 2 Then
            triangle37_6.Visible = False
            triangle37_1.Visible = True
            triangle37_1.BringToFront()
            Exit Sub
        End If
        ' Button value 1 clears the shared _mouseDown flag. Any other button value still falls
        ' through to the placement logic with the flag left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine flags record, for each anchor mode (suffix 1, 2 or 3), whether the anchor
        ' (trg), a second neighbour (trd) and a third neighbour (trh) matched. They must be zeroed
        ' on every release, because later tests such as trg1 = 0 And trg2 = 0 decide which mode
        ' runs and which exercise rows are filled.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0

        ' These are the three fixed numbers carried by this piece. The pairings below show that
        ' chiffre1g is matched with a neighbour 30 px to its left, chiffre1d with one 30 px to its
        ' right, and chiffre1h with one 53 px above it.
        chiffre1g = 7 : chiffre1d = 1 : chiffre1h = 4

        ' First anchor mode: look for a placed piece that this one can sit 30 px to the right of.
        ' Names missing from Panel1 never match. The scan does not stop at the first hit, so when
        ' several pieces qualify, the last one in control order decides the final position.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' Each candidate name is found by walking the whole Panel1.Controls collection, so
                ' every name tried costs a full pass over the panel.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as placed. Anchoring is tried only while this
                        ' piece's Top is above the line that lies one triangle1_1 height over
                        ' socle1's top; a drop at or below that line skips this mode entirely.
                        If ctrl.Enabled = False And triangle37_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle" and keeps
                            ' the rest, so triangle12_3 gives coul12_3d. The trailing letter
                            ' selects which edge of the candidate is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called after couleur1 is set, and couleur is
                            ' tested right after the call, so this order must be kept.
                            Call couleur_triangle()
                            ' Snap window: the drop must lie within 10 px, vertically and
                            ' horizontally, of the spot 30 px to the right of the candidate.
                            ' Example: a candidate at Left 200, Top 100 and a drop at Left 236,
                            ' Top 95 give differences of 6 and -5, both inside -10..10, so the
                            ' candidate matches.
                            If triangle37_6.Top - ctrl.Top <= 10 And triangle37_6.Top - ctrl.Top >= -10 And triangle37_6.Left - (ctrl.Left + 30) <= 10 And triangle37_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Codes 1 and 4 accept this edge. Any other code means the edges
                                ' do not fit, and the piece is sent back at once.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from the name held in chiffre, and for a d
                                    ' edge the answer is read from chiffred, so the field copied
                                    ' must agree with the trailing letter.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The drop is snapped to the exact offset. The neighbour tests
                                    ' that follow depend on this, because they compare positions
                                    ' with = and no tolerance.
                                    triangle37_6.Top = ctrl.Top
                                    triangle37_6.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which is the same
                                    ' state every scan uses to recognise placed pieces.
                                    triangle37_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejection moves the piece to where triangle37_1 sits and
                                    ' ends the handler, so no flag, form or counter changes for
                                    ' this release.
                                    triangle37_6.Top = triangle37_1.Top
                                    triangle37_6.Left = triangle37_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next b
        Next a

        ' Second neighbour for the first mode: once the piece is snapped, a placed piece exactly
        ' 30 px to its right at the same Top must fit through its g edge with code 2 or 4. Finding
        ' no such piece only leaves trd1 at 0; finding one with a wrong code sends this piece
        ' back.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle37_6.Left + 30 = ctrl2.Left And triangle37_6.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This rejection also re-enables the piece, undoing the
                                        ' lock applied when the anchor was accepted.
                                        triangle37_6.Top = triangle37_1.Top
                                        triangle37_6.Left = triangle37_1.Left
                                        triangle37_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next d
            Next c
        End If

        ' Third neighbour: a placed piece exactly 53 px above, at the same Left, is checked
        ' through its b edge with codes 3 or 4. Its number goes to chiffre4b for the third
        ' exercise row.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                If triangle37_6.Top - 53 = ctrl3.Top And triangle37_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle37_6.Top = triangle37_1.Top
                                        triangle37_6.Left = triangle37_1.Left
                                        triangle37_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next g
            Next f
        End If

        ' Overlap check: pieces with even suffixes (2, 4, 6) are compared at the identical
        ' position, not at an offset. This piece has an even suffix itself and may now be
        ' disabled, so its own name is excluded; otherwise it would always collide with itself.
        ' The check runs whether or not an anchor was found, and a hit ends the handler before any
        ' exercise is shown.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle37_6.Top = ctrl4.Top And triangle37_6.Left = ctrl4.Left And ctrl4.Name <> "triangle37_6" Then
                                ' The piece is re-enabled and returned to triangle37_1's position;
                                ' the second Enabled assignment changes nothing.
                                triangle37_6.Enabled = True
                                triangle37_6.Top = triangle37_1.Top
                                triangle37_6.Left = triangle37_1.Left
                                triangle37_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next i
        Next h

        ' With an anchor accepted, a new calculseul form is opened and filled. Row 1 (chiffre1,
        ' signe1, chiffre2) always pairs the anchor's number with the matching number of this
        ' piece. Rows 2 and 3 are filled only when their neighbour flags are set.
        If trg1 = 1 Then
            Dim form34 As New calculseul
            form34.Show()
            ' operation picks the sign. For 1 the operand order is fixed; a value outside 1 to 4
            ' leaves the row's fields untouched.
            If operation = 1 Then
                form34.chiffre1.Text = chiffre2d
                form34.chiffre2.Text = chiffre1g
                form34.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the operand that compares greater by > is written first.
                ' Example: chiffre2d = 3 and chiffre1g = 7 fail the test, so the row reads 7 - 3.
                If chiffre2d > chiffre1g Then
                    form34.chiffre1.Text = chiffre2d
                    form34.chiffre2.Text = chiffre1g
                Else
                    form34.chiffre1.Text = chiffre1g
                    form34.chiffre2.Text = chiffre2d
                End If
                form34.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Int(2 * Rnd() + 1) then yields only 1
                ' or 2, because Rnd returns a value from 0 up to but not including 1, so the two
                ' factors appear in a random order.
                Randomize()
                mul = CInt(Int((2 * Rnd()) + 1))
                If mul = 1 Then
                    form34.chiffre1.Text = chiffre2d
                    form34.chiffre2.Text = chiffre1g
                Else
                    form34.chiffre1.Text = chiffre1g
                    form34.chiffre2.Text = chiffre2d
                End If
                form34.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same greater-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    form34.chiffre1.Text = chiffre2d
                    form34.chiffre2.Text = chiffre1g
                Else
                    form34.chiffre1.Text = chiffre1g
                    form34.chiffre2.Text = chiffre2d
                End If
                form34.signe1.Text = ":"
            End If

            ' Row 2 pairs the number of the piece 30 px to the right (chiffre3g) with chiffre1d,
            ' using the same ordering rules for each operation as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    form34.chiffre3.Text = chiffre3g
                    form34.chiffre4.Text = chiffre1d
                    form34.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        form34.chiffre3.Text = chiffre3g
                        form34.chiffre4.Text = chiffre1d
                    Else
                        form34.chiffre3.Text = chiffre1d
                        form34.chiffre4.Text = chiffre3g
                    End If
                    form34.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row draws its own random order, so rows of one exercise can differ in
                    ' operand order.
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        form34.chiffre3.Text = chiffre3g
                        form34.chiffre4.Text = chiffre1d
                    Else
                        form34.chiffre3.Text = chiffre1d
                        form34.chiffre4.Text = chiffre3g
                    End If
                    form34.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        form34.chiffre3.Text = chiffre3g
                        form34.chiffre4.Text = chiffre1d
                    Else
                        form34.chiffre3.Text = chiffre1d
                        form34.chiffre4.Text = chiffre3g
                    End If
                    form34.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the number of the piece 53 px above (chiffre4b) with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    form34.chiffre5.Text = chiffre4b
                    form34.chiffre6.Text = chiffre1h
                    form34.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        form34.chiffre5.Text = chiffre4b
                        form34.chiffre6.Text = chiffre1h
                    Else
                        form34.chiffre5.Text = chiffre1h
                        form34.chiffre6.Text = chiffre4b
                    End If
                    form34.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        form34.chiffre5.Text = chiffre4b
                        form34.chiffre6.Text = chiffre1h
                    Else
                        form34.chiffre5.Text = chiffre1h
                        form34.chiffre6.Text = chiffre4b
                    End If
                    form34.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        form34.chiffre5.Text = chiffre4b
                        form34.chiffre6.Text = chiffre1h
                    Else
                        form34.chiffre5.Text = chiffre1h
                        form34.chiffre6.Text = chiffre4b
                    End If
                    form34.signe3.Text = ":"
                End If
            End If

            ' A row without a matched neighbour is shown as "/" and its result box is disabled, so
            ' that box cannot be edited.
            If trd1 = 0 Then
                form34.chiffre3.Text = "/"
                form34.chiffre4.Text = "/"
                form34.resultat2.Text = "/"
                form34.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                form34.chiffre5.Text = "/"
                form34.chiffre6.Text = "/"
                form34.resultat3.Text = "/"
                form34.resultat3.Enabled = False
            End If
            ' When only row 1 is active, the total box is also set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                form34.total.Text = "/"
                form34.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active row's m labels are set to nombrechiffre
            ' followed by " x". Row 1 is always labelled; rows 2 and 3 are labelled only if their
            ' neighbours matched.
            If chiffremultiple = 1 Then
                form34.m1.Text = nombrechiffre & " x"
                form34.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    form34.m3.Text = nombrechiffre & " x"
                    form34.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    form34.m5.Text = nombrechiffre & " x"
                    form34.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Second anchor mode, tried only when the first found nothing: the piece may sit 30 px to
        ' the left of a placed piece, matched through that piece's g edge with codes 2 or 4. The
        ' same window, height limit and snapping apply, mirrored horizontally.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle37_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' Example: a candidate at Left 200 and a drop at Left 165 give 165
                                ' - 170 = -5, which is inside the window.
                                If triangle37_6.Top - ctrl.Top <= 10 And triangle37_6.Top - ctrl.Top >= -10 And triangle37_6.Left - (ctrl.Left - 30) <= 10 And triangle37_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle37_6.Top = ctrl.Top
                                        triangle37_6.Left = ctrl.Left - 30
                                        triangle37_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path; nothing in this
                                        ' handler resets it.
                                        gauche = 1
                                    Else
                                        triangle37_6.Top = triangle37_1.Top
                                        triangle37_6.Left = triangle37_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next b
            Next a

            ' The second neighbour for this mode is a placed piece exactly 30 px further to the
            ' left, checked on its d edge with codes 1 or 4.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle37_6.Left - 30 = ctrl2.Left And triangle37_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle37_6.Top = triangle37_1.Top
                                            triangle37_6.Left = triangle37_1.Left
                                            triangle37_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next d
                Next c
            End If

            ' The piece 53 px above is checked as in the first mode and reuses the shared
            ' chiffre4b field.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle37_6.Top - 53 = ctrl3.Top And triangle37_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle37_6.Top = triangle37_1.Top
                                            triangle37_6.Left = triangle37_1.Left
                                            triangle37_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next g
                Next f
            End If

            ' This is the same overlap check as in the first mode, applied again after this mode's
            ' snap may have moved the piece.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle37_6.Top = ctrl4.Top And triangle37_6.Left = ctrl4.Left And ctrl4.Name <> "triangle37_6" Then
                                    triangle37_6.Enabled = True
                                    triangle37_6.Top = triangle37_1.Top
                                    triangle37_6.Left = triangle37_1.Left
                                    triangle37_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h
            ' Here the anchor lies to the right of this piece, so row 1 pairs chiffre2g with
            ' chiffre1d. Row 2 pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4b with
            ' chiffre1h.
            If trg2 = 1 Then
                Dim form34 As New calculseul
                form34.Show()
                If operation = 1 Then
                    form34.chiffre1.Text = chiffre2g
                    form34.chiffre2.Text = chiffre1d
                    form34.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        form34.chiffre1.Text = chiffre2g
                        form34.chiffre2.Text = chiffre1d
                    Else
                        form34.chiffre1.Text = chiffre1d
                        form34.chiffre2.Text = chiffre2g
                    End If
                    form34.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        form34.chiffre1.Text = chiffre2g
                        form34.chiffre2.Text = chiffre1d
                    Else
                        form34.chiffre1.Text = chiffre1d
                        form34.chiffre2.Text = chiffre2g
                    End If
                    form34.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        form34.chiffre1.Text = chiffre2g
                        form34.chiffre2.Text = chiffre1d
                    Else
                        form34.chiffre1.Text = chiffre1d
                        form34.chiffre2.Text = chiffre2g
                    End If
                    form34.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        form34.chiffre3.Text = chiffre3d
                        form34.chiffre4.Text = chiffre1g
                        form34.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            form34.chiffre3.Text = chiffre3d
                            form34.chiffre4.Text = chiffre1g
                        Else
                            form34.chiffre3.Text = chiffre1g
                            form34.chiffre4.Text = chiffre3d
                        End If
                        form34.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            form34.chiffre3.Text = chiffre3d
                            form34.chiffre4.Text = chiffre1g
                        Else
                            form34.chiffre3.Text = chiffre1g
                            form34.chiffre4.Text = chiffre3d
                        End If
                        form34.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            form34.chiffre3.Text = chiffre3d
                            form34.chiffre4.Text = chiffre1g
                        Else
                            form34.chiffre3.Text = chiffre1g
                            form34.chiffre4.Text = chiffre3d
                        End If
                        form34.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        form34.chiffre5.Text = chiffre4b
                        form34.chiffre6.Text = chiffre1h
                        form34.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            form34.chiffre5.Text = chiffre4b
                            form34.chiffre6.Text = chiffre1h
                        Else
                            form34.chiffre5.Text = chiffre1h
                            form34.chiffre6.Text = chiffre4b
                        End If
                        form34.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            form34.chiffre5.Text = chiffre4b
                            form34.chiffre6.Text = chiffre1h
                        Else
                            form34.chiffre5.Text = chiffre1h
                            form34.chiffre6.Text = chiffre4b
                        End If
                        form34.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            form34.chiffre5.Text = chiffre4b
                            form34.chiffre6.Text = chiffre1h
                        Else
                            form34.chiffre5.Text = chiffre1h
                            form34.chiffre6.Text = chiffre4b
                        End If
                        form34.signe3.Text = ":"
                    End If
                End If

                ' Unused rows and the total are blanked as in the first mode, driven by trd2 and
                ' trh2.
                If trd2 = 0 Then
                    form34.chiffre3.Text = "/"
                    form34.chiffre4.Text = "/"
                    form34.resultat2.Text = "/"
                    form34.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    form34.chiffre5.Text = "/"
                    form34.chiffre6.Text = "/"
                    form34.resultat3.Text = "/"
                    form34.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    form34.total.Text = "/"
                    form34.total.Enabled = False
                End If

                ' The multiplier labels follow the trd2 and trh2 flags of this mode.
                If chiffremultiple = 1 Then
                    form34.m1.Text = nombrechiffre & " x"
                    form34.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        form34.m3.Text = nombrechiffre & " x"
                        form34.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        form34.m5.Text = nombrechiffre & " x"
                        form34.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Third anchor mode, tried only when neither side anchor matched: the piece may sit 53 px
        ' below a placed piece, matched through that piece's b edge with codes 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle37_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' This is the window around the spot 53 px below the candidate.
                                ' Example: a candidate at Top 100, Left 200 and a drop at Top 160,
                                ' Left 195 give 160 - 100 - 53 = 7 and -5, both within 10.
                                If triangle37_6.Top - ctrl.Top - 53 <= 10 And triangle37_6.Top - ctrl.Top - 53 >= -10 And triangle37_6.Left - ctrl.Left <= 10 And triangle37_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snapping puts the piece exactly 53 px under the anchor,
                                        ' at the same Left.
                                        triangle37_6.Top = ctrl.Top + 53
                                        triangle37_6.Left = ctrl.Left
                                        triangle37_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle37_6.Top = triangle37_1.Top
                                        triangle37_6.Left = triangle37_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next b
            Next a

            ' Side neighbour for this mode: a piece exactly 30 px to the left is checked on its d
            ' edge (codes 1 or 4), and its number goes to chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle37_6.Left - 30 = ctrl2.Left And triangle37_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle37_6.Top = triangle37_1.Top
                                            triangle37_6.Left = triangle37_1.Left
                                            triangle37_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next d
                Next c
            End If

            ' The other side neighbour, exactly 30 px to the right, is checked on its g edge
            ' (codes 2 or 4), and its number goes to chiffre4g. This mode has no vertical third
            ' neighbour.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle37_6.Left + 30 = ctrl3.Left And triangle37_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle37_6.Top = triangle37_1.Top
                                            triangle37_6.Left = triangle37_1.Left
                                            triangle37_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next g
                Next f
            End If

            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle37_6.Top = ctrl4.Top And triangle37_6.Left = ctrl4.Left And ctrl4.Name <> "triangle37_6" Then
                                    triangle37_6.Enabled = True
                                    triangle37_6.Top = triangle37_1.Top
                                    triangle37_6.Left = triangle37_1.Left
                                    triangle37_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h
            ' Row 1 pairs the anchor's chiffre2b with chiffre1h. Row 2 pairs chiffre3d with
            ' chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim form34 As New calculseul
                form34.Show()
                If operation = 1 Then
                    form34.chiffre1.Text = chiffre2b
                    form34.chiffre2.Text = chiffre1h
                    form34.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        form34.chiffre1.Text = chiffre2b
                        form34.chiffre2.Text = chiffre1h
                    Else
                        form34.chiffre1.Text = chiffre1h
                        form34.chiffre2.Text = chiffre2b
                    End If
                    form34.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        form34.chiffre1.Text = chiffre2b
                        form34.chiffre2.Text = chiffre1h
                    Else
                        form34.chiffre1.Text = chiffre1h
                        form34.chiffre2.Text = chiffre2b
                    End If
                    form34.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        form34.chiffre1.Text = chiffre2b
                        form34.chiffre2.Text = chiffre1h
                    Else
                        form34.chiffre1.Text = chiffre1h
                        form34.chiffre2.Text = chiffre2b
                    End If
                    form34.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        form34.chiffre3.Text = chiffre3d
                        form34.chiffre4.Text = chiffre1g
                        form34.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            form34.chiffre3.Text = chiffre3d
                            form34.chiffre4.Text = chiffre1g
                        Else
                            form34.chiffre3.Text = chiffre1g
                            form34.chiffre4.Text = chiffre3d
                        End If
                        form34.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            form34.chiffre3.Text = chiffre3d
                            form34.chiffre4.Text = chiffre1g
                        Else
                            form34.chiffre3.Text = chiffre1g
                            form34.chiffre4.Text = chiffre3d
                        End If
                        form34.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            form34.chiffre3.Text = chiffre3d
                            form34.chiffre4.Text = chiffre1g
                        Else
                            form34.chiffre3.Text = chiffre1g
                            form34.chiffre4.Text = chiffre3d
                        End If
                        form34.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        form34.chiffre5.Text = chiffre4g
                        form34.chiffre6.Text = chiffre1d
                        form34.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            form34.chiffre5.Text = chiffre4g
                            form34.chiffre6.Text = chiffre1d
                        Else
                            form34.chiffre5.Text = chiffre1d
                            form34.chiffre6.Text = chiffre4g
                        End If
                        form34.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            form34.chiffre5.Text = chiffre4g
                            form34.chiffre6.Text = chiffre1d
                        Else
                            form34.chiffre5.Text = chiffre1d
                            form34.chiffre6.Text = chiffre4g
                        End If
                        form34.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            form34.chiffre5.Text = chiffre4g
                            form34.chiffre6.Text = chiffre1d
                        Else
                            form34.chiffre5.Text = chiffre1d
                            form34.chiffre6.Text = chiffre4g
                        End If
                        form34.signe3.Text = ":"
                    End If
                End If

                ' Blanking of unused rows mirrors the other two modes, driven by trd3 and trh3.
                If trd3 = 0 Then
                    form34.chiffre3.Text = "/"
                    form34.chiffre4.Text = "/"
                    form34.resultat2.Text = "/"
                    form34.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    form34.chiffre5.Text = "/"
                    form34.chiffre6.Text = "/"
                    form34.resultat3.Text = "/"
                    form34.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    form34.total.Text = "/"
                    form34.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    form34.m1.Text = nombrechiffre & " x"
                    form34.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        form34.m3.Text = nombrechiffre & " x"
                        form34.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        form34.m5.Text = nombrechiffre & " x"
                        form34.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No mode found an anchor and no early exit was taken, so the piece goes back to
        ' triangle37_1's position; its Enabled state is not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle37_6.Top = triangle37_1.Top
            triangle37_6.Left = triangle37_1.Left
        End If
        ' Only an accepted anchor increments compteurtriangle and writes the new count to
        ' compteur. Rejected drops end the handler early and leave the count unchanged.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
