' Handles the mouse release of the draggable tile triangle23_5: a right release swaps it for
' triangle23_6, and any other release tries to lock it next to tiles already placed in Panel1. It
' tries three anchor positions in a fixed order: right of a placed tile, then left of one, then
' above one. Each candidate edge is checked by putting a key in couleur1 before calling
' couleur_triangle and reading couleur, and its number is fetched by putting the key in chiffre
' before calling chiffrage and reading chiffred, chiffreg or chiffreh. On success it opens a
' calculseul form with up to three operand pairs and bumps the placement counter; on failure the
' tile returns to triangle23_2's position.
Partial Public Class jeua2
    Inherits Form

    Private Sub triangle23_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle23_5.MouseUpEvent
        ' A right-button release hides this tile and shows triangle23_6 in front. The placement scan
        ' below does not run for triangle23_5 afterwards.
        If e.button = 2 Then
            triangle23_5.Visible = False
            triangle23_6.Visible = True
            triangle23_6.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown. Any button other than 2, left included, falls
        ' through to the placement logic below.
        If e.button = 1 Then
            Me._mouseDown = False

        End If
        ' Class-level flags, reset on every release so a value of 1 left from an earlier drop
        ' cannot trigger the neighbour checks or the calculseul form. trg1, trg2 and trg3 mark an
        ' anchor found by alternatives 1, 2 and 3. trdN marks a side neighbour matched for that
        ' alternative, and trhN marks a neighbour 53 pixels below.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed values this tile brings to each pairing. chiffre1g is paired with a tile 30 pixels
        ' to its left, chiffre1d with one 30 pixels to its right, and chiffre1b with one 53 pixels
        ' below it.
        chiffre1g = 8
        chiffre1d = 3
        chiffre1b = 7

        ' Alternative 1 looks for an anchor so that this tile sits 30 pixels to its right. Only
        ' even suffixes (2, 4, 6) are scanned, so triangle23_5 never tests itself here. For
        ' example a = 12, b = 4 builds "triangle12_4". Each built name walks the whole
        ' Panel1.Controls collection.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' This handler marks a snapped tile with Enabled = False, so only tiles in
                        ' that state count as anchors. Anchors must also have their Top above
                        ' socle1.Top minus one tile height. The neighbour scans further down do
                        ' not apply this height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives "12_4" and the key "coul12_4d".
                            ' couleur_triangle is called for every qualifying anchor, even one
                            ' that is out of snap range, and its result is only used inside the
                            ' range test.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window of plus or minus 10 pixels around the point (anchor.Left
                            ' + 30, anchor.Top). Example with an anchor at Left 200, Top 100: a
                            ' drop at Left 236 gives 236 - 230 = 6, which is accepted, while Left
                            ' 242 gives 12, which is rejected.
                            If triangle23_5.Top - ctrl.Top <= 10 And triangle23_5.Top - ctrl.Top >= -10 And triangle23_5.Left - (ctrl.Left + 30) <= 10 And triangle23_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colours 3 and 4 fit this edge. Colour 4 is accepted by
                                ' every edge test in the handler. Any other colour on an anchor
                                ' inside the window ends the whole handler at once, so
                                ' alternatives 2 and 3 are never tried.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre gets the same key as couleur1. chiffrage leaves its
                                    ' answer in chiffred, which is copied at once because the next
                                    ' chiffrage call reuses that field.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is what lets the neighbour
                                    ' checks below use exact equality (+30, -30, +53) with no
                                    ' tolerance. The scan continues afterwards, so any later
                                    ' anchor is measured against this snapped position.
                                    triangle23_5.Top = ctrl.Top
                                    triangle23_5.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed. The same mark is what
                                    ' the overlap check and other tiles' anchor scans look for.
                                    triangle23_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Colour mismatch returns the tile to the resting spot given
                                    ' by triangle23_2. No flag, counter or calculseul form is
                                    ' produced.
                                    triangle23_5.Top = triangle23_2.Top
                                    triangle23_5.Left = triangle23_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Runs only after an anchor was found. It looks for a placed tile exactly 30 pixels to the
        ' right on the same row. Its key ends in "g" and only colours 1 or 4 fit.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' With this tile snapped at Left 230, Top 100, the neighbour must
                                ' be at exactly Left 260, Top 100.
                                If triangle23_5.Left + 30 = ctrl2.Left And triangle23_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's number is stored for row 2 of the
                                        ' calculseul form, where it is paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatched neighbour undoes the snap: the tile goes
                                        ' back to triangle23_2's position and is re-enabled so it
                                        ' can be dragged and placed again.
                                        triangle23_5.Top = triangle23_2.Top
                                        triangle23_5.Left = triangle23_2.Left
                                        triangle23_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Looks for a placed tile exactly 53 pixels below in the same column, whose key ends in
        ' "h". Example: this tile at Top 100, Left 230 needs a neighbour at Top 153, Left 230.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle23_5.Top + 53 = ctrl3.Top And triangle23_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is the one field used for the tile below in
                                        ' all three alternatives. It feeds row 3 paired with
                                        ' chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle23_5.Top = triangle23_2.Top
                                        triangle23_5.Left = triangle23_2.Left
                                        triangle23_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard against placed odd-suffix tiles (1, 3, 5) sitting at exactly this tile's
        ' position. The name test is needed because triangle23_5 is itself odd-suffixed and is
        ' disabled once snapped. This guard runs even without an anchor, where only an exact
        ' coincidence with the drop point triggers it.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle23_5.Top = ctrl4.Top And triangle23_5.Left = ctrl4.Left And ctrl4.Name <> "triangle23_5" Then
                                triangle23_5.Enabled = True
                                triangle23_5.Top = triangle23_2.Top
                                triangle23_5.Left = triangle23_2.Left
                                triangle23_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' One calculseul form per successful drop. Row 1 (chiffre1, chiffre2, signe1) is the
        ' anchor pair, row 2 (chiffre3, chiffre4, signe2) the side neighbour, and row 3 (chiffre5,
        ' chiffre6, signe3) the tile below. An operation value outside 1 to 4 leaves those labels
        ' untouched.
        If trg1 = 1 Then
            Dim c1 = New calculseul
            c1.Show()

            If operation = 1 Then
                ' For addition the neighbour's number is always shown first and this tile's number
                ' second.
                c1.chiffre1.Text = chiffre2d
                c1.chiffre2.Text = chiffre1g
                c1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the greater value goes first, so the difference is not negative.
                ' Example: chiffre2d 5 against chiffre1g 8 fails the test and shows 8 - 5. Equal
                ' values take the Else branch, putting this tile's number first.
                If chiffre2d > chiffre1g Then
                    c1.chiffre1.Text = chiffre2d
                    c1.chiffre2.Text = chiffre1g
                Else
                    c1.chiffre1.Text = chiffre1g
                    c1.chiffre2.Text = chiffre2d
                End If
                c1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd, and since Rnd is in [0, 1), Int(2 * Rnd() + 1) is 1 or 2.
                ' For example Rnd 0.3 gives 1.6, which becomes 1, and Rnd 0.7 gives 2.4, which
                ' becomes 2. The order of the two factors is therefore a coin flip.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    c1.chiffre1.Text = chiffre2d
                    c1.chiffre2.Text = chiffre1g
                Else
                    c1.chiffre1.Text = chiffre1g
                    c1.chiffre2.Text = chiffre2d
                End If
                c1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same ordering as subtraction, with the greater value as the
                ' dividend and ties giving this tile's number first.
                If chiffre2d > chiffre1g Then
                    c1.chiffre1.Text = chiffre2d
                    c1.chiffre2.Text = chiffre1g
                Else
                    c1.chiffre1.Text = chiffre1g
                    c1.chiffre2.Text = chiffre2d
                End If
                c1.signe1.Text = ":"
            End If


            ' Row 2 pairs the right-hand neighbour's number chiffre3g with chiffre1d, using the
            ' same per-operation ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    c1.chiffre3.Text = chiffre3g
                    c1.chiffre4.Text = chiffre1d
                    c1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        c1.chiffre3.Text = chiffre3g
                        c1.chiffre4.Text = chiffre1d
                    Else
                        c1.chiffre3.Text = chiffre1d
                        c1.chiffre4.Text = chiffre3g
                    End If
                    c1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        c1.chiffre3.Text = chiffre3g
                        c1.chiffre4.Text = chiffre1d
                    Else
                        c1.chiffre3.Text = chiffre1d
                        c1.chiffre4.Text = chiffre3g
                    End If
                    c1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        c1.chiffre3.Text = chiffre3g
                        c1.chiffre4.Text = chiffre1d
                    Else
                        c1.chiffre3.Text = chiffre1d
                        c1.chiffre4.Text = chiffre3g
                    End If
                    c1.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the below neighbour's chiffre4h with chiffre1b, again with the same
            ' ordering rules.
            If trh1 = 1 Then

                If operation = 1 Then
                    c1.chiffre5.Text = chiffre4h
                    c1.chiffre6.Text = chiffre1b
                    c1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        c1.chiffre5.Text = chiffre4h
                        c1.chiffre6.Text = chiffre1b
                    Else
                        c1.chiffre5.Text = chiffre1b
                        c1.chiffre6.Text = chiffre4h
                    End If
                    c1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        c1.chiffre5.Text = chiffre4h
                        c1.chiffre6.Text = chiffre1b
                    Else
                        c1.chiffre5.Text = chiffre1b
                        c1.chiffre6.Text = chiffre4h
                    End If
                    c1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        c1.chiffre5.Text = chiffre4h
                        c1.chiffre6.Text = chiffre1b
                    Else
                        c1.chiffre5.Text = chiffre1b
                        c1.chiffre6.Text = chiffre4h
                    End If
                    c1.signe3.Text = ":"
                End If
            End If

            ' An edge with no neighbour shows "/" in its operand labels and result box. The result
            ' box is disabled so nothing can be typed for that row.
            If trd1 = 0 Then
                c1.chiffre3.Text = "/"
                c1.chiffre4.Text = "/"
                c1.resultat2.Text = "/"
                c1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                c1.chiffre5.Text = "/"
                c1.chiffre6.Text = "/"
                c1.resultat3.Text = "/"
                c1.resultat3.Enabled = False
            End If


            ' The total box is disabled only when both extra rows are empty, so a single-pair
            ' calculation has no total.
            If trd1 = 0 And trh1 = 0 Then
                c1.total.Text = "/"
                c1.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each active row's operand labels get a prefix. For
            ' example nombrechiffre 3 shows "3 x". Rows 2 and 3 get it only if their neighbour
            ' matched.
            If chiffremultiple = 1 Then
                c1.m1.Text = nombrechiffre & " x"
                c1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    c1.m3.Text = nombrechiffre & " x"
                    c1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    c1.m5.Text = nombrechiffre & " x"
                    c1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Alternative 2 runs only when alternative 1 found no anchor. It places this tile 30
        ' pixels to the left of a placed tile. The window centre is ctrl.Left - 30, so an anchor
        ' at Left 200 accepts drops between Left 160 and 180. The anchor's key ends in "g" and
        ' colours 1 or 4 fit.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle23_5.Top - ctrl.Top <= 10 And triangle23_5.Top - ctrl.Top >= -10 And triangle23_5.Left - (ctrl.Left - 30) <= 10 And triangle23_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle23_5.Top = ctrl.Top
                                        triangle23_5.Left = ctrl.Left - 30
                                        triangle23_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this branch, and this handler
                                        ' never resets it.
                                        gauche = 1
                                    Else
                                        triangle23_5.Top = triangle23_2.Top
                                        triangle23_5.Left = triangle23_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After an alternative 2 anchor, this checks for a placed tile exactly 30 pixels to
            ' the left. Its key ends in "d", colours 3 or 4 fit, and it feeds chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle23_5.Left - 30 = ctrl2.Left And triangle23_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle23_5.Top = triangle23_2.Top
                                            triangle23_5.Left = triangle23_2.Left
                                            triangle23_5.Enabled = True
                                            Exit Sub

                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same below-neighbour check as in alternative 1: exactly 53 pixels down, key ending
            ' "h", and colour 2 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle23_5.Top + 53 = ctrl3.Top And triangle23_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle23_5.Top = triangle23_2.Top
                                            triangle23_5.Left = triangle23_2.Left
                                            triangle23_5.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' Same overlap guard as after alternative 1, repeated because the tile may have moved
            ' to a new snapped position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle23_5.Top = ctrl4.Top And triangle23_5.Left = ctrl4.Left And ctrl4.Name <> "triangle23_5" Then
                                    triangle23_5.Enabled = True
                                    triangle23_5.Top = triangle23_2.Top
                                    triangle23_5.Left = triangle23_2.Left
                                    triangle23_5.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Here row 1 pairs the anchor's chiffre2g with chiffre1d, because the anchor lies to
            ' the right. Row 2 pairs chiffre3d with chiffre1g, because that neighbour lies to the
            ' left.
            If trg2 = 1 Then
                Dim c2 = New calculseul
                c2.Show()

                If operation = 1 Then
                    c2.chiffre1.Text = chiffre2g
                    c2.chiffre2.Text = chiffre1d
                    c2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        c2.chiffre1.Text = chiffre2g
                        c2.chiffre2.Text = chiffre1d
                    Else
                        c2.chiffre1.Text = chiffre1d
                        c2.chiffre2.Text = chiffre2g
                    End If
                    c2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        c2.chiffre1.Text = chiffre2g
                        c2.chiffre2.Text = chiffre1d
                    Else
                        c2.chiffre1.Text = chiffre1d
                        c2.chiffre2.Text = chiffre2g
                    End If
                    c2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        c2.chiffre1.Text = chiffre2g
                        c2.chiffre2.Text = chiffre1d
                    Else
                        c2.chiffre1.Text = chiffre1d
                        c2.chiffre2.Text = chiffre2g
                    End If
                    c2.signe1.Text = ":"
                End If


                ' Left-neighbour row, with the same ordering rules as the other rows: fixed for
                ' addition, greater first for subtraction and division, random for multiplication.
                If trd2 = 1 Then
                    If operation = 1 Then
                        c2.chiffre3.Text = chiffre3d
                        c2.chiffre4.Text = chiffre1g
                        c2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            c2.chiffre3.Text = chiffre3d
                            c2.chiffre4.Text = chiffre1g
                        Else
                            c2.chiffre3.Text = chiffre1g
                            c2.chiffre4.Text = chiffre3d
                        End If
                        c2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            c2.chiffre3.Text = chiffre3d
                            c2.chiffre4.Text = chiffre1g
                        Else
                            c2.chiffre3.Text = chiffre1g
                            c2.chiffre4.Text = chiffre3d
                        End If
                        c2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            c2.chiffre3.Text = chiffre3d
                            c2.chiffre4.Text = chiffre1g
                        Else
                            c2.chiffre3.Text = chiffre1g
                            c2.chiffre4.Text = chiffre3d
                        End If
                        c2.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        c2.chiffre5.Text = chiffre4h
                        c2.chiffre6.Text = chiffre1b
                        c2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            c2.chiffre5.Text = chiffre4h
                            c2.chiffre6.Text = chiffre1b
                        Else
                            c2.chiffre5.Text = chiffre1b
                            c2.chiffre6.Text = chiffre4h
                        End If
                        c2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            c2.chiffre5.Text = chiffre4h
                            c2.chiffre6.Text = chiffre1b
                        Else
                            c2.chiffre5.Text = chiffre1b
                            c2.chiffre6.Text = chiffre4h
                        End If
                        c2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            c2.chiffre5.Text = chiffre4h
                            c2.chiffre6.Text = chiffre1b
                        Else
                            c2.chiffre5.Text = chiffre1b
                            c2.chiffre6.Text = chiffre4h
                        End If
                        c2.signe3.Text = ":"
                    End If
                End If

                ' Empty rows and the total are marked "/" and disabled exactly as for the first
                ' form.
                If trd2 = 0 Then
                    c2.chiffre3.Text = "/"
                    c2.chiffre4.Text = "/"
                    c2.resultat2.Text = "/"
                    c2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    c2.chiffre5.Text = "/"
                    c2.chiffre6.Text = "/"
                    c2.resultat3.Text = "/"
                    c2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    c2.total.Text = "/"
                    c2.total.Enabled = False
                End If

                ' The multiplier prefix follows the same rule as in the first form, with labels
                ' only on rows whose trd2 or trh2 flag is set.
                If chiffremultiple = 1 Then
                    c2.m1.Text = nombrechiffre & " x"
                    c2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        c2.m3.Text = nombrechiffre & " x"
                        c2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        c2.m5.Text = nombrechiffre & " x"
                        c2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Alternative 3 runs only when neither side anchor was found. It places this tile directly
        ' above a placed tile. Top - ctrl.Top + 53 near 0 means Top is near ctrl.Top - 53.
        ' Example: an anchor at Top 300 targets 247, and a drop at 255 gives 255 - 300 + 53 = 8,
        ' which is accepted. Left must be within 10 pixels of the anchor's Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle23_5.Top - ctrl.Top + 53 <= 10 And triangle23_5.Top - ctrl.Top + 53 >= -10 And triangle23_5.Left - ctrl.Left <= 10 And triangle23_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The snap uses the exact 53-pixel row step, the same
                                        ' offset the below-neighbour checks use.
                                        triangle23_5.Top = ctrl.Top - 53
                                        triangle23_5.Left = ctrl.Left
                                        triangle23_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle23_5.Top = triangle23_2.Top
                                        triangle23_5.Left = triangle23_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With this tile above its anchor, this looks for a placed tile exactly 30 pixels to
            ' the left, whose key ends in "d" with colour 3 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle23_5.Left - 30 = ctrl2.Left And triangle23_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle23_5.Top = triangle23_2.Top
                                            triangle23_5.Left = triangle23_2.Left
                                            triangle23_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Then it looks for a placed tile exactly 30 pixels to the right, whose key ends in
            ' "g" with colour 1 or 4. Both side checks in this alternative set trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle23_5.Left + 30 = ctrl3.Left And triangle23_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle23_5.Top = triangle23_2.Top
                                            triangle23_5.Left = triangle23_2.Left
                                            triangle23_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Same overlap guard, checked against the position reached by alternative 3.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle23_5.Top = ctrl4.Top And triangle23_5.Left = ctrl4.Left And ctrl4.Name <> "triangle23_5" Then
                                    triangle23_5.Enabled = True
                                    triangle23_5.Top = triangle23_2.Top
                                    triangle23_5.Left = triangle23_2.Left
                                    triangle23_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the anchor's chiffre2h with chiffre1b. Row 2 uses chiffre3d with
            ' chiffre1g whenever trd3 is 1.
            If trg3 = 1 Then
                Dim c3 = New calculseul
                c3.Show()

                If operation = 1 Then
                    c3.chiffre1.Text = chiffre2h
                    c3.chiffre2.Text = chiffre1b
                    c3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        c3.chiffre1.Text = chiffre2h
                        c3.chiffre2.Text = chiffre1b
                    Else
                        c3.chiffre1.Text = chiffre1b
                        c3.chiffre2.Text = chiffre2h
                    End If
                    c3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        c3.chiffre1.Text = chiffre2h
                        c3.chiffre2.Text = chiffre1b
                    Else
                        c3.chiffre1.Text = chiffre1b
                        c3.chiffre2.Text = chiffre2h
                    End If
                    c3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        c3.chiffre1.Text = chiffre2h
                        c3.chiffre2.Text = chiffre1b
                    Else
                        c3.chiffre1.Text = chiffre1b
                        c3.chiffre2.Text = chiffre2h
                    End If
                    c3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        c3.chiffre3.Text = chiffre3d
                        c3.chiffre4.Text = chiffre1g
                        c3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            c3.chiffre3.Text = chiffre3d
                            c3.chiffre4.Text = chiffre1g
                        Else
                            c3.chiffre3.Text = chiffre1g
                            c3.chiffre4.Text = chiffre3d
                        End If
                        c3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            c3.chiffre3.Text = chiffre3d
                            c3.chiffre4.Text = chiffre1g
                        Else
                            c3.chiffre3.Text = chiffre1g
                            c3.chiffre4.Text = chiffre3d
                        End If
                        c3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            c3.chiffre3.Text = chiffre3d
                            c3.chiffre4.Text = chiffre1g
                        Else
                            c3.chiffre3.Text = chiffre1g
                            c3.chiffre4.Text = chiffre3d
                        End If
                        c3.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is filled only when trh3 is 1. Otherwise the trh3 = 0 block below marks it
                ' "/".
                If trh3 = 1 Then
                    If operation = 1 Then
                        c3.chiffre5.Text = chiffre4h
                        c3.chiffre6.Text = chiffre1b
                        c3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            c3.chiffre5.Text = chiffre4h
                            c3.chiffre6.Text = chiffre1b
                        Else
                            c3.chiffre5.Text = chiffre1b
                            c3.chiffre6.Text = chiffre4h
                        End If
                        c3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            c3.chiffre5.Text = chiffre4h
                            c3.chiffre6.Text = chiffre1b
                        Else
                            c3.chiffre5.Text = chiffre1b
                            c3.chiffre6.Text = chiffre4h
                        End If
                        c3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            c3.chiffre5.Text = chiffre4h
                            c3.chiffre6.Text = chiffre1b
                        Else
                            c3.chiffre5.Text = chiffre1b
                            c3.chiffre6.Text = chiffre4h
                        End If
                        c3.signe3.Text = ":"
                    End If
                End If

                ' Empty-row handling is the same as in the other two forms.
                If trd3 = 0 Then
                    c3.chiffre3.Text = "/"
                    c3.chiffre4.Text = "/"
                    c3.resultat2.Text = "/"
                    c3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    c3.chiffre5.Text = "/"
                    c3.chiffre6.Text = "/"
                    c3.resultat3.Text = "/"
                    c3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    c3.total.Text = "/"
                    c3.total.Enabled = False
                End If

                ' The multiplier prefix rule is the same as in the other two forms.
                If chiffremultiple = 1 Then
                    c3.m1.Text = nombrechiffre & " x"
                    c3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        c3.m3.Text = nombrechiffre & " x"
                        c3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        c3.m5.Text = nombrechiffre & " x"
                        c3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Each successful snap in any alternative adds one to compteurtriangle, and the new count
        ' is shown in compteur. Rejected drops exit earlier and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' When no alternative found an anchor in range, the tile goes back to triangle23_2's
        ' position. Enabled is not touched here because no snap happened to disable it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle23_5.Top = triangle23_2.Top
            triangle23_5.Left = triangle23_2.Left
        End If


    End Sub

End Class
