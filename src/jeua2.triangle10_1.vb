' Handles the release of the draggable triangle piece triangle10_1 on the puzzle board. The piece
' tries to snap to an already placed piece: first to its right, then to its left, then above it.
' Once it snaps, the code reads the numbers on the edges that now touch and opens a calculseul
' window with one exercise per touching pair. The edge colours and numbers are looked up through
' couleur_triangle and chiffrage, which pass values through shared fields (couleur1/couleur,
' chiffre/chiffreg/chiffred/chiffreh). So each lookup must set the input field first and read the
' output field right after. A rejected or impossible placement puts the piece back at
' triangle10_2's position.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only the first successful anchor direction opens an exercise window, and any rejection exits
    ''' early through Exit Sub after moving the piece back. When a rejection exits early, the
    ''' placement counter and the final fallback at the end are skipped.
    ''' </summary>
    Private Sub triangle10_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle10_1.MouseUpEvent
        ' A right-button release hides this piece and brings triangle10_2 forward. The handler
        ' leaves here, so the placement checks below do not run for a right-button release.
        If (e.button = 2) Then
            triangle10_1.Visible = False
            triangle10_2.Visible = True
            triangle10_2.BringToFront()
            Exit Sub

        End If
        ' The handler continues for any button other than 2, so a release of a button other than 1
        ' or 2 still runs every placement check but leaves _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are not declared in this handler, so they keep whatever the previous release
        ' left in them. Resetting all nine here means each attempt starts with nothing found. trg
        ' marks the anchor found, trd a side neighbour and trh a neighbour below. The digit 1, 2
        ' or 3 names the attempt: snap right of, left of, or above the anchor.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own edge numbers: 3 on the left edge, 7 on the right edge, 2 on
        ' the bottom edge. Each is later paired with the number on the touching edge of a
        ' neighbour.
        chiffre1g = 3
        chiffre1d = 7
        chiffre1b = 2
        ' Scans only names with an even suffix, triangle1_2 through triangle61_6. The inner For
        ' Each walks Panel1.Controls to find the control with that name, so a name that doesn't
        ' exist in the panel is simply skipped.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a piece already placed on the board. The
                        ' extra Top test accepts only anchors whose top is above socle1's top by
                        ' more than one piece height (triangle1_1's height).
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid starting at character 9 drops the 8-character "triangle" prefix,
                            ' and a length of 12 covers any remaining suffix. For triangle12_4
                            ' this yields "coul12_4d", the key for that piece's right edge.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur is read right after this call, so the code relies on
                            ' couleur_triangle turning the key in couleur1 into the numeric colour
                            ' code in couleur.
                            couleur_triangle()
                            ' Accepts a drop within 10 px of the spot just right of the anchor,
                            ' which is 30 px further left than the anchor. Example: an anchor at
                            ' Top 100, Left 200 gives a target of (100, 230). A drop at (106, 221)
                            ' differs by 6 and -9, so it is accepted; a drop at (112, 230) is not.
                            If ((triangle10_1.Top - ctrl.Top <= 10 And triangle10_1.Top - ctrl.Top >= -10) And (triangle10_1.Left - (ctrl.Left + 30) <= 10 And triangle10_1.Left - (ctrl.Left + 30) >= -10)) Then

                                ' Colour 2 or colour 4 on the anchor's right edge allows a
                                ' neighbour there; any other colour sends the piece back and ends
                                ' the handler.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage reads the key in chiffre and leaves the right-edge
                                    ' number in chiffred, which is copied straight away because
                                    ' the next lookup overwrites it.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snaps the piece exactly onto the grid spot. The neighbour
                                    ' searches below depend on this, because they compare
                                    ' positions with strict equality and no tolerance.
                                    triangle10_1.Top = ctrl.Top
                                    triangle10_1.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, the same way the
                                    ' scans recognise other placed pieces. The loop keeps going,
                                    ' so a later anchor that also matches overwrites chiffre2d and
                                    ' the position.
                                    triangle10_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Only the position is restored here. Enabled is not touched,
                                    ' because this branch runs before the piece is disabled in
                                    ' this match.
                                    triangle10_1.Top = triangle10_2.Top
                                    triangle10_1.Left = triangle10_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' After the piece snaps right of an anchor, this looks for a placed piece exactly one grid
        ' step (30 px) further right on the same row. That piece's left edge touches this piece's
        ' right edge.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()

                                ' Exact equality works only because the snap above moved
                                ' triangle10_1 to whole grid coordinates.
                                If (triangle10_1.Left + 30) = ctrl2.Left And triangle10_1.Top = ctrl2.Top Then
                                    ' The neighbour's left edge must be colour 3 or colour 4. Any
                                    ' other colour undoes the snap.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 adds the second exercise row, which pairs chiffre3g
                                        ' with this piece's right number 7.
                                        trd1 = 1

                                    Else
                                        ' The piece was disabled by the snap, so a rejection must
                                        ' re-enable it as well as move it back. Otherwise it would
                                        ' stay in the placed state at triangle10_2's position.
                                        triangle10_1.Top = triangle10_2.Top
                                        triangle10_1.Left = triangle10_2.Left
                                        triangle10_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Searches for a placed piece directly below: same Left, Top exactly 53 px larger. For a
        ' piece snapped at Top 100, Left 230, only a piece at Top 153, Left 230 matches.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()

                                If (triangle10_1.Top + 53) = ctrl3.Top And triangle10_1.Left = ctrl3.Left Then
                                    ' The lower piece's "h" edge must be colour 1 or colour 4 to
                                    ' accept it. Its number goes into chiffre4h for the third
                                    ' exercise row.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle10_1.Top = triangle10_2.Top
                                        triangle10_1.Left = triangle10_2.Left
                                        triangle10_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Rejects a drop onto a spot already taken by a placed piece whose name ends in 1, 3 or 5.
        ' This runs whether or not an anchor was found. triangle10_1 itself is excluded by name
        ' because the snap has just disabled it, and without that test it would always collide
        ' with itself.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Exact matches only: the piece is reset, re-enabled and the handler
                            ' exits before any window opens or the counter changes.
                            If triangle10_1.Top = ctrl4.Top And triangle10_1.Left = ctrl4.Left And ctrl4.Name <> "triangle10_1" Then
                                triangle10_1.Enabled = True
                                triangle10_1.Top = triangle10_2.Top
                                triangle10_1.Left = triangle10_2.Left
                                triangle10_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A new calculseul window is created for every successful snap. Its first row always pairs
        ' the anchor's right number chiffre2d with this piece's left number 3.
        If trg1 = 1 Then
            Dim fenetrecalcul As New calculseul
            fenetrecalcul.Show()
            ' operation selects the exercise type: 1 is addition, 2 subtraction, 3 multiplication
            ' and 4 division. Any other value leaves the operands and sign of this row unset.
            If operation = 1 Then
                fenetrecalcul.chiffre1.Text = chiffre2d
                fenetrecalcul.chiffre2.Text = chiffre1g
                fenetrecalcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, whichever operand compares greater goes first. Example:
                ' chiffre2d 5 against 3 shows "5 - 3"; chiffre2d 2 shows "3 - 2".
                If chiffre2d > chiffre1g Then
                    fenetrecalcul.chiffre1.Text = chiffre2d
                    fenetrecalcul.chiffre2.Text = chiffre1g
                Else
                    fenetrecalcul.chiffre1.Text = chiffre1g
                    fenetrecalcul.chiffre2.Text = chiffre2d
                End If
                fenetrecalcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3). Int then gives 1
                ' or 2, which picks the operand order at random for multiplication.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    fenetrecalcul.chiffre1.Text = chiffre2d
                    fenetrecalcul.chiffre2.Text = chiffre1g
                Else
                    fenetrecalcul.chiffre1.Text = chiffre1g
                    fenetrecalcul.chiffre2.Text = chiffre2d
                End If

                fenetrecalcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger operand first, the same way subtraction does.
                If chiffre2d > chiffre1g Then
                    fenetrecalcul.chiffre1.Text = chiffre2d
                    fenetrecalcul.chiffre2.Text = chiffre1g
                Else
                    fenetrecalcul.chiffre1.Text = chiffre1g
                    fenetrecalcul.chiffre2.Text = chiffre2d
                End If
                fenetrecalcul.signe1.Text = ":"
            End If

            ' The second row exists only if a right-hand neighbour was found. It pairs that
            ' neighbour's left number chiffre3g with this piece's right number 7.
            If trd1 = 1 Then
                If operation = 1 Then
                    fenetrecalcul.chiffre3.Text = chiffre3g
                    fenetrecalcul.chiffre4.Text = chiffre1d
                    fenetrecalcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        fenetrecalcul.chiffre3.Text = chiffre3g
                        fenetrecalcul.chiffre4.Text = chiffre1d
                    Else
                        fenetrecalcul.chiffre3.Text = chiffre1d
                        fenetrecalcul.chiffre4.Text = chiffre3g
                    End If
                    fenetrecalcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetrecalcul.chiffre3.Text = chiffre3g
                        fenetrecalcul.chiffre4.Text = chiffre1d
                    Else
                        fenetrecalcul.chiffre3.Text = chiffre1d
                        fenetrecalcul.chiffre4.Text = chiffre3g
                    End If
                    fenetrecalcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        fenetrecalcul.chiffre3.Text = chiffre3g
                        fenetrecalcul.chiffre4.Text = chiffre1d
                    Else
                        fenetrecalcul.chiffre3.Text = chiffre1d
                        fenetrecalcul.chiffre4.Text = chiffre3g
                    End If
                    fenetrecalcul.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the number of the piece below, chiffre4h, with this piece's
            ' bottom number 2.
            If trh1 = 1 Then


                If operation = 1 Then
                    fenetrecalcul.chiffre5.Text = chiffre4h
                    fenetrecalcul.chiffre6.Text = chiffre1b
                    fenetrecalcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        fenetrecalcul.chiffre5.Text = chiffre4h
                        fenetrecalcul.chiffre6.Text = chiffre1b
                    Else
                        fenetrecalcul.chiffre5.Text = chiffre1b
                        fenetrecalcul.chiffre6.Text = chiffre4h
                    End If
                    fenetrecalcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetrecalcul.chiffre5.Text = chiffre4h
                        fenetrecalcul.chiffre6.Text = chiffre1b
                    Else
                        fenetrecalcul.chiffre5.Text = chiffre1b
                        fenetrecalcul.chiffre6.Text = chiffre4h
                    End If
                    fenetrecalcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        fenetrecalcul.chiffre5.Text = chiffre4h
                        fenetrecalcul.chiffre6.Text = chiffre1b
                    Else
                        fenetrecalcul.chiffre5.Text = chiffre1b
                        fenetrecalcul.chiffre6.Text = chiffre4h
                    End If
                    fenetrecalcul.signe3.Text = ":"
                End If
            End If
            ' When a row has no touching neighbour, that row is filled with "/" and its result box
            ' is disabled, so only real pairs can be answered.
            If trd1 = 0 Then
                fenetrecalcul.chiffre3.Text = "/"
                fenetrecalcul.chiffre4.Text = "/"
                fenetrecalcul.resultat2.Text = "/"
                fenetrecalcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then

                fenetrecalcul.chiffre5.Text = "/"
                fenetrecalcul.chiffre6.Text = "/"
                fenetrecalcul.resultat3.Text = "/"
                fenetrecalcul.resultat3.Enabled = False
            End If
            ' With only the first row active, the total box is filled with "/" and disabled as
            ' well.
            If trd1 = 0 And trh1 = 0 Then
                fenetrecalcul.total.Text = "/"
                fenetrecalcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the rows in use show nombrechiffre followed by " x" in
            ' their m labels. The m labels of unused rows are left as they are.
            If chiffremultiple = 1 Then
                fenetrecalcul.m1.Text = nombrechiffre & " x"
                fenetrecalcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    fenetrecalcul.m3.Text = nombrechiffre & " x"
                    fenetrecalcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    fenetrecalcul.m5.Text = nombrechiffre & " x"
                    fenetrecalcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second attempt, reached only if the first found no anchor: snap the piece to the left of
        ' an anchor. The anchor's left edge then touches this piece's right edge, whose number is
        ' 7.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                ' The key now ends in "g" so that couleur_triangle reports the
                                ' anchor's left-edge colour.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Target is 30 px left of the anchor. Example: an anchor at (100,
                                ' 200) gives a target of (100, 170), and a drop at (95, 178) is
                                ' accepted.
                                If ((triangle10_1.Top - ctrl.Top <= 10 And triangle10_1.Top - ctrl.Top >= -10) And (triangle10_1.Left - (ctrl.Left - 30) <= 10 And triangle10_1.Left - (ctrl.Left - 30) >= -10)) Then

                                    ' The anchor's left edge must be colour 3 or colour 4, which
                                    ' is the same rule the first attempt applies to a right-hand
                                    ' neighbour's left edge.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle10_1.Top = ctrl.Top
                                        triangle10_1.Left = ctrl.Left - 30
                                        triangle10_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path. It is not reset at the
                                        ' start of the handler, so it can stay at 1 across later
                                        ' releases.
                                        gauche = 1
                                    Else
                                        triangle10_1.Top = triangle10_2.Top
                                        triangle10_1.Left = triangle10_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks one grid step further left for a placed piece. Its right edge must be colour 2
            ' or 4 and its number chiffre3d fills the second row.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' Strict equality again depends on the snap just above.
                                    If (triangle10_1.Left - 30) = ctrl2.Left And triangle10_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle10_1.Top = triangle10_2.Top
                                            triangle10_1.Left = triangle10_2.Left
                                            triangle10_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The check below is the same as the first attempt's: same Left, Top 53 px larger,
            ' edge colour 1 or 4. It stores into the same chiffre4h field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If (triangle10_1.Top + 53) = ctrl3.Top And triangle10_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle10_1.Top = triangle10_2.Top
                                            triangle10_1.Left = triangle10_2.Left
                                            triangle10_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The occupancy rule is the same as after the first attempt. It runs even when the
            ' second attempt found no anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls


                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle10_1.Top = ctrl4.Top And triangle10_1.Left = ctrl4.Left And ctrl4.Name <> "triangle10_1" Then
                                    triangle10_1.Enabled = True
                                    triangle10_1.Top = triangle10_2.Top
                                    triangle10_1.Left = triangle10_2.Left
                                    triangle10_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The second attempt's window mirrors the first one with the sides swapped.
            If trg2 = 1 Then
                Dim fenetrecalcul2 As New calculseul
                fenetrecalcul2.Show()
                If operation = 1 Then
                    ' The first row pairs the anchor's left number chiffre2g with this piece's
                    ' right number 7, instead of the first attempt's chiffre2d and 3.
                    fenetrecalcul2.chiffre1.Text = chiffre2g
                    fenetrecalcul2.chiffre2.Text = chiffre1d
                    fenetrecalcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        fenetrecalcul2.chiffre1.Text = chiffre2g
                        fenetrecalcul2.chiffre2.Text = chiffre1d
                    Else
                        fenetrecalcul2.chiffre1.Text = chiffre1d
                        fenetrecalcul2.chiffre2.Text = chiffre2g
                    End If
                    fenetrecalcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetrecalcul2.chiffre1.Text = chiffre2g
                        fenetrecalcul2.chiffre2.Text = chiffre1d
                    Else
                        fenetrecalcul2.chiffre1.Text = chiffre1d
                        fenetrecalcul2.chiffre2.Text = chiffre2g
                    End If

                    fenetrecalcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        fenetrecalcul2.chiffre1.Text = chiffre2g
                        fenetrecalcul2.chiffre2.Text = chiffre1d
                    Else
                        fenetrecalcul2.chiffre1.Text = chiffre1d
                        fenetrecalcul2.chiffre2.Text = chiffre2g
                    End If
                    fenetrecalcul2.signe1.Text = ":"
                End If
                ' The second row pairs the left-hand neighbour's right number chiffre3d with this
                ' piece's left number 3.
                If trd2 = 1 Then
                    If operation = 1 Then
                        fenetrecalcul2.chiffre3.Text = chiffre3d
                        fenetrecalcul2.chiffre4.Text = chiffre1g
                        fenetrecalcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetrecalcul2.chiffre3.Text = chiffre3d
                            fenetrecalcul2.chiffre4.Text = chiffre1g
                        Else
                            fenetrecalcul2.chiffre3.Text = chiffre1g
                            fenetrecalcul2.chiffre4.Text = chiffre3d
                        End If
                        fenetrecalcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetrecalcul2.chiffre3.Text = chiffre3d
                            fenetrecalcul2.chiffre4.Text = chiffre1g
                        Else
                            fenetrecalcul2.chiffre3.Text = chiffre1g
                            fenetrecalcul2.chiffre4.Text = chiffre3d
                        End If
                        fenetrecalcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetrecalcul2.chiffre3.Text = chiffre3d
                            fenetrecalcul2.chiffre4.Text = chiffre1g
                        Else
                            fenetrecalcul2.chiffre3.Text = chiffre1g
                            fenetrecalcul2.chiffre4.Text = chiffre3d
                        End If
                        fenetrecalcul2.signe2.Text = ":"
                    End If
                End If
                ' The third row is built the same way as in the first window, from chiffre4h and
                ' the bottom number 2.
                If trh2 = 1 Then

                    If operation = 1 Then
                        fenetrecalcul2.chiffre5.Text = chiffre4h
                        fenetrecalcul2.chiffre6.Text = chiffre1b
                        fenetrecalcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            fenetrecalcul2.chiffre5.Text = chiffre4h
                            fenetrecalcul2.chiffre6.Text = chiffre1b
                        Else
                            fenetrecalcul2.chiffre5.Text = chiffre1b
                            fenetrecalcul2.chiffre6.Text = chiffre4h
                        End If
                        fenetrecalcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetrecalcul2.chiffre5.Text = chiffre4h
                            fenetrecalcul2.chiffre6.Text = chiffre1b
                        Else
                            fenetrecalcul2.chiffre5.Text = chiffre1b
                            fenetrecalcul2.chiffre6.Text = chiffre4h
                        End If
                        fenetrecalcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            fenetrecalcul2.chiffre5.Text = chiffre4h
                            fenetrecalcul2.chiffre6.Text = chiffre1b
                        Else
                            fenetrecalcul2.chiffre5.Text = chiffre1b
                            fenetrecalcul2.chiffre6.Text = chiffre4h
                        End If
                        fenetrecalcul2.signe3.Text = ":"
                    End If
                End If

                ' Inactive rows are greyed out with "/" following the same rules as the first
                ' window.
                If trd2 = 0 Then
                    fenetrecalcul2.chiffre3.Text = "/"
                    fenetrecalcul2.chiffre4.Text = "/"
                    fenetrecalcul2.resultat2.Text = "/"
                    fenetrecalcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    fenetrecalcul2.chiffre5.Text = "/"
                    fenetrecalcul2.chiffre6.Text = "/"
                    fenetrecalcul2.resultat3.Text = "/"
                    fenetrecalcul2.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    fenetrecalcul2.total.Text = "/"
                    fenetrecalcul2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    fenetrecalcul2.m1.Text = nombrechiffre & " x"
                    fenetrecalcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        fenetrecalcul2.m3.Text = nombrechiffre & " x"
                        fenetrecalcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        fenetrecalcul2.m5.Text = nombrechiffre & " x"
                        fenetrecalcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third attempt, reached only when neither side snap found an anchor: place the piece
        ' directly above an anchor. The two bottom edges are compared through the "h" key.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' Adding 53 makes the test centre on the spot 53 px above the
                                ' anchor. Example: an anchor at (200, 150) gives a target of (147,
                                ' 150), and a drop at (140, 155) is accepted because the
                                ' differences are -7 and 5.
                                If ((triangle10_1.Top - ctrl.Top + 53 <= 10 And triangle10_1.Top - ctrl.Top + 53 >= -10) And (triangle10_1.Left - ctrl.Left <= 10 And triangle10_1.Left - ctrl.Left >= -10)) Then

                                    ' The anchor's "h" edge must be colour 1 or colour 4. Its
                                    ' number chiffre2h is paired with this piece's bottom number
                                    ' 2.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        ' Snapping to exactly 53 px above the anchor lets the
                                        ' equality tests that follow line up with neighbours on
                                        ' the same row.
                                        triangle10_1.Top = ctrl.Top - 53
                                        triangle10_1.Left = ctrl.Left
                                        triangle10_1.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle10_1.Top = triangle10_2.Top
                                        triangle10_1.Left = triangle10_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks 30 px to the left of the placed piece. A match there needs a right edge of
            ' colour 2 or 4 and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle10_1.Left - 30) = ctrl2.Left And triangle10_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle10_1.Top = triangle10_2.Top
                                            triangle10_1.Left = triangle10_2.Left
                                            triangle10_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Looks 30 px to the right. A match there needs a left edge of colour 3 or 4, and it
            ' also sets trd3. Both side neighbours therefore share the single trd3 flag.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If (triangle10_1.Left + 30) = ctrl3.Left And triangle10_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            ' The right-hand number is kept in chiffre3g, while
                                            ' the second row of this attempt's window is filled
                                            ' from chiffre3d.
                                            trd3 = 1
                                        Else
                                            triangle10_1.Top = triangle10_2.Top
                                            triangle10_1.Left = triangle10_2.Left
                                            triangle10_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The occupancy check is the same as in the first two attempts. It undoes the snap if
            ' a placed piece with an odd suffix already sits on the exact spot.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls


                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle10_1.Top = ctrl4.Top And triangle10_1.Left = ctrl4.Left And ctrl4.Name <> "triangle10_1" Then
                                    triangle10_1.Enabled = True
                                    triangle10_1.Top = triangle10_2.Top
                                    triangle10_1.Left = triangle10_2.Left
                                    triangle10_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The third window's first row pairs the number of the anchor below, chiffre2h, with
            ' this piece's bottom number 2.
            If trg3 = 1 Then
                Dim fenetrecalcul3 As New calculseul
                fenetrecalcul3.Show()
                If operation = 1 Then
                    fenetrecalcul3.chiffre1.Text = chiffre2h
                    fenetrecalcul3.chiffre2.Text = chiffre1b
                    fenetrecalcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        fenetrecalcul3.chiffre1.Text = chiffre2h
                        fenetrecalcul3.chiffre2.Text = chiffre1b
                    Else
                        fenetrecalcul3.chiffre1.Text = chiffre1b
                        fenetrecalcul3.chiffre2.Text = chiffre2h
                    End If
                    fenetrecalcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetrecalcul3.chiffre1.Text = chiffre2h
                        fenetrecalcul3.chiffre2.Text = chiffre1b
                    Else
                        fenetrecalcul3.chiffre1.Text = chiffre1b
                        fenetrecalcul3.chiffre2.Text = chiffre2h
                    End If

                    fenetrecalcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        fenetrecalcul3.chiffre1.Text = chiffre2h
                        fenetrecalcul3.chiffre2.Text = chiffre1b
                    Else
                        fenetrecalcul3.chiffre1.Text = chiffre1b
                        fenetrecalcul3.chiffre2.Text = chiffre2h
                    End If
                    fenetrecalcul3.signe1.Text = ":"
                End If
                ' The second row appears when either side neighbour was found, and it uses
                ' chiffre3d with this piece's left number 3.
                If trd3 = 1 Then

                    If operation = 1 Then
                        fenetrecalcul3.chiffre3.Text = chiffre3d
                        fenetrecalcul3.chiffre4.Text = chiffre1g
                        fenetrecalcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetrecalcul3.chiffre3.Text = chiffre3d
                            fenetrecalcul3.chiffre4.Text = chiffre1g
                        Else
                            fenetrecalcul3.chiffre3.Text = chiffre1g
                            fenetrecalcul3.chiffre4.Text = chiffre3d
                        End If
                        fenetrecalcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetrecalcul3.chiffre3.Text = chiffre3d
                            fenetrecalcul3.chiffre4.Text = chiffre1g
                        Else
                            fenetrecalcul3.chiffre3.Text = chiffre1g
                            fenetrecalcul3.chiffre4.Text = chiffre3d
                        End If
                        fenetrecalcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetrecalcul3.chiffre3.Text = chiffre3d
                            fenetrecalcul3.chiffre4.Text = chiffre1g
                        Else
                            fenetrecalcul3.chiffre3.Text = chiffre1g
                            fenetrecalcul3.chiffre4.Text = chiffre3d
                        End If
                        fenetrecalcul3.signe2.Text = ":"
                    End If
                End If

                ' Nothing in this handler sets trh3 to 1 after the reset at the top, so in this
                ' window the third row is filled with "/" by the block further down.
                If trh3 = 1 Then

                    If operation = 1 Then
                        fenetrecalcul3.chiffre5.Text = chiffre4h
                        fenetrecalcul3.chiffre6.Text = chiffre1b
                        fenetrecalcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            fenetrecalcul3.chiffre5.Text = chiffre4h
                            fenetrecalcul3.chiffre6.Text = chiffre1b
                        Else
                            fenetrecalcul3.chiffre5.Text = chiffre1b
                            fenetrecalcul3.chiffre6.Text = chiffre4h
                        End If
                        fenetrecalcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetrecalcul3.chiffre5.Text = chiffre4h
                            fenetrecalcul3.chiffre6.Text = chiffre1b
                        Else
                            fenetrecalcul3.chiffre5.Text = chiffre1b
                            fenetrecalcul3.chiffre6.Text = chiffre4h
                        End If
                        fenetrecalcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            fenetrecalcul3.chiffre5.Text = chiffre4h
                            fenetrecalcul3.chiffre6.Text = chiffre1b
                        Else
                            fenetrecalcul3.chiffre5.Text = chiffre1b
                            fenetrecalcul3.chiffre6.Text = chiffre4h
                        End If
                        fenetrecalcul3.signe3.Text = ":"
                    End If
                End If

                ' Rows with no pair are disabled using the same "/" rules as the other two
                ' windows.
                If trd3 = 0 Then
                    fenetrecalcul3.chiffre3.Text = "/"
                    fenetrecalcul3.chiffre4.Text = "/"
                    fenetrecalcul3.resultat2.Text = "/"
                    fenetrecalcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    fenetrecalcul3.chiffre5.Text = "/"
                    fenetrecalcul3.chiffre6.Text = "/"
                    fenetrecalcul3.resultat3.Text = "/"
                    fenetrecalcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    fenetrecalcul3.total.Text = "/"
                    fenetrecalcul3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    fenetrecalcul3.m1.Text = nombrechiffre & " x"
                    fenetrecalcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        fenetrecalcul3.m3.Text = nombrechiffre & " x"
                        fenetrecalcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        fenetrecalcul3.m5.Text = nombrechiffre & " x"
                        fenetrecalcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' The placement counter goes up once per release that snapped in any direction, and
        ' compteur shows the new count. Releases that ended early through Exit Sub never reach
        ' this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle.ToString
        End If
        ' When nothing matched in any direction, the piece goes back onto triangle10_2's position.
        ' Its Enabled state is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle10_1.Top = triangle10_2.Top
            triangle10_1.Left = triangle10_2.Left
        End If

    End Sub
End Class
