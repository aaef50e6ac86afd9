' Handles the release of the draggable triangle piece triangle4_2 on Panel1 and tries to fix it
' next to triangles that are already placed, which are the disabled controls. It tries three
' anchor positions in turn: to the right of a placed odd-numbered triangle, then to its left, then
' directly below it. The first anchor that matches snaps the piece and disables it. The piece's
' other two sides are then checked for further placed neighbours. Before calling couleur_triangle
' or chiffrage, the code sets couleur1 or chiffre, and right after each call it reads couleur or
' chiffred, chiffreg or chiffreb. Those readings decide whether a join is allowed and which number
' pairs and operator are written into a new calculseul form. The form's shared fields (the tr*
' flags, the chiffre* values, operation, chiffremultiple and compteurtriangle) tie these steps
' together across releases.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every rejection path sends the piece back to triangle4_1's Top and Left and leaves the
    ''' handler before any calculseul form opens or the counter moves. Only a placement that passes
    ''' every check on its anchor, its neighbours and occupancy reaches the form and the counter.
    ''' </summary>
    Private Sub triangle4_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle4_2.MouseUpEvent
        ' A right click swaps in triangle4_3 and ends the handler. The snap logic below does not run
        ' for the now hidden triangle4_2.
        If e.button = 2 Then
            triangle4_2.Visible = False
            triangle4_3.Visible = True
            ' BringToFront puts triangle4_3 above overlapping controls in Panel1, so the
            ' swapped-in piece is drawn on top.
            triangle4_3.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears the drag flag. A release with any other button except the
        ' right one still runs all of the placement logic below.
        If e.button = 1 Then _mouseDown = False
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed values of this piece's g, d and h sides. Each one is the second
        ' operand of a calculseul row: g meets a neighbour's d side, d meets a neighbour's g side,
        ' and h meets the b side of the triangle 53 pixels above.
        chiffre1g = 8
        chiffre1d = 6
        chiffre1h = 1
        ' First anchor: build every name triangle{1..61}_{1,3,5} and match it against Panel1's
        ' controls. A control counts only if it is disabled, which is how a placed piece is
        ' marked, and only while the drop is higher than socle1.Top minus one triangle1_1 height.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And triangle4_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) skips the eight letters of "triangle", so
                            ' triangle12_3 gives couleur1 = "coul12_3d", which names the d side of
                            ' that placed triangle.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' A drop is accepted within 10 pixels on both axes of the slot 30
                            ' pixels right of the placed triangle. For example, ctrl at Left 100,
                            ' Top 200 and a drop at Left 135, Top 195 gives offsets 5 and -5, so
                            ' the piece snaps to Left 130, Top 200.
                            If triangle4_2.Top - ctrl.Top <= 10 And triangle4_2.Top - ctrl.Top >= -10 And triangle4_2.Left - (ctrl.Left + 30) <= 10 And triangle4_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' The d side joins only with colour 1 or 4. The value 4 is
                                ' accepted by every side test in this handler, while 1, 2 and 3
                                ' each fit only the d, g and b tests respectively.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' The neighbour's d value, read from chiffred after chiffrage,
                                    ' goes into chiffre2d for the first calculseul row, paired
                                    ' with chiffre1g.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap uses exact offsets, so the neighbour and occupancy
                                    ' checks below can compare positions with plain equality and
                                    ' no tolerance window.
                                    triangle4_2.Top = ctrl.Top
                                    triangle4_2.Left = ctrl.Left + 30
                                    ' Disabling the snapped piece marks it as placed, which is
                                    ' what every scan in this handler looks for on later drops.
                                    triangle4_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The piece is close enough but the colours clash, so it goes
                                    ' straight back to triangle4_1 and nothing else runs. Unlike
                                    ' the neighbour checks, this branch leaves Enabled as it is.
                                    triangle4_2.Top = triangle4_1.Top
                                    triangle4_2.Left = triangle4_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the piece fixed right of its anchor, look for a placed triangle exactly 30 pixels
        ' further right at the same Top. Its g side meets this piece's d side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle4_2.Left + 30 = ctrl2.Left And triangle4_2.Top = ctrl2.Top Then
                                    ' The g side needs colour 2 or 4. On a clash the placement is
                                    ' undone: the piece moves back to triangle4_1 and is
                                    ' re-enabled, and no form or count follows.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 makes the second calculseul row show chiffre3g
                                        ' against chiffre1d.
                                        trd1 = 1
                                    Else
                                        triangle4_2.Top = triangle4_1.Top
                                        triangle4_2.Left = triangle4_1.Left
                                        triangle4_2.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third side: a placed triangle exactly 53 pixels higher at the same Left is the neighbour
        ' above. Its b side must have colour 3 or 4, and its value goes into chiffre4b to pair
        ' with chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle4_2.Top - 53 = ctrl3.Top And triangle4_2.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle4_2.Top = triangle4_1.Top
                                        triangle4_2.Left = triangle4_1.Left
                                        triangle4_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This occupancy check runs whether or not the first anchor matched. A disabled
        ' even-numbered triangle (triangle{h}_{2,4,6}, other than this piece) at exactly the same
        ' Top and Left means the slot is taken, so the piece is re-enabled and sent back to
        ' triangle4_1.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the piece from matching itself, since
                            ' triangle4_2 is an even-numbered name and was disabled by the snap.
                            If triangle4_2.Top = ctrl4.Top And triangle4_2.Left = ctrl4.Left And ctrl4.Name <> "triangle4_2" Then
                                triangle4_2.Enabled = True
                                triangle4_2.Top = triangle4_1.Top
                                triangle4_2.Left = triangle4_1.Left
                                triangle4_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A kept first anchor opens a new calculseul form and fills its three rows. Row one always
        ' has values, while rows two and three depend on trd1 and trh1.
        If trg1 = 1 Then
            Dim calc As New calculseul
            calc.Show()
            ' operation picks the sum: 1 is addition, 2 subtraction, 3 multiplication and 4
            ' division, shown as +, -, x and :. For any other value, this row's fields are left
            ' untouched here.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value is shown first, so chiffre2d = 3 against
                ' chiffre1g = 8 shows 8 - 3 and the expected result is not negative.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator. Because Rnd lies in [0, 1), Int(2 * Rnd() + 1)
                ' gives 1 or 2, and that coin flip picks which factor is shown first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order, so 2 and 8 show as 8 : 2. Whether the
                ' division is exact is not checked here.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"
            End If
            ' The second row pairs the right neighbour's g value (chiffre3g) with this piece's d
            ' value, chiffre1d = 6, under the same per-operation ordering as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the upper neighbour's b value (chiffre4b) with chiffre1h = 1.
            ' For example, chiffre4b = 5 under subtraction shows 5 - 1.
            If trh1 = 1 Then
                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4b
                    calc.chiffre6.Text = chiffre1h
                    calc.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" in both operands and in its result box, and that
            ' box is disabled so only real sums can be answered.
            If trd1 = 0 Then
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False
            End If
            ' With both extra rows empty there is nothing to total, so the total box is also shown
            ' as "/" and disabled, leaving only row one active.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled operand gets the label nombrechiffre followed
            ' by " x", so 3 gives "3 x". Labels of rows without a neighbour are not set.
            If chiffremultiple = 1 Then
                calc.m1.Text = nombrechiffre & " x"
                calc.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calc.m3.Text = nombrechiffre & " x"
                    calc.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc.m5.Text = nombrechiffre & " x"
                    calc.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second anchor, tried only when the first did not match: the piece sits 30 pixels left of
        ' a placed triangle and joins that triangle's g side, which must have colour 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle4_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same 10-pixel window, centred on ctrl.Left - 30. For example,
                                ' ctrl at Left 100, Top 200 and a drop at Left 62, Top 207 gives
                                ' offsets -8 and 7, so the piece snaps to Left 70, Top 200.
                                If triangle4_2.Top - ctrl.Top <= 10 And triangle4_2.Top - ctrl.Top >= -10 And triangle4_2.Left - (ctrl.Left - 30) <= 10 And triangle4_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's g value is stored in chiffre2g and later
                                        ' shown against chiffre1d in row one.
                                        chiffre2g = chiffreg
                                        triangle4_2.Top = ctrl.Top
                                        triangle4_2.Left = ctrl.Left - 30
                                        triangle4_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle4_2.Top = triangle4_1.Top
                                        triangle4_2.Left = triangle4_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Mirror of the first anchor's right-side check: the triangle exactly 30 pixels
            ' further left must offer its d side with colour 1 or 4. Its value becomes chiffre3d,
            ' paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle4_2.Left - 30 = ctrl2.Left And triangle4_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle4_2.Top = triangle4_1.Top
                                            triangle4_2.Left = triangle4_1.Left
                                            triangle4_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The neighbour above is checked as in the first anchor, by exact Top - 53 and the
            ' same Left, with colour 3 or 4 on its b side. Its value goes into chiffre4b for row
            ' three.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle4_2.Top - 53 = ctrl3.Top And triangle4_2.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle4_2.Top = triangle4_1.Top
                                            triangle4_2.Left = triangle4_1.Left
                                            triangle4_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Occupancy check for this branch. It runs whenever the first anchor failed, using the
            ' snapped position if the second anchor matched and the raw drop position otherwise.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle4_2.Top = ctrl4.Top And triangle4_2.Left = ctrl4.Left And ctrl4.Name <> "triangle4_2" Then
                                    triangle4_2.Enabled = True
                                    triangle4_2.Top = triangle4_1.Top
                                    triangle4_2.Left = triangle4_1.Left
                                    triangle4_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Rows for the left-side anchor: the anchor's g value with chiffre1d, the left
            ' neighbour's d value with chiffre1g, and the upper neighbour's b value with
            ' chiffre1h.
            If trg2 = 1 Then
                Dim calc As New calculseul
                calc.Show()
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2g
                    calc.chiffre2.Text = chiffre1d
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger-first order again, so chiffre2g = 9 and chiffre1d = 6 give 9 - 6.
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = ":"
                End If
                ' Row two appears only if a left neighbour with a matching d side was found, and
                ' pairs chiffre3d with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"
                    End If
                End If
                ' Row three uses the upper neighbour exactly as in the first anchor branch.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                        calc.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h
                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b
                        End If
                        calc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h
                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b
                        End If
                        calc.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h
                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b
                        End If
                        calc.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked with "/" and their result boxes disabled, as in the
                ' first anchor branch.
                If trd2 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If
                ' Multiplier labels are set only for rows that received values, following trd2 and
                ' trh2.
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If


        ' Third anchor, tried only when neither side anchor matched: the piece goes directly below
        ' a placed triangle, 53 pixels lower at the same Left, and joins that triangle's b side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle4_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is centred on ctrl.Top + 53. For example, ctrl at Top
                                ' 200, Left 100 and a drop at Top 249, Left 104 gives a vertical
                                ' offset of 249 - 200 - 53 = -4 and a horizontal offset of 4, so
                                ' the piece snaps to Top 253, Left 100.
                                If triangle4_2.Top - ctrl.Top - 53 <= 10 And triangle4_2.Top - ctrl.Top - 53 >= -10 And triangle4_2.Left - ctrl.Left <= 10 And triangle4_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' The anchor's b value is stored in chiffre2b for row one,
                                        ' paired with chiffre1h because the anchor sits above this
                                        ' piece.
                                        chiffre2b = chiffreb
                                        triangle4_2.Top = ctrl.Top + 53
                                        triangle4_2.Left = ctrl.Left
                                        triangle4_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle4_2.Top = triangle4_1.Top
                                        triangle4_2.Left = triangle4_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour, exactly 30 pixels left at the same Top, must show colour 1 or 4 on
            ' its d side. Its value becomes chiffre3d for row two.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle4_2.Left - 30 = ctrl2.Left And triangle4_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle4_2.Top = triangle4_1.Top
                                            triangle4_2.Left = triangle4_1.Left
                                            triangle4_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right neighbour, exactly 30 pixels right at the same Top, must show colour 2 or 4 on
            ' its g side. Its value goes into chiffre4g, and trh3 then controls row three.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle4_2.Left + 30 = ctrl3.Left And triangle4_2.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle4_2.Top = triangle4_1.Top
                                            triangle4_2.Left = triangle4_1.Left
                                            triangle4_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Occupancy check for the below-anchor branch, with the same rule of exact position
            ' and a different control name.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle4_2.Top = ctrl4.Top And triangle4_2.Left = ctrl4.Left And ctrl4.Name <> "triangle4_2" Then
                                    triangle4_2.Enabled = True
                                    triangle4_2.Top = triangle4_1.Top
                                    triangle4_2.Left = triangle4_1.Left
                                    triangle4_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Rows for the below anchor: the anchor's b value with chiffre1h, the left neighbour's
            ' d value with chiffre1g, and the right neighbour's g value with chiffre1d.
            If trg3 = 1 Then
                Dim calc As New calculseul
                calc.Show()
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2b
                    calc.chiffre2.Text = chiffre1h
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction and division keep the larger value first, so chiffre2b = 4 and
                    ' chiffre1h = 1 show 4 - 1.
                    If chiffre2b > chiffre1h Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If
                    calc.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If
                    calc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If
                    calc.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"

                    End If
                End If
                ' Row three here is filled from the right neighbour, so chiffre4g against
                ' chiffre1d = 6, and not from a triangle above.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4g
                        calc.chiffre6.Text = chiffre1d
                        calc.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour are blanked and their result boxes disabled, and total
                ' is disabled when both are missing.
                If trd3 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No anchor matched, so the piece goes back to triangle4_1's position. It was never
        ' disabled on this path, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle4_2.Top = triangle4_1.Top
            triangle4_2.Left = triangle4_1.Left
        End If
        ' Any path with a flag still set has passed every colour and occupancy check, because each
        ' rejection leaves the handler earlier. compteurtriangle goes up by one per kept drop, and
        ' the new count is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub


End Class
