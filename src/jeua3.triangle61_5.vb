' Handles the release of the tile triangle61_5 inside Panel1. A right click swaps it for
' triangle61_6; any other release tries to snap it next to a tile that is already placed. Three
' placement attempts run in order: right of a tile, left of a tile, then above a tile. Each
' attempt scans the even-numbered tile names, checks the touching edge's colour code by setting
' couleur1 and calling couleur_triangle, and reads that edge's number by setting chiffre and
' calling chiffrage. After an anchor is found, exact-offset scans collect up to two more
' neighbours, and a new calculseul window shows one to three operations chosen by operation. A
' colour mismatch or an overlap sends the tile back to triangle61_2's position, and any successful
' anchor increments compteurtriangle.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Decides everything from triangle61_5's Top and Left as they stand when the mouse is
    ''' released, comparing them with the positions of tiles already placed in Panel1.
    ''' </summary>
    Private Sub triangle61_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle61_5.MouseUpEvent

        ' Button 2 hides this tile and brings triangle61_6 to the front in its place. The placement
        ' checks below do not run for triangle61_5.
        If e.button = 2 Then
            triangle61_5.Visible = False
            triangle61_6.Visible = True
            triangle61_6.BringToFront
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown. Other buttons besides 2 still run the
        ' placement checks, with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine flags record which links succeeded during this release. trg, trd and trh mark
        ' the anchor, the side neighbour and the lower neighbour for attempts 1, 2 and 3. They
        ' must start at 0 because every later branch tests them, as do the final counter and
        ' return-home checks.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers of this tile's g, d and b edges. Each one is paired in a
        ' calculseul row with the number read from the neighbouring edge it touches. For example,
        ' chiffre1g faces the d edge of a tile on its left.
        chiffre1g = 6
        chiffre1d = 5
        chiffre1b = 1
        ' Attempt 1 puts triangle61_5 just right of a placed tile. Only names ending in _2, _4 or
        ' _6 are tried, for a from 1 to 61, which makes 183 names. Each name is compared with the
        ' Name of every control in Panel1.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled tile counts as placed. Only placed tiles whose Top is more
                        ' than one tile height (triangle1_1.Height) above socle1.Top can serve as
                        ' anchors in this scan.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid(triangle, 9, 12) drops the 8-character prefix "triangle", so
                            ' triangle12_4 gives the key coul12_4d. couleur1 must be set before
                            ' couleur_triangle(), because couleur is tested right after that call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This accepts a drop within 10 pixels either way of the spot 30
                            ' pixels right of the anchor. Example: an anchor at Top 200, Left 120
                            ' gives the target (200, 150). A drop at Top 207, Left 148 differs by
                            ' 7 and -2, so it is accepted.
                            If (triangle61_5.Top - ctrl.Top <= 10) And (triangle61_5.Top - ctrl.Top >= -10) And (triangle61_5.Left - (ctrl.Left + 30) <= 10) And (triangle61_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only codes 3 and 4 are accepted for the anchor's d edge. Any
                                ' other code ends the whole drop here.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage() is handed the same key through chiffre, and its
                                    ' result is taken from chiffred. That value later faces
                                    ' chiffre1g in row 1 of the exercise.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap copies the anchor's Top and puts Left exactly 30 to
                                    ' its right. The exact-equality neighbour tests further down
                                    ' depend on this alignment.
                                    triangle61_5.Top = ctrl.Top
                                    triangle61_5.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, the same state the
                                    ' scans use to recognise anchors. This lets later drops of
                                    ' other tiles attach to it. The loops keep running after a
                                    ' match, so the remaining names are still examined.
                                    triangle61_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a mismatch the tile is moved onto triangle61_2's position
                                    ' and the handler stops. No calculseul window is shown and
                                    ' compteurtriangle is unchanged.
                                    triangle61_5.Top = triangle61_2.Top
                                    triangle61_5.Left = triangle61_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Once anchored, this looks for a placed tile exactly 30 pixels to the right on the same
        ' row. The test uses exact equality, not the 10-pixel window, so it only finds tiles
        ' placed at exact 30-pixel steps.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The right neighbour's g edge is the one touching this tile's d
                                ' edge. Only codes 2 and 4 are accepted there.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If (triangle61_5.Left + 30) = ctrl2.Left And triangle61_5.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejecting a neighbour also undoes the snap. The tile
                                        ' returns to triangle61_2's spot and is enabled again, so
                                        ' it no longer counts as placed.
                                        triangle61_5.Top = triangle61_2.Top
                                        triangle61_5.Left = triangle61_2.Left
                                        triangle61_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This looks for a placed tile exactly 53 pixels lower in the same column. Its h edge
        ' faces this tile's b edge, and any code from 1 to 4 is accepted.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If (triangle61_5.Top + 53) = ctrl3.Top And triangle61_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h feeds row 3 of the exercise, where it is
                                        ' paired with chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle61_5.Top = triangle61_2.Top
                                        triangle61_5.Left = triangle61_2.Left
                                        triangle61_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This is the overlap check against tiles whose names end in _1, _3 or _5. If a placed one
        ' sits at exactly the same Top and Left, the drop is undone. The name test stops
        ' triangle61_5, which is disabled after a snap, from matching itself. The check runs even
        ' when no anchor was found.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle61_5.Top = ctrl4.Top And triangle61_5.Left = ctrl4.Left And ctrl4.Name <> "triangle61_5" Then
                                triangle61_5.Enabled = True
                                triangle61_5.Top = triangle61_2.Top
                                triangle61_5.Left = triangle61_2.Left
                                triangle61_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        If trg1 = 1 Then
            ' A new calculseul window is created and shown for every successful drop before its
            ' fields are filled. Nothing in this handler closes earlier windows.
            Dim test01 As New calculseul()
            test01.Show()
            ' operation selects the arithmetic: 1 is addition, 2 subtraction, 3 multiplication and
            ' 4 division, shown with the signs +, -, x and :. Any other value leaves the operand
            ' and sign boxes untouched by this code.
            If operation = 1 Then
                ' Addition keeps a fixed order: the anchor's number first, then this tile's
                ' number.
                test01.chiffre1.Text = chiffre2d
                test01.chiffre2.Text = chiffre1g
                test01.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the operand that wins the > test is shown first. Equal values
                ' take the Else branch, which puts chiffre1g first. Example: chiffre2d = 3 and
                ' chiffre1g = 6 are shown as 6 - 3.
                If chiffre2d > chiffre1g Then
                    test01.chiffre1.Text = chiffre2d
                    test01.chiffre2.Text = chiffre1g
                Else
                    test01.chiffre1.Text = chiffre1g
                    test01.chiffre2.Text = chiffre2d
                End If
                test01.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the system timer, and Int(2 * Rnd() + 1) yields 1 or
                ' 2. That picks at random which factor is shown first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    test01.chiffre1.Text = chiffre2d
                    test01.chiffre2.Text = chiffre1g
                Else
                    test01.chiffre1.Text = chiffre1g
                    test01.chiffre2.Text = chiffre2d
                End If
                test01.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands with the same > test as subtraction.
                If chiffre2d > chiffre1g Then
                    test01.chiffre1.Text = chiffre2d
                    test01.chiffre2.Text = chiffre1g
                Else
                    test01.chiffre1.Text = chiffre1g
                    test01.chiffre2.Text = chiffre2d
                End If
                test01.signe1.Text = ":"
            End If
            ' Row 2 is filled only when a right neighbour was found. It pairs that neighbour's
            ' chiffre3g with this tile's chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    test01.chiffre3.Text = chiffre3g
                    test01.chiffre4.Text = chiffre1d
                    test01.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        test01.chiffre3.Text = chiffre3g
                        test01.chiffre4.Text = chiffre1d
                    Else
                        test01.chiffre3.Text = chiffre1d
                        test01.chiffre4.Text = chiffre3g
                    End If
                    test01.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Every row draws its own random order, so the rows of one multiplication
                    ' exercise can be ordered differently.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        test01.chiffre3.Text = chiffre3g
                        test01.chiffre4.Text = chiffre1d
                    Else
                        test01.chiffre3.Text = chiffre1d
                        test01.chiffre4.Text = chiffre3g
                    End If
                    test01.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        test01.chiffre3.Text = chiffre3g
                        test01.chiffre4.Text = chiffre1d
                    Else
                        test01.chiffre3.Text = chiffre1d
                        test01.chiffre4.Text = chiffre3g
                    End If
                    test01.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when a lower neighbour was found. It pairs chiffre4h with
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    test01.chiffre5.Text = chiffre4h
                    test01.chiffre6.Text = chiffre1b
                    test01.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        test01.chiffre5.Text = chiffre4h
                        test01.chiffre6.Text = chiffre1b
                    Else
                        test01.chiffre5.Text = chiffre1b
                        test01.chiffre6.Text = chiffre4h
                    End If
                    test01.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        test01.chiffre5.Text = chiffre4h
                        test01.chiffre6.Text = chiffre1b
                    Else
                        test01.chiffre5.Text = chiffre1b
                        test01.chiffre6.Text = chiffre4h
                    End If
                    test01.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        test01.chiffre5.Text = chiffre4h
                        test01.chiffre6.Text = chiffre1b
                    Else
                        test01.chiffre5.Text = chiffre1b
                        test01.chiffre6.Text = chiffre4h
                    End If
                    test01.signe3.Text = ":"
                End If

            End If
            ' Each missing row is shown as slashes and its result box is disabled.
            If trd1 = 0 Then
                test01.chiffre3.Text = "/"
                test01.chiffre4.Text = "/"
                test01.resultat2.Text = "/"
                test01.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                test01.chiffre5.Text = "/"
                test01.chiffre6.Text = "/"
                test01.resultat3.Text = "/"
                test01.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing, leaving row 1 as
            ' the whole exercise.
            If trd1 = 0 And trh1 = 0 Then
                test01.total.Text = "/"
                test01.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand's m label shows nombrechiffre followed by "
            ' x". Labels m3 to m6 are set only for rows that exist.
            If chiffremultiple = 1 Then
                test01.m1.Text = nombrechiffre & " x"
                test01.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    test01.m3.Text = nombrechiffre & " x"
                    test01.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    test01.m5.Text = nombrechiffre & " x"
                    test01.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Attempt 2 runs only when attempt 1 found no anchor. It places triangle61_5 just left of
        ' a placed tile and reads that tile's g edge, which must have code 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This uses the same 10-pixel window, now around the spot 30
                                ' pixels left of the anchor. Example: an anchor at Left 120 gives
                                ' the target Left 90. A drop at Left 97 is 7 pixels off, so it is
                                ' snapped to 90.
                                If (triangle61_5.Top - ctrl.Top <= 10) And (triangle61_5.Top - ctrl.Top >= -10) And (triangle61_5.Left - (ctrl.Left - 30) <= 10) And (triangle61_5.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle61_5.Top = ctrl.Top
                                        triangle61_5.Left = ctrl.Left - 30
                                        triangle61_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path within this
                                        ' handler, after a left-side snap.
                                        gauche = 1
                                    Else
                                        triangle61_5.Top = triangle61_2.Top
                                        triangle61_5.Left = triangle61_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The second link for attempt 2 is a placed tile exactly 30 pixels to the left on the
            ' same row. Its d edge, with code 3 or 4, faces this tile's g edge and fills
            ' chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle61_5.Left - 30) = ctrl2.Left And triangle61_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle61_5.Top = triangle61_2.Top
                                            triangle61_5.Left = triangle61_2.Left
                                            triangle61_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The lower-neighbour check works as in attempt 1: 53 pixels down in the same column,
            ' any code from 1 to 4, with the result in chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If (triangle61_5.Top + 53) = ctrl3.Top And triangle61_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle61_5.Top = triangle61_2.Top
                                            triangle61_5.Left = triangle61_2.Left
                                            triangle61_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated because attempt 2 may have moved the tile onto a new
            ' spot.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle61_5.Top = ctrl4.Top And triangle61_5.Left = ctrl4.Left And ctrl4.Name <> "triangle61_5" Then
                                    triangle61_5.Enabled = True
                                    triangle61_5.Top = triangle61_2.Top
                                    triangle61_5.Left = triangle61_2.Left
                                    triangle61_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The exercise for attempt 2 has three rows. Row 1 pairs the anchor's chiffre2g with
            ' chiffre1d, row 2 pairs the left neighbour's chiffre3d with chiffre1g, and row 3
            ' pairs chiffre4h with chiffre1b. The operation rules are the same as for attempt 1.
            If trg2 = 1 Then
                Dim test02 As New calculseul()
                test02.Show()
                If operation = 1 Then
                    test02.chiffre1.Text = chiffre2g
                    test02.chiffre2.Text = chiffre1d
                    test02.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        test02.chiffre1.Text = chiffre2g
                        test02.chiffre2.Text = chiffre1d
                    Else
                        test02.chiffre1.Text = chiffre1d
                        test02.chiffre2.Text = chiffre2g
                    End If
                    test02.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        test02.chiffre1.Text = chiffre2g
                        test02.chiffre2.Text = chiffre1d
                    Else
                        test02.chiffre1.Text = chiffre1d
                        test02.chiffre2.Text = chiffre2g
                    End If
                    test02.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        test02.chiffre1.Text = chiffre2g
                        test02.chiffre2.Text = chiffre1d
                    Else
                        test02.chiffre1.Text = chiffre1d
                        test02.chiffre2.Text = chiffre2g
                    End If
                    test02.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        test02.chiffre3.Text = chiffre3d
                        test02.chiffre4.Text = chiffre1g
                        test02.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            test02.chiffre3.Text = chiffre3d
                            test02.chiffre4.Text = chiffre1g
                        Else
                            test02.chiffre3.Text = chiffre1g
                            test02.chiffre4.Text = chiffre3d
                        End If
                        test02.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            test02.chiffre3.Text = chiffre3d
                            test02.chiffre4.Text = chiffre1g
                        Else
                            test02.chiffre3.Text = chiffre1g
                            test02.chiffre4.Text = chiffre3d
                        End If
                        test02.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            test02.chiffre3.Text = chiffre3d
                            test02.chiffre4.Text = chiffre1g
                        Else
                            test02.chiffre3.Text = chiffre1g
                            test02.chiffre4.Text = chiffre3d
                        End If
                        test02.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        test02.chiffre5.Text = chiffre4h
                        test02.chiffre6.Text = chiffre1b
                        test02.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            test02.chiffre5.Text = chiffre4h
                            test02.chiffre6.Text = chiffre1b
                        Else
                            test02.chiffre5.Text = chiffre1b
                            test02.chiffre6.Text = chiffre4h
                        End If
                        test02.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            test02.chiffre5.Text = chiffre4h
                            test02.chiffre6.Text = chiffre1b
                        Else
                            test02.chiffre5.Text = chiffre1b
                            test02.chiffre6.Text = chiffre4h
                        End If
                        test02.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            test02.chiffre5.Text = chiffre4h
                            test02.chiffre6.Text = chiffre1b
                        Else
                            test02.chiffre5.Text = chiffre1b
                            test02.chiffre6.Text = chiffre4h
                        End If
                        test02.signe3.Text = ":"
                    End If
                End If
                ' Unused rows and the total are blanked with slashes exactly as in attempt 1.
                If trd2 = 0 Then
                    test02.chiffre3.Text = "/"
                    test02.chiffre4.Text = "/"
                    test02.resultat2.Text = "/"
                    test02.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    test02.chiffre5.Text = "/"
                    test02.chiffre6.Text = "/"
                    test02.resultat3.Text = "/"
                    test02.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    test02.total.Text = "/"
                    test02.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    test02.m1.Text = nombrechiffre & " x"
                    test02.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        test02.m3.Text = nombrechiffre & " x"
                        test02.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        test02.m5.Text = nombrechiffre & " x"
                        test02.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Attempt 3 runs only when both side attempts failed. It places triangle61_5 directly
        ' above a placed tile.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' This condition holds when the tile sits about 53 pixels above
                                ' the anchor. Example: an anchor at Top 300 gives the target Top
                                ' 247. A drop at Top 240 gives 240 - 300 + 53 = -7, which is
                                ' inside the window. Left must be within 10 pixels of the anchor's
                                ' Left.
                                If (triangle61_5.Top - ctrl.Top + 53 <= 10) And (triangle61_5.Top - ctrl.Top + 53 >= -10) And (triangle61_5.Left - ctrl.Left <= 10) And (triangle61_5.Left - ctrl.Left >= -10) Then
                                    ' The anchor's h edge is read for this pairing, and any code
                                    ' from 1 to 4 is accepted.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The snap puts Top exactly 53 pixels above the anchor and
                                        ' copies its Left. The exact side-neighbour tests below
                                        ' rely on this.
                                        triangle61_5.Top = ctrl.Top - 53
                                        triangle61_5.Left = ctrl.Left
                                        triangle61_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle61_5.Top = triangle61_2.Top
                                        triangle61_5.Left = triangle61_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Side neighbours for attempt 3 are searched in turn. This first scan finds a placed
            ' tile 30 pixels to the left whose d edge has code 3 or 4, and fills chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle61_5.Left - 30) = ctrl2.Left And triangle61_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle61_5.Top = triangle61_2.Top
                                            triangle61_5.Left = triangle61_2.Left
                                            triangle61_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The second scan finds a placed tile 30 pixels to the right whose g edge has code 2
            ' or 4, and fills chiffre3g. Both side scans set the same flag, trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle61_5.Left + 30) = ctrl3.Left And triangle61_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle61_5.Top = triangle61_2.Top
                                            triangle61_5.Left = triangle61_2.Left
                                            triangle61_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated after the vertical snap, with the same rules as
            ' before.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle61_5.Top = ctrl4.Top And triangle61_5.Left = ctrl4.Left And ctrl4.Name <> "triangle61_5" Then
                                    triangle61_5.Enabled = True
                                    triangle61_5.Top = triangle61_2.Top
                                    triangle61_5.Left = triangle61_2.Left
                                    triangle61_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The exercise for attempt 3 pairs the anchor's chiffre2h with chiffre1b in row 1, and
            ' chiffre3d with chiffre1g in row 2. The operation rules and the blanking of missing
            ' rows match the earlier attempts.
            If trg3 = 1 Then
                Dim test03 As New calculseul()
                test03.Show()
                If operation = 1 Then
                    test03.chiffre1.Text = chiffre2h
                    test03.chiffre2.Text = chiffre1b
                    test03.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        test03.chiffre1.Text = chiffre2h
                        test03.chiffre2.Text = chiffre1b
                    Else
                        test03.chiffre1.Text = chiffre1b
                        test03.chiffre2.Text = chiffre2h
                    End If
                    test03.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        test03.chiffre1.Text = chiffre2h
                        test03.chiffre2.Text = chiffre1b
                    Else
                        test03.chiffre1.Text = chiffre1b
                        test03.chiffre2.Text = chiffre2h
                    End If
                    test03.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        test03.chiffre1.Text = chiffre2h
                        test03.chiffre2.Text = chiffre1b
                    Else
                        test03.chiffre1.Text = chiffre1b
                        test03.chiffre2.Text = chiffre2h
                    End If
                    test03.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        test03.chiffre3.Text = chiffre3d
                        test03.chiffre4.Text = chiffre1g
                        test03.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            test03.chiffre3.Text = chiffre3d
                            test03.chiffre4.Text = chiffre1g
                        Else
                            test03.chiffre3.Text = chiffre1g
                            test03.chiffre4.Text = chiffre3d
                        End If
                        test03.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            test03.chiffre3.Text = chiffre3d
                            test03.chiffre4.Text = chiffre1g
                        Else
                            test03.chiffre3.Text = chiffre1g
                            test03.chiffre4.Text = chiffre3d
                        End If
                        test03.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            test03.chiffre3.Text = chiffre3d
                            test03.chiffre4.Text = chiffre1g
                        Else
                            test03.chiffre3.Text = chiffre1g
                            test03.chiffre4.Text = chiffre3d
                        End If
                        test03.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        test03.chiffre5.Text = chiffre4h
                        test03.chiffre6.Text = chiffre1b
                        test03.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            test03.chiffre5.Text = chiffre4h
                            test03.chiffre6.Text = chiffre1b
                        Else
                            test03.chiffre5.Text = chiffre1b
                            test03.chiffre6.Text = chiffre4h
                        End If
                        test03.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            test03.chiffre5.Text = chiffre4h
                            test03.chiffre6.Text = chiffre1b
                        Else
                            test03.chiffre5.Text = chiffre1b
                            test03.chiffre6.Text = chiffre4h
                        End If
                        test03.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            test03.chiffre5.Text = chiffre4h
                            test03.chiffre6.Text = chiffre1b
                        Else
                            test03.chiffre5.Text = chiffre1b
                            test03.chiffre6.Text = chiffre4h
                        End If
                        test03.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    test03.chiffre3.Text = "/"
                    test03.chiffre4.Text = "/"
                    test03.resultat2.Text = "/"
                    test03.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    test03.chiffre5.Text = "/"
                    test03.chiffre6.Text = "/"
                    test03.resultat3.Text = "/"
                    test03.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    test03.total.Text = "/"
                    test03.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    test03.m1.Text = nombrechiffre & " x"
                    test03.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        test03.m3.Text = nombrechiffre & " x"
                        test03.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        test03.m5.Text = nombrechiffre & " x"
                        test03.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' compteurtriangle grows by one for each release that anchored the tile, whichever attempt
        ' succeeded, and compteur displays the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' If no attempt found an anchor, the tile goes back to triangle61_2's position. Its
        ' Enabled state is not changed here, and no window is shown.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle61_5.Top = triangle61_2.Top
            triangle61_5.Left = triangle61_2.Left
        End If
    End Sub
End Class
