' Handles the release of the mouse over one triangle piece on a board of triangle controls in
' Panel1. The piece is snapped next to an already placed piece, and a matching arithmetic exercise
' is then shown in a new calculseul window. The handler tries three ways to fit the piece, in a
' fixed order: with the placed piece on its left, on its right, or above it. Each later way runs
' only if the earlier ones found no fit. Along the way the handler reads and writes many
' form-level fields (flags, colour and number values, operation, counters) that it shares with
' couleur_triangle and chiffrage. On a successful drop it increments the placement counter.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' A right click swaps this piece for triangle47_1 and stops there. Any other button clears the
    ''' drag flag and runs the placement logic. The handler leaves early whenever a neighbour's edge
    ''' colour does not match or the drop overlaps a placed piece. In either of those cases it sends
    ''' the piece back to triangle47_1's position.
    ''' </summary>
    Private Sub triangle47_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle47_6.MouseUpEvent
        ' Button 2 is the right mouse button. triangle47_6 is hidden and triangle47_1 is shown in
        ' its place and raised above overlapping controls. Nothing is snapped or counted in this
        ' case.
        If e.button = 2 Then
            triangle47_6.Visible = False
            triangle47_1.Visible = True
            triangle47_1.BringToFront()
            Exit Sub
        End If
        ' Button 1 is the left button. Only that button clears _mouseDown, but the placement code
        ' below still runs for any button other than 2.
        If e.button = 1 Then
            _mouseDown = False
        End If

        '*************************************NOMBRES AVANT********************************************************************************************
        trg1 = 0
        ' All nine flags are cleared on every release so results from an earlier drop cannot leak
        ' in. trg1/trg2/trg3 record which of the three anchor layouts snapped the piece. trd and
        ' trh record whether a second and third neighbour were also matched in that layout.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        '-----------------------------------------------GAUCHE----------------------------
        chiffre1g = 2
        ' These are the fixed numbers printed on this piece's three edges (2, 7 and 3). Each
        ' exercise row pairs one of them with the number on the touching edge of a neighbour.
        chiffre1d = 7
        chiffre1h = 3
        'triplegauche
        For a = 1 To 61 Step 1
            ' The scan builds 61 × 3 = 183 names with odd suffixes 1, 3 and 5, and compares every
            ' control in Panel1 against each name. Even-suffix pieces such as this one (suffix 6)
            ' are never candidate anchors here, so the moving piece cannot match itself.
            For b = 1 To 5 Step 2
                ' For example, a = 12 and b = 3 give "triangle12_3".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    ' Only disabled controls count, because this code disables a piece once it is
                    ' placed. The drop must also be above socle1 by at least one triangle height.
                    ' For example, with socle1.Top = 500 and triangle1_1.Height = 50, the piece's
                    ' Top must be below 450.
                    If ctrl.Name = triangle And ctrl.Enabled = False And triangle47_6.Top < socle1.Top - triangle1_1.Height Then
                        ' Mid from position 9 drops the eight letters of "triangle".
                        ' "triangle12_3" becomes "12_3", so couleur1 is "coul12_3d", the key for
                        ' that neighbour's d edge.
                        couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                        ' couleur1 is set just before this call, and couleur is tested right after
                        ' it. The call must stay between the two.
                        couleur_triangle()
                        ' The drop snaps if it is within 10 pixels vertically of the neighbour and
                        ' within 10 pixels of a point 30 pixels to its right. Example: a neighbour
                        ' at Top 100, Left 200 and a drop at Top 106, Left 222 give 6 and -8, both
                        ' inside ±10. The piece then snaps to Top 100, Left 230.
                        If triangle47_6.Top - ctrl.Top <= 10 And triangle47_6.Top - ctrl.Top >= -10 And triangle47_6.Left - (ctrl.Left + 30) <= 10 And triangle47_6.Left - (ctrl.Left + 30) >= -10 Then
                            ' Colour codes 1 to 4 are all accepted for this edge. Any other value
                            ' rejects the drop.
                            If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                ' chiffre holds the same key as couleur1. After chiffrage runs,
                                ' the neighbour's number is read from chiffred, just as the other
                                ' passes read chiffreg and chiffreb.
                                chiffrage()
                                chiffre2d = chiffred
                                ' The position is set exactly, without the ±10 slack. The later
                                ' neighbour and overlap tests compare coordinates with strict
                                ' equality and depend on this.
                                triangle47_6.Top = ctrl.Top
                                triangle47_6.Left = ctrl.Left + 30
                                ' Disabling the piece marks it as placed, so later drops treat it
                                ' as a neighbour. The reject branches further down re-enable it.
                                triangle47_6.Enabled = False
                                trg1 = 1
                            Else
                                ' A near miss with a wrong colour sends the piece back to
                                ' triangle47_1's position and ends the handler. No exercise is
                                ' shown and the counter does not change.
                                triangle47_6.Top = triangle47_1.Top
                                triangle47_6.Left = triangle47_1.Left
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The second and third neighbour checks run only when the first anchor snapped the piece.
        ' They look for pieces that already touch the snapped position exactly.
        If trg1 = 1 Then
            '-----------------------------------------------------DROITE---------------------------------------------------
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' This matches a placed piece exactly 30 pixels to the right at
                                ' the same Top, which is the neighbour on the far side from the
                                ' anchor. Its g edge is the one checked.
                                If triangle47_6.Left + 30 = ctrl2.Left And triangle47_6.Top = ctrl2.Top Then
                                    ' Only codes 1 and 4 fit this edge, unlike the anchor edge,
                                    ' which accepts 1 to 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A colour mismatch with this neighbour undoes the snap.
                                        ' The piece goes back to triangle47_1's position and is
                                        ' re-enabled, because the anchor step had disabled it.
                                        triangle47_6.Top = triangle47_1.Top
                                        triangle47_6.Left = triangle47_1.Left
                                        triangle47_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '----------------------------------------------HAUT-------------------------------------------------------

        If trg1 = 1 Then
            ' The third check looks for a placed piece directly above. A match fills the third
            ' exercise row.
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' 53 pixels is the vertical step between rows, so the neighbour's
                                ' Top must be exactly 53 less than the piece's Top at the same
                                ' Left. For example, a piece at Top 153 matches a neighbour at Top
                                ' 100.
                                If triangle47_6.Top - 53 = ctrl3.Top And triangle47_6.Left = ctrl3.Left Then
                                    ' Only codes 2 and 4 fit the b edge. The neighbour's number is
                                    ' read from chiffreb.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle47_6.Top = triangle47_1.Top
                                        triangle47_6.Left = triangle47_1.Left
                                        triangle47_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '----------------------------------------FIN-------------------------------------------------------
        For h = 1 To 61 Step 1
            ' This overlap check scans the even suffixes 2, 4 and 6. It runs whether or not the
            ' piece snapped. A placed even piece at exactly the same Top and Left sends this piece
            ' back.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the piece from colliding with itself. After a
                            ' snap it is disabled, so it would otherwise match its own name in
                            ' this even-suffix scan.
                            If triangle47_6.Top = ctrl4.Top And triangle47_6.Left = ctrl4.Left And ctrl4.Name <> "triangle47_6" Then
                                ' Enabled is set to True both before and after the move. Either
                                ' way, a rejected piece is left draggable.
                                triangle47_6.Enabled = True
                                triangle47_6.Top = triangle47_1.Top
                                triangle47_6.Left = triangle47_1.Left
                                triangle47_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'resultat trois triangles
        If trg1 = 1 Then
            '-----OPERATIONS ISOLEES-------------
            Dim calculseul As New calculseul

            ' The window is shown before its labels are filled. A new calculseul instance is
            ' created for every successful drop.
            calculseul.Show()
            ' operation chooses the sign. Row one always pairs the anchor's number with this
            ' piece's chiffre1g. For addition the neighbour's number comes first.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, so the difference is never
                ' negative. Example: chiffre2d = 5 and chiffre1g = 2 gives 5 - 2, while chiffre2d
                ' = 1 gives 2 - 1. On a tie the else branch runs, which gives the same pair either
                ' way.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1). 2 × Rnd + 1 then lies in [1, 3), and Int gives 1
                ' or 2, each about half the time. The result only decides which operand is written
                ' first.
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division orders the operands the same way as subtraction, larger first. Whether
                ' the division comes out whole is not checked here.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"

            End If

            ' Row two is filled only when the right-hand neighbour matched. It pairs that
            ' neighbour's number with chiffre1d, using the same ordering rules as row one.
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
                    mul = Int((2 * Rnd()) + 1)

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

            ' Row three is filled only when the neighbour above matched. It pairs chiffre4b with
            ' chiffre1h.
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
                    mul = Int((2 * Rnd()) + 1)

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

            ' When a row has no neighbour, its operand labels show "/" and its answer box is
            ' disabled. The form then offers only the rows that exist.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If
            ' With only row one present, the total box is also blanked and disabled. One result
            ' needs no total.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, every operand in the rows that were filled gets the
            ' prefix nombrechiffre followed by " x". Row one is always filled inside this block.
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

        '-----------------------------------------------------------------------------------
        If trg1 = 0 Then
            'double
            For a = 1 To 61 Step 1
                ' This second layout runs only when the first layout found no anchor. It tries to
                ' place the piece to the left of a placed piece, so that piece's g edge touches
                ' this one.
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle47_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Here the target point is 30 pixels left of the neighbour.
                                ' Example: a neighbour at Left 200 and Top 100 with a drop at Left
                                ' 175 and Top 95 gives 175 - 170 = 5 and -5, which snaps the piece
                                ' to Left 170, Top 100.
                                If triangle47_6.Top - ctrl.Top <= 10 And triangle47_6.Top - ctrl.Top >= -10 And triangle47_6.Left - (ctrl.Left - 30) <= 10 And triangle47_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle47_6.Top = ctrl.Top
                                        triangle47_6.Left = ctrl.Left - 30
                                        triangle47_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this layout. It is left for code
                                        ' elsewhere on the form to read.
                                        gauche = 1
                                    Else
                                        triangle47_6.Top = triangle47_1.Top
                                        triangle47_6.Left = triangle47_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg2 = 1 Then
                '------------------------------------------------------------------------
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' In this layout the second neighbour is the placed piece 30
                                    ' pixels to the left, so its d edge touches this piece.
                                    If triangle47_6.Left - 30 = ctrl2.Left And triangle47_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle47_6.Top = triangle47_1.Top
                                            triangle47_6.Left = triangle47_1.Left
                                            triangle47_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '----------HAUT-------------------------------------------------
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' The neighbour above is tested exactly as in the first
                                    ' layout. Its number also lands in chiffre4b.
                                    If triangle47_6.Top - 53 = ctrl3.Top And triangle47_6.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle47_6.Top = triangle47_1.Top
                                            triangle47_6.Left = triangle47_1.Left
                                            triangle47_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '------------------------------------
            For h = 1 To 61 Step 1
                ' The overlap check is repeated for this layout. A drop that lands exactly on a
                ' placed even piece is still rejected here.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_6.Top = ctrl4.Top And triangle47_6.Left = ctrl4.Left And ctrl4.Name <> "triangle47_6" Then
                                    triangle47_6.Enabled = True
                                    triangle47_6.Top = triangle47_1.Top
                                    triangle47_6.Left = triangle47_1.Left
                                    triangle47_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'resultat trois triangles
            If trg2 = 1 Then
                ' The exercise window is built as in the first layout, but with this layout's
                ' pairings.
                Dim calculseul As New calculseul

                calculseul.Show()
                If operation = 1 Then
                    ' Row one pairs the anchor's g-edge number with chiffre1d, the opposite
                    ' pairing from the first layout.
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
                    mul = Int((2 * Rnd()) + 1)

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

                ' Row two pairs the left neighbour's d-edge number with chiffre1g.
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
                        mul = Int((2 * Rnd()) + 1)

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


                ' Row three pairs the upper neighbour's number with chiffre1h, the same pairing as
                ' in the first layout.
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
                        mul = Int((2 * Rnd()) + 1)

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

                ' Missing rows are blanked and disabled, as in the first layout.
                If trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If

                ' The multiplier prefixes follow the same rules, keyed on this layout's flags.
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
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        If trg1 = 0 And trg2 = 0 Then
            ' The third layout runs only when neither side layout anchored the piece. It places
            ' the piece one row below a placed piece, whose b edge then touches it.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle47_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The drop must be within 10 pixels of 53 below the neighbour and
                                ' within 10 pixels of its Left. Example: a neighbour at Top 100
                                ' and a drop at Top 160 give 160 - 100 - 53 = 7, so the piece
                                ' snaps to Top 153.
                                If triangle47_6.Top - ctrl.Top - 53 <= 10 And triangle47_6.Top - ctrl.Top - 53 >= -10 And triangle47_6.Left - ctrl.Left <= 10 And triangle47_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The piece snaps exactly one row step (53 pixels) under
                                        ' the anchor. The later equality checks are measured from
                                        ' this exact position.
                                        triangle47_6.Top = ctrl.Top + 53
                                        triangle47_6.Left = ctrl.Left
                                        triangle47_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle47_6.Top = triangle47_1.Top
                                        triangle47_6.Left = triangle47_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then
                '----------------------------DROITE-------------------------------------------

                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The neighbour 30 pixels to the left is checked on its d
                                    ' edge, with any code from 1 to 4 accepted, as in the second
                                    ' layout.
                                    If triangle47_6.Left - 30 = ctrl2.Left And triangle47_6.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle47_6.Top = triangle47_1.Top
                                            triangle47_6.Left = triangle47_1.Left
                                            triangle47_6.Enabled = True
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
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The neighbour 30 pixels to the right is checked on its g
                                    ' edge with codes 1 or 4. It fills the third row, which in
                                    ' this layout is not the upper neighbour.
                                    If triangle47_6.Left + 30 = ctrl3.Left And triangle47_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle47_6.Top = triangle47_1.Top
                                            triangle47_6.Left = triangle47_1.Left
                                            triangle47_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'triplehaut
            For h = 1 To 61 Step 1
                ' The last overlap check runs before any window opens. A rejection here means no
                ' exercise is shown for this drop.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_6.Top = ctrl4.Top And triangle47_6.Left = ctrl4.Left And ctrl4.Name <> "triangle47_6" Then
                                    triangle47_6.Enabled = True
                                    triangle47_6.Top = triangle47_1.Top
                                    triangle47_6.Left = triangle47_1.Left
                                    triangle47_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In this layout row one holds the anchor above, row two the left neighbour and row
            ' three the right neighbour.
            If trg3 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                If operation = 1 Then
                    ' The anchor's b-edge number (chiffre2b) pairs with chiffre1h.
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
                    mul = Int((2 * Rnd()) + 1)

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

                ' Row two pairs chiffre3d with chiffre1g, as in the second layout.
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
                        mul = Int((2 * Rnd()) + 1)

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

                ' Row three uses chiffre4g with chiffre1d. This is the only layout that fills row
                ' three from a g edge.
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
                        mul = Int((2 * Rnd()) + 1)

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
                ' Rows without a matched neighbour are blanked and disabled, as in the other
                ' layouts.
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If

                ' If the anchor row is the only one, the total box is blanked and disabled too.
                If trd3 = 0 And trh3 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If

                ' The multiplier prefixes are applied to the filled rows only, as before.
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
        '+++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' If no layout anchored the piece, it goes back to triangle47_1's position. This also
            ' catches drops too far from any neighbour or too low on the board.
            triangle47_6.Top = triangle47_1.Top
            triangle47_6.Left = triangle47_1.Left
        End If
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter goes up once per successful placement, whichever layout succeeded. The
            ' Integer is shown in the compteur label through implicit conversion.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
