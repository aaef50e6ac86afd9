' Handles the release of the draggable triangle piece triangle51_4: it tries to snap the piece
' against a piece already placed in Panel1, checks the colour of every edge it touches, and on
' success opens a calculseul window that pairs the numbers on the touching edges into up to three
' arithmetic rows. Three placement cases are tried in order (placed piece to the left, to the
' right, then above), and each is tried only if the earlier ones did not snap. Each case runs the
' same sequence: snap within 10 pixels, find the other two edges by exact coordinates, reject an
' overlap with another even-suffixed piece, then fill the window. Any colour mismatch or overlap
' sends the piece back to the position of triangle51_1 and leaves at once. Values read but not set
' here, such as operation, chiffremultiple and nombrechiffre, along with what chiffrage and
' couleur_triangle produce, shape the window, and compteurtriangle counts successful drops.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Each release ends in one of three ways: the piece swaps for triangle51_5 on a right-click,
    ''' snaps and opens one calculation window, or goes back to where triangle51_1 sits. A return
    ''' home happens without any counter change.
    ''' </summary>
    Private Sub triangle51_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle51_4.MouseUpEvent
        ' At most one of these three windows is created per release, because the second case runs
        ' only when the first did not snap and the third only when neither of the first two did.
        Dim calculseul1, calculseul2, calculseul3 As calculseul
        ' In this control's VB6-style button value, 2 is the right button and 1 the left. A
        ' right-click swaps this piece for triangle51_5 and brings it to the front; the rest of the
        ' handler does not run.
        If e.button = 2 Then
            triangle51_4.Visible = False
            triangle51_5.Visible = True
            triangle51_5.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears the drag flag, but any button other than the right one still
        ' runs the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        'déplacement triangle
        trg1 = 0
        ' These flags start at 0 on every release. trg1, trg2 and trg3 mark that the piece snapped
        ' in the first, second or third case. The trd and trh flags mark that the second or third
        ' touching edge was found, and they decide which rows of the window are filled.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the numbers on this piece's own edges: 5 on the g edge, 1 on the d edge and 4
        ' on the h edge. Each one is paired with the number of whichever neighbour edge touches
        ' it.
        chiffre1g = 5
        chiffre1d = 1
        chiffre1h = 4

        'gauche table 1
        For a = 1 To 61 Step 1
            ' First case: this piece lands just right of a placed piece. The loop walks every name
            ' from triangle1_1 to triangle61_5 with an odd suffix (183 names) and looks each one
            ' up by scanning all of Panel1's controls.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled piece counts as already placed, because a piece is disabled
                        ' when it snaps. The Top guard means no snapping is tried unless this
                        ' piece is higher than socle1 by more than one piece height.
                        If ctrl.Enabled = False And triangle51_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight-letter "triangle" prefix, so
                            ' "triangle12_3" yields "coul12_3d". The trailing letter d, g or b
                            ' selects which edge of that piece is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is set first and couleur is tested right after, so this
                            ' call is what supplies the colour value for the named edge.
                            couleur_triangle()
                            ' This is the snap test, with a tolerance of 10 on each axis around
                            ' the slot 30 pixels to the right of the placed piece. For example,
                            ' with ctrl at Left 100 and Top 200, a drop at Left 135 and Top 195
                            ' gives differences of 5 and -5, so it snaps to Left 130 and Top 200.
                            If triangle51_4.Top - ctrl.Top <= 10 And triangle51_4.Top - ctrl.Top >= -10 And triangle51_4.Left - (ctrl.Left + 30) <= 10 And triangle51_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' The d edge of the placed piece accepts only colour values 3 or
                                ' 4. Elsewhere, a g edge accepts 1 to 4 and a b edge accepts 1 or
                                ' 4.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage is handed the same edge name, and the value read
                                    ' afterwards follows the edge letter: chiffred after a d name,
                                    ' chiffreg after g and chiffreb after b.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is moved to exact coordinates because the
                                    ' neighbour and overlap tests that follow compare positions
                                    ' for strict equality.
                                    triangle51_4.Top = ctrl.Top
                                    triangle51_4.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed, which makes it visible
                                    ' to other pieces' scans, since those scans only consider
                                    ' disabled controls.
                                    triangle51_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour sends the piece back to triangle51_1's
                                    ' position before it has been disabled, and nothing else in
                                    ' the handler runs.
                                    triangle51_4.Top = triangle51_1.Top
                                    triangle51_4.Left = triangle51_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' This looks for a second edge, a placed piece exactly 30 pixels to the right at the same
        ' Top, whose g edge touches this piece's d edge. For example, this piece at Left 130
        ' matches a piece at Left 160.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle51_4.Left + 30 = ctrl2.Left And triangle51_4.Top = ctrl2.Top Then
                                    ' If the colour is not in the accepted range, the snap is
                                    ' undone: the piece goes home and is re-enabled so it can be
                                    ' dragged again.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle51_4.Top = triangle51_1.Top
                                        triangle51_4.Left = triangle51_1.Left
                                        triangle51_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This looks for a third edge, a placed piece exactly 53 pixels higher at the same Left,
        ' whose b edge touches this piece's h edge. For example, Top 200 matches a piece at Top
        ' 147.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle51_4.Top - 53 = ctrl3.Top And triangle51_4.Left = ctrl3.Left Then
                                    ' As in the first case, only colour values 1 or 4 are accepted
                                    ' on a b edge.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle51_4.Top = triangle51_1.Top
                                        triangle51_4.Left = triangle51_1.Left
                                        triangle51_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '65/66
        For h = 1 To 61 Step 1
            ' This is the overlap check over the even-suffixed pieces _2, _4 and _6. If a placed
            ' one sits at exactly this piece's coordinates, the drop is rejected even though the
            ' edge colours matched.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes this piece itself, since after snapping it is
                            ' also disabled and so would always match its own position.
                            If triangle51_4.Top = ctrl4.Top And triangle51_4.Left = ctrl4.Left And ctrl4.Name <> "triangle51_4" Then
                                triangle51_4.Enabled = True
                                triangle51_4.Top = triangle51_1.Top
                                triangle51_4.Left = triangle51_1.Left
                                triangle51_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'OPERATION

        If trg1 = 1 Then
            ' The window is created only after the snap and every edge check have passed, so a
            ' rejected drop never opens one.
            calculseul1 = New calculseul()
            calculseul1.Show()
            ' operation selects the sign. For subtraction and division the larger value is written
            ' first, so with chiffre2d at 3, the test 3 > 5 fails and the row reads 5 - 3.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g

                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2. The order of the two factors is therefore picked at random.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' The second row pairs the right neighbour's g number with this piece's d number, 1.
            ' It is filled only when that neighbour was found.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d

                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"
                End If


            End If
            ' The third row pairs the upper neighbour's b number with this piece's h number, 4.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h

                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = ":"
                End If


            End If
            ' A row with no touching neighbour shows "/" in every field, and its result box is
            ' disabled so it cannot be answered.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If

            ' The total box is disabled only when both extra rows are missing, leaving just the
            ' first row.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active row is labelled with nombrechiffre followed
            ' by " x". Rows that were marked "/" keep their labels unchanged.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        'Triangle2
        If trg1 = 0 Then
            ' Second case, tried only when the first did not snap: this piece lands 30 pixels to
            ' the left of a placed piece, touching that piece's g edge. For example, ctrl at Left
            ' 100 gives a target Left of 70.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle51_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle51_4.Top - ctrl.Top <= 10 And triangle51_4.Top - ctrl.Top >= -10 And triangle51_4.Left - (ctrl.Left - 30) <= 10 And triangle51_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The g edge accepts any colour from 1 to 4, unlike the d edge
                                    ' in the first case.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle51_4.Top = ctrl.Top
                                        triangle51_4.Left = ctrl.Left - 30
                                        triangle51_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this case; nothing else in this
                                        ' handler reads or changes it.
                                        gauche = 1
                                    Else
                                        triangle51_4.Top = triangle51_1.Top
                                        triangle51_4.Left = triangle51_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the piece now on the left of its first neighbour, the second edge is a placed
            ' piece exactly 30 pixels further left, whose d edge must be colour 3 or 4.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle51_4.Left - 30 = ctrl2.Left And triangle51_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle51_4.Top = triangle51_1.Top
                                            triangle51_4.Left = triangle51_1.Left
                                            triangle51_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The upper neighbour test is the same as in the first case: exactly 53 pixels higher
            ' at the same Left, checking its b edge.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle51_4.Top - 53 = ctrl3.Top And triangle51_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle51_4.Top = triangle51_1.Top
                                            triangle51_4.Left = triangle51_1.Left
                                            triangle51_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '65/66
            For h = 1 To 61 Step 1
                ' This is the same exact-position overlap check against the even-suffixed pieces
                ' as in the first case.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle51_4.Top = ctrl4.Top And triangle51_4.Left = ctrl4.Left And ctrl4.Name <> "triangle51_4" Then
                                    triangle51_4.Enabled = True
                                    triangle51_4.Top = triangle51_1.Top
                                    triangle51_4.Left = triangle51_1.Left
                                    triangle51_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'OPERATION

            If trg2 = 1 Then
                ' The pairings mirror the first case: the right neighbour's g number goes with
                ' this piece's d number 1, the left neighbour's d number with g 5, and the upper b
                ' number with h 4.
                calculseul2 = New calculseul()
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, a chiffre2g of 3 against 1 passes the test, so the subtraction
                    ' row reads 3 - 1.
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d

                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g

                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"
                    End If


                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h

                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = ":"
                    End If

                End If
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        'Triangle2
        If trg1 = 0 And trg2 = 0 Then
            ' Third case, tried only if neither side snapped: this piece sits 53 pixels below a
            ' placed piece, touching its b edge. For example, ctrl at Top 100 and Left 100 accepts
            ' a drop at Top 150 and Left 108, which snaps to Top 153 and Left 100.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle51_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                If triangle51_4.Top - ctrl.Top - 53 <= 10 And triangle51_4.Top - ctrl.Top - 53 >= -10 And triangle51_4.Left - ctrl.Left <= 10 And triangle51_4.Left - ctrl.Left >= -10 Then
                                    ' The b edge accepts only colour values 1 or 4, as in the
                                    ' other upper-neighbour tests.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle51_4.Top = ctrl.Top + 53
                                        triangle51_4.Left = ctrl.Left
                                        triangle51_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle51_4.Top = triangle51_1.Top
                                        triangle51_4.Left = triangle51_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' In this case the second edge is the left neighbour, exactly 30 pixels to the left,
            ' whose d edge must be colour 3 or 4.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle51_4.Left - 30 = ctrl2.Left And triangle51_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle51_4.Top = triangle51_1.Top
                                            triangle51_4.Left = triangle51_1.Left
                                            triangle51_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The third edge here is the right neighbour, not an upper one. Its g number goes into
            ' chiffre4g, and trh3 fills the third row with it.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle51_4.Left + 30 = ctrl3.Left And triangle51_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle51_4.Top = triangle51_1.Top
                                            triangle51_4.Left = triangle51_1.Left
                                            triangle51_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '65/66
            For h = 1 To 61 Step 1
                ' This is the same overlap check, and it runs whether or not this case snapped.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle51_4.Top = ctrl4.Top And triangle51_4.Left = ctrl4.Left And ctrl4.Name <> "triangle51_4" Then
                                    triangle51_4.Enabled = True
                                    triangle51_4.Top = triangle51_1.Top
                                    triangle51_4.Left = triangle51_1.Left
                                    triangle51_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then
                ' Here the first row pairs the upper piece's b number with this piece's h number
                ' 4, the second the left d number with g 5, and the third the right g number with
                ' d 1.
                calculseul3 = New calculseul()
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, a chiffre2b of 2 against 4 fails the test, so the subtraction
                    ' row reads 4 - 2.
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h

                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g

                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = ":"
                    End If
                End If
                ' The third row uses chiffre4g against this piece's d number 1, which differs from
                ' the other two cases, where the third row uses the upper neighbour.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d

                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = ":"
                    End If

                End If
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        'triangle3
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No case snapped, which also covers drops lower than the socle1 guard, so the piece
            ' returns to triangle51_1's position without being disabled.
            triangle51_4.Top = triangle51_1.Top
            triangle51_4.Left = triangle51_1.Left
        End If

        ' This point is reached with a snap flag set only when every colour and overlap check
        ' passed, since each failure leaves the handler early. Each successful drop therefore adds
        ' exactly one to the counter shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
