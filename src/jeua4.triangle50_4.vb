' Handles the mouse release on the draggable piece triangle50_4 in Panel1. A right click swaps it
' for triangle50_5. Any other release tests the piece against disabled odd-numbered triangles,
' trying three placements in a fixed order: to the right of a neighbor, to its left, then under
' it. Each placement then looks for further touching neighbors and checks that no even-numbered
' piece already sits on the same spot; a failed color check or an occupied spot sends the piece
' back to triangle50_1's position. When a placement is kept, a new calculseul form shows
' arithmetic rows that pair this piece's edge values with each neighbor's value, and
' compteurtriangle is incremented. All state passes through variables declared outside this method
' and shared with couleur_triangle and chiffrage: couleur1, couleur, chiffre, the chiffre values
' and the tr flags.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once per release. e.button 2 is the right button and 1 the left; any other button value
    ''' still goes through the placement checks.
    ''' </summary>
    Private Sub triangle50_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle50_4.MouseUpEvent
        ' A right click swaps in triangle50_5. The checks below do not run afterwards.
        If e.button = 2 Then
            ' The piece is hidden where it stands rather than sent home, and _mouseDown is left as
            ' it was on this path.
            triangle50_4.Visible = False
            triangle50_5.Visible = True
            triangle50_5.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. The placement logic below runs for every button
        ' except the right one.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are not declared in this method, so they keep their values between releases;
        ' clearing them makes each drop start with no neighbor found. trgN marks a snap by attempt
        ' N (1 right of a neighbor, 2 left of one, 3 below one), and trdN and trhN mark the second
        ' and third neighbors found for that attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed edge values of this piece. In every attempt, 6 is paired with the neighbor 30
        ' pixels to the left, 2 with the neighbor 30 pixels to the right and 5 with the neighbor
        ' 53 pixels above.
        chiffre1g = 6
        chiffre1d = 2
        chiffre1h = 5
        ' First attempt. The name grid covers triangle1_1 to triangle61_5 with odd suffixes only.
        ' Each name is compared with every control in Panel1, so a name with no matching control
        ' is simply skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A neighbor counts only if it is disabled, and only while triangle50_4
                        ' sits above socle1.Top by at least one triangle1_1 height. A drop lower
                        ' than that never snaps in this scan.
                        If ctrl.Enabled = False And triangle50_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-character "triangle" prefix and
                            ' keeps the number and suffix: "triangle7_3" gives "7_3", so couleur1
                            ' becomes "coul7_3d". The trailing letter picks the lookup; d is used
                            ' here because the neighbor lies to the left of the piece.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" 'enlever chiffre et _ à la fin des triangles
                            ' couleur_triangle is driven through couleur1, and the test below
                            ' reads couleur right after the call.
                            couleur_triangle()
                            ' The snap window is ±10 pixels on both axes around the spot 30 pixels
                            ' right of the neighbor. With the neighbor at Left 100, Top 200, a
                            ' drop at Left 125, Top 205 gives differences of -5 and 5 and snaps to
                            ' Left 130, Top 200. A drop at Left 145 gives 15 and is ignored.
                            If triangle50_4.Top - ctrl.Top <= 10 And triangle50_4.Top - ctrl.Top >= -10 And triangle50_4.Left - (ctrl.Left + 30) <= 10 And triangle50_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 3 or 4 accepts a piece on this side. Any other
                                ' value from a neighbor inside the window rejects the whole drop.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d" 'enlever chiffre et _ à la fin des triangles
                                    chiffrage()
                                    ' chiffrage receives the same key through chiffre, and the
                                    ' neighbor's value is read from chiffred. Row 1 later pairs it
                                    ' with chiffre1g.
                                    chiffre2d = chiffred
                                    ' Exact alignment matters because the later neighbor and
                                    ' overlap scans compare coordinates with =, not with a window.
                                    triangle50_4.Top = ctrl.Top
                                    triangle50_4.Left = ctrl.Left + 30
                                    ' Disabling the piece puts it in the same state the scans use
                                    ' to recognize neighbors.
                                    triangle50_4.Enabled = False
                                    ' Setting the flag does not stop the scan. The remaining names
                                    ' are still tested against the new position, so a second match
                                    ' can overwrite chiffre2d or reject the drop.
                                    trg1 = 1
                                Else
                                    ' A rejection sends the piece back to triangle50_1's position.
                                    ' The piece has not been disabled yet, so it stays draggable,
                                    ' and no form or counter update follows.
                                    triangle50_4.Top = triangle50_1.Top
                                    triangle50_4.Left = triangle50_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second neighbor: a disabled odd-numbered triangle exactly 30 pixels to the right at the
        ' same Top. Its g key is used, and couleur 1 to 4 are accepted.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" 'enlever chiffre et _ à la fin des triangles
                                couleur_triangle()
                                If triangle50_4.Left + 30 = ctrl2.Left And triangle50_4.Top = ctrl2.Top Then
                                    ' Any couleur outside 1 to 4 undoes the snap. The piece
                                    ' returns home and must be re-enabled, because the first scan
                                    ' disabled it.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g" 'enlever chiffre et _ à la fin des triangles
                                        chiffrage()
                                        ' chiffre3g is paired with chiffre1d (2) in row 2 of the
                                        ' form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle50_4.Top = triangle50_1.Top
                                        triangle50_4.Left = triangle50_1.Left
                                        triangle50_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third neighbor: one exactly 53 pixels higher with the same Left, read through its b key,
        ' and only couleur 1 or 4 pass. For example, a snapped Top of 300 needs a disabled
        ' triangle at Top 247.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b" 'enlever chiffre et _ à la fin des triangles
                                couleur_triangle()
                                If triangle50_4.Top - 53 = ctrl3.Top And triangle50_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b" 'enlever chiffre et _ à la fin des triangles
                                        chiffrage()
                                        ' chiffre4b is paired with chiffre1h (5) in row 3.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' Failing here also drops the neighbors already accepted,
                                        ' since the form is never built.
                                        triangle50_4.Top = triangle50_1.Top
                                        triangle50_4.Left = triangle50_1.Left
                                        triangle50_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check over even-numbered names (suffixes 2, 4 and 6). A disabled one at exactly
        ' the same Top and Left means the spot is taken, so the drop is undone. triangle50_4
        ' carries suffix 4 and is excluded by name; otherwise, once disabled, it would always
        ' collide with itself.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle50_4.Top = ctrl4.Top And triangle50_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle50_4" Then
                                triangle50_4.Enabled = True
                                triangle50_4.Top = triangle50_1.Top
                                triangle50_4.Left = triangle50_1.Left
                                triangle50_4.Enabled = True
                                ' Leaving here also skips the exercise form and the counter.
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A kept first-attempt snap opens a new calculseul form and fills it row by row. Row 1
        ' (chiffre1, chiffre2, signe1) holds the first neighbor, row 2 the second and row 3 the
        ' neighbor above.
        If trg1 = 1 Then
            Dim calcultot1 As New calculseul
            calcultot1.Show()
            ' operation picks the sign: 1 gives "+", 2 "-", 3 "x" and 4 ":". Any other value
            ' leaves row 1's labels as the form sets them.
            If operation = 1 Then
                calcultot1.chiffre1.Text = chiffre2d
                calcultot1.chiffre2.Text = chiffre1g
                calcultot1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. With chiffre2d = 4 and chiffre1g =
                ' 6 the row reads 6 - 4, and with equal values chiffre1g goes first.
                If chiffre2d > chiffre1g Then
                    calcultot1.chiffre1.Text = chiffre2d
                    calcultot1.chiffre2.Text = chiffre1g
                Else
                    calcultot1.chiffre1.Text = chiffre1g
                    calcultot1.chiffre2.Text = chiffre2d
                End If
                calcultot1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with even odds. The result picks which factor is written first.
                mul = Int(2 * Rnd() + 1) 'pour que la multiplication soit toujours dans le bon sens
                If mul = 1 Then
                    calcultot1.chiffre1.Text = chiffre2d
                    calcultot1.chiffre2.Text = chiffre1g
                Else
                    calcultot1.chiffre1.Text = chiffre1g
                    calcultot1.chiffre2.Text = chiffre2d
                End If
                calcultot1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first. With chiffre2d = 2 and chiffre1g = 6
                ' the row reads 6 : 2.
                If chiffre2d > chiffre1g Then
                    calcultot1.chiffre1.Text = chiffre2d
                    calcultot1.chiffre2.Text = chiffre1g
                Else
                    calcultot1.chiffre1.Text = chiffre1g
                    calcultot1.chiffre2.Text = chiffre2d
                End If
                calcultot1.signe1.Text = ":"
            End If
            ' Row 2 is filled only when a second neighbor was found, using the same ordering rules
            ' and pairing with chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcultot1.chiffre3.Text = chiffre3g
                    calcultot1.chiffre4.Text = chiffre1d
                    calcultot1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcultot1.chiffre3.Text = chiffre3g
                        calcultot1.chiffre4.Text = chiffre1d
                    Else
                        calcultot1.chiffre3.Text = chiffre1d
                        calcultot1.chiffre4.Text = chiffre3g
                    End If
                    calcultot1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Randomize is called again, so each row's order is drawn on its own.
                    Randomize()
                    mul = Int(2 * Rnd() + 1) 'pour que la multiplication soit toujours dans le bon sens
                    If mul = 1 Then
                        calcultot1.chiffre3.Text = chiffre3g
                        calcultot1.chiffre4.Text = chiffre1d
                    Else
                        calcultot1.chiffre3.Text = chiffre1d
                        calcultot1.chiffre4.Text = chiffre3g
                    End If
                    calcultot1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcultot1.chiffre3.Text = chiffre3g
                        calcultot1.chiffre4.Text = chiffre1d
                    Else
                        calcultot1.chiffre3.Text = chiffre1d
                        calcultot1.chiffre4.Text = chiffre3g
                    End If
                    calcultot1.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when a neighbor above was found, pairing chiffre4b with
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcultot1.chiffre5.Text = chiffre4b
                    calcultot1.chiffre6.Text = chiffre1h
                    calcultot1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcultot1.chiffre5.Text = chiffre4b
                        calcultot1.chiffre6.Text = chiffre1h
                    Else
                        calcultot1.chiffre5.Text = chiffre1h
                        calcultot1.chiffre6.Text = chiffre4b
                    End If
                    calcultot1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1) 'pour que la multiplication soit toujours dans le bon sens
                    If mul = 1 Then
                        calcultot1.chiffre5.Text = chiffre4b
                        calcultot1.chiffre6.Text = chiffre1h
                    Else
                        calcultot1.chiffre5.Text = chiffre1h
                        calcultot1.chiffre6.Text = chiffre4b
                    End If
                    calcultot1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcultot1.chiffre5.Text = chiffre4b
                        calcultot1.chiffre6.Text = chiffre1h
                    Else
                        calcultot1.chiffre5.Text = chiffre1h
                        calcultot1.chiffre6.Text = chiffre4b
                    End If
                    calcultot1.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbor shows "/" in every box, and its answer box is disabled so
            ' nothing can be typed there.
            If trd1 = 0 Then
                calcultot1.chiffre3.Text = "/"
                calcultot1.chiffre4.Text = "/"
                calcultot1.resultat2.Text = "/"
                calcultot1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcultot1.chiffre5.Text = "/"
                calcultot1.chiffre6.Text = "/"
                calcultot1.resultat3.Text = "/"
                calcultot1.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing, so row 1 becomes
            ' the whole exercise.
            If trd1 = 0 And trh1 = 0 Then
                calcultot1.total.Text = "/"
                calcultot1.total.Enabled = False
            End If
            ' With chiffremultiple = 1 each shown value gets a multiplier label; for example,
            ' nombrechiffre 10 gives "10 x". Labels for rows 2 and 3 are set only when those rows
            ' are used.
            If chiffremultiple = 1 Then
                calcultot1.m1.Text = nombrechiffre & " x"
                calcultot1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcultot1.m3.Text = nombrechiffre & " x"
                    calcultot1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcultot1.m5.Text = nombrechiffre & " x"
                    calcultot1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second attempt, tried only when the first did not snap. The piece is tested against the
        ' spot 30 pixels left of each neighbor, using the neighbor's g key and accepting couleur 1
        ' to 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle50_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" 'enlever chiffre et _ à la fin des triangles
                                couleur_triangle()
                                ' Window example: a neighbor at Left 100, Top 200 puts the target
                                ' at Left 70. A drop at Left 62 gives -8 and snaps to Left 70, Top
                                ' 200.
                                If triangle50_4.Top - ctrl.Top <= 10 And triangle50_4.Top - ctrl.Top >= -10 And triangle50_4.Left - (ctrl.Left - 30) <= 10 And triangle50_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g" 'enlever chiffre et _ à la fin des triangles
                                        chiffrage()
                                        ' chiffre2g is read from chiffreg after chiffrage. Because
                                        ' this neighbor is on the right, row 1 pairs it with
                                        ' chiffre1d (2).
                                        chiffre2g = chiffreg
                                        triangle50_4.Top = ctrl.Top
                                        triangle50_4.Left = ctrl.Left - 30
                                        triangle50_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' The piece was not disabled before this rejection, so it
                                        ' stays draggable.
                                        triangle50_4.Top = triangle50_1.Top
                                        triangle50_4.Left = triangle50_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Second neighbor on the other side: exactly 30 pixels to the left, d key, couleur 3
            ' or 4 only. Its value goes into chiffre3d and is paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'enlever chiffre et _ à la fin des triangles
                                    couleur_triangle()
                                    If triangle50_4.Left - 30 = ctrl2.Left And triangle50_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" 'enlever chiffre et _ à la fin des triangles
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle50_4.Top = triangle50_1.Top
                                            triangle50_4.Left = triangle50_1.Left
                                            triangle50_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The neighbor above follows the same rule as in the first attempt: 53 pixels up with
            ' the same Left, b key, couleur 1 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b" 'enlever chiffre et _ à la fin des triangles
                                    couleur_triangle()
                                    If triangle50_4.Top - 53 = ctrl3.Top And triangle50_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b" 'enlever chiffre et _ à la fin des triangles
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle50_4.Top = triangle50_1.Top
                                            triangle50_4.Left = triangle50_1.Left
                                            triangle50_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap test is repeated because this attempt may have moved the piece to a new
            ' spot.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle50_4.Top = ctrl4.Top And triangle50_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle50_4" Then
                                    triangle50_4.Enabled = True
                                    triangle50_4.Top = triangle50_1.Top
                                    triangle50_4.Left = triangle50_1.Left
                                    triangle50_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The layout matches the first attempt, but row 1 pairs chiffre2g with chiffre1d and
            ' row 2 pairs chiffre3d with chiffre1g.
            If trg2 = 1 Then
                Dim calcultot2 As New calculseul
                calcultot2.Show()
                If operation = 1 Then
                    calcultot2.chiffre1.Text = chiffre2g
                    calcultot2.chiffre2.Text = chiffre1d
                    calcultot2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' As before, the larger value is written first for subtraction, and equal
                    ' values put chiffre1d first.
                    If chiffre2g > chiffre1d Then
                        calcultot2.chiffre1.Text = chiffre2g
                        calcultot2.chiffre2.Text = chiffre1d
                    Else
                        calcultot2.chiffre1.Text = chiffre1d
                        calcultot2.chiffre2.Text = chiffre2g
                    End If
                    calcultot2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1) 'pour que la multiplication soit toujours dans le bon sens
                    If mul = 1 Then
                        calcultot2.chiffre1.Text = chiffre2g
                        calcultot2.chiffre2.Text = chiffre1d
                    Else
                        calcultot2.chiffre1.Text = chiffre1d
                        calcultot2.chiffre2.Text = chiffre2g
                    End If
                    calcultot2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcultot2.chiffre1.Text = chiffre2g
                        calcultot2.chiffre2.Text = chiffre1d
                    Else
                        calcultot2.chiffre1.Text = chiffre1d
                        calcultot2.chiffre2.Text = chiffre2g
                    End If
                    calcultot2.signe1.Text = ":"
                End If
                ' Row 2 is built only if a neighbor was found 30 pixels to the left.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcultot2.chiffre3.Text = chiffre3d
                        calcultot2.chiffre4.Text = chiffre1g
                        calcultot2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcultot2.chiffre3.Text = chiffre3d
                            calcultot2.chiffre4.Text = chiffre1g
                        Else
                            calcultot2.chiffre3.Text = chiffre1g
                            calcultot2.chiffre4.Text = chiffre3d
                        End If
                        calcultot2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1) 'pour que la multiplication soit toujours dans le bon sens
                        If mul = 1 Then
                            calcultot2.chiffre3.Text = chiffre3d
                            calcultot2.chiffre4.Text = chiffre1g
                        Else
                            calcultot2.chiffre3.Text = chiffre1g
                            calcultot2.chiffre4.Text = chiffre3d
                        End If
                        calcultot2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcultot2.chiffre3.Text = chiffre3d
                            calcultot2.chiffre4.Text = chiffre1g
                        Else
                            calcultot2.chiffre3.Text = chiffre1g
                            calcultot2.chiffre4.Text = chiffre3d
                        End If
                        calcultot2.signe2.Text = ":"
                    End If
                End If
                ' chiffre4b is shared with the first attempt, but only the attempt that set its
                ' own trh flag reads it here.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcultot2.chiffre5.Text = chiffre4b
                        calcultot2.chiffre6.Text = chiffre1h
                        calcultot2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcultot2.chiffre5.Text = chiffre4b
                            calcultot2.chiffre6.Text = chiffre1h
                        Else
                            calcultot2.chiffre5.Text = chiffre1h
                            calcultot2.chiffre6.Text = chiffre4b
                        End If
                        calcultot2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1) 'pour que la multiplication soit toujours dans le bon sens
                        If mul = 1 Then
                            calcultot2.chiffre5.Text = chiffre4b
                            calcultot2.chiffre6.Text = chiffre1h
                        Else
                            calcultot2.chiffre5.Text = chiffre1h
                            calcultot2.chiffre6.Text = chiffre4b
                        End If
                        calcultot2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcultot2.chiffre5.Text = chiffre4b
                            calcultot2.chiffre6.Text = chiffre1h
                        Else
                            calcultot2.chiffre5.Text = chiffre1h
                            calcultot2.chiffre6.Text = chiffre4b
                        End If
                        calcultot2.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked and disabled as in the first attempt.
                If trd2 = 0 Then
                    calcultot2.chiffre3.Text = "/"
                    calcultot2.chiffre4.Text = "/"
                    calcultot2.resultat2.Text = "/"
                    calcultot2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcultot2.chiffre5.Text = "/"
                    calcultot2.chiffre6.Text = "/"
                    calcultot2.resultat3.Text = "/"
                    calcultot2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcultot2.total.Text = "/"
                    calcultot2.total.Enabled = False
                End If
                ' The multiplier labels follow the same rule: rows 2 and 3 get them only when
                ' those rows were filled.
                If chiffremultiple = 1 Then
                    calcultot2.m1.Text = nombrechiffre & " x"
                    calcultot2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcultot2.m3.Text = nombrechiffre & " x"
                        calcultot2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcultot2.m5.Text = nombrechiffre & " x"
                        calcultot2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third attempt, tried only when neither side snap worked. The piece is tested against the
        ' spot 53 pixels below each neighbor, using the neighbor's b key with couleur 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle50_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b" 'enlever chiffre et _ à la fin des triangles
                                couleur_triangle()
                                ' Example: with a neighbor at Top 200, Left 100, a drop at Top
                                ' 260, Left 95 gives 260 - 200 - 53 = 7 and -5. Both are inside
                                ' the window, so the piece snaps to Top 253, Left 100.
                                If triangle50_4.Top - ctrl.Top - 53 <= 10 And triangle50_4.Top - ctrl.Top - 53 >= -10 And triangle50_4.Left - ctrl.Left <= 10 And triangle50_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b" 'enlever chiffre et _ à la fin des triangles
                                        chiffrage()
                                        ' chiffre2b is paired with chiffre1h (5) in row 1, since
                                        ' this neighbor is above the piece.
                                        chiffre2b = chiffreb
                                        triangle50_4.Top = ctrl.Top + 53
                                        triangle50_4.Left = ctrl.Left
                                        triangle50_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle50_4.Top = triangle50_1.Top
                                        triangle50_4.Left = triangle50_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Neighbor 30 pixels to the left: d key, couleur 3 or 4. Its value is stored in
            ' chiffre3d, as in the second attempt.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'enlever chiffre et _ à la fin des triangles
                                    couleur_triangle()
                                    If triangle50_4.Left - 30 = ctrl2.Left And triangle50_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" 'enlever chiffre et _ à la fin des triangles
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle50_4.Top = triangle50_1.Top
                                            triangle50_4.Left = triangle50_1.Left
                                            triangle50_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Neighbor 30 pixels to the right: g key, couleur 1 to 4. Its value is stored in
            ' chiffre4g, and trh3 marks it, so it fills row 3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g" 'enlever chiffre et _ à la fin des triangles
                                    couleur_triangle()
                                    If triangle50_4.Left + 30 = ctrl3.Left And triangle50_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g" 'enlever chiffre et _ à la fin des triangles
                                            chiffrage()
                                            ' chiffre4g is paired with chiffre1d (2) in row 3.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle50_4.Top = triangle50_1.Top
                                            triangle50_4.Left = triangle50_1.Left
                                            triangle50_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap test after the downward snap. An even-numbered piece already at this
            ' exact spot undoes it.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle50_4.Top = ctrl4.Top And triangle50_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle50_4" Then
                                    triangle50_4.Enabled = True
                                    triangle50_4.Top = triangle50_1.Top
                                    triangle50_4.Left = triangle50_1.Left
                                    triangle50_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d with chiffre1g and row 3
            ' pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcultot3 As New calculseul
                calcultot3.Show()
                ' Operation codes and ordering rules are the same as in the other two attempts.
                If operation = 1 Then
                    calcultot3.chiffre1.Text = chiffre2b
                    calcultot3.chiffre2.Text = chiffre1h
                    calcultot3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcultot3.chiffre1.Text = chiffre2b
                        calcultot3.chiffre2.Text = chiffre1h
                    Else
                        calcultot3.chiffre1.Text = chiffre1h
                        calcultot3.chiffre2.Text = chiffre2b
                    End If
                    calcultot3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1) 'pour que la multiplication soit toujours dans le bon sens
                    If mul = 1 Then
                        calcultot3.chiffre1.Text = chiffre2b
                        calcultot3.chiffre2.Text = chiffre1h
                    Else
                        calcultot3.chiffre1.Text = chiffre1h
                        calcultot3.chiffre2.Text = chiffre2b
                    End If
                    calcultot3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcultot3.chiffre1.Text = chiffre2b
                        calcultot3.chiffre2.Text = chiffre1h
                    Else
                        calcultot3.chiffre1.Text = chiffre1h
                        calcultot3.chiffre2.Text = chiffre2b
                    End If
                    calcultot3.signe1.Text = ":"
                End If
                ' Row 2 is built only if a neighbor was found 30 pixels to the left.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcultot3.chiffre3.Text = chiffre3d
                        calcultot3.chiffre4.Text = chiffre1g
                        calcultot3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcultot3.chiffre3.Text = chiffre3d
                            calcultot3.chiffre4.Text = chiffre1g
                        Else
                            calcultot3.chiffre3.Text = chiffre1g
                            calcultot3.chiffre4.Text = chiffre3d
                        End If
                        calcultot3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1) 'pour que la multiplication soit toujours dans le bon sens
                        If mul = 1 Then
                            calcultot3.chiffre3.Text = chiffre3d
                            calcultot3.chiffre4.Text = chiffre1g
                        Else
                            calcultot3.chiffre3.Text = chiffre1g
                            calcultot3.chiffre4.Text = chiffre3d
                        End If
                        calcultot3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcultot3.chiffre3.Text = chiffre3d
                            calcultot3.chiffre4.Text = chiffre1g
                        Else
                            calcultot3.chiffre3.Text = chiffre1g
                            calcultot3.chiffre4.Text = chiffre3d
                        End If
                        calcultot3.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is built only if a neighbor was found 30 pixels to the right.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcultot3.chiffre5.Text = chiffre4g
                        calcultot3.chiffre6.Text = chiffre1d
                        calcultot3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcultot3.chiffre5.Text = chiffre4g
                            calcultot3.chiffre6.Text = chiffre1d
                        Else
                            calcultot3.chiffre5.Text = chiffre1d
                            calcultot3.chiffre6.Text = chiffre4g
                        End If
                        calcultot3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1) 'pour que la multiplication soit toujours dans le bon sens
                        If mul = 1 Then
                            calcultot3.chiffre5.Text = chiffre4g
                            calcultot3.chiffre6.Text = chiffre1d
                        Else
                            calcultot3.chiffre5.Text = chiffre1d
                            calcultot3.chiffre6.Text = chiffre4g
                        End If
                        calcultot3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcultot3.chiffre5.Text = chiffre4g
                            calcultot3.chiffre6.Text = chiffre1d
                        Else
                            calcultot3.chiffre5.Text = chiffre1d
                            calcultot3.chiffre6.Text = chiffre4g
                        End If
                        calcultot3.signe3.Text = ":"
                    End If
                End If
                ' A row with no neighbor is blanked with "/" and its answer box disabled.
                If trd3 = 0 Then
                    calcultot3.chiffre3.Text = "/"
                    calcultot3.chiffre4.Text = "/"
                    calcultot3.resultat2.Text = "/"
                    calcultot3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcultot3.chiffre5.Text = "/"
                    calcultot3.chiffre6.Text = "/"
                    calcultot3.resultat3.Text = "/"
                    calcultot3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcultot3.total.Text = "/"
                    calcultot3.total.Enabled = False
                End If
                ' The multiplier labels follow the same rule as in the other attempts.
                If chiffremultiple = 1 Then
                    calcultot3.m1.Text = nombrechiffre & " x"
                    calcultot3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcultot3.m3.Text = nombrechiffre & " x"
                        calcultot3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcultot3.m5.Text = nombrechiffre & " x"
                        calcultot3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No attempt snapped, which includes every drop too low on the board. The piece goes back
        ' to triangle50_1's position and, never having been disabled, stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle50_4.Top = triangle50_1.Top
            triangle50_4.Left = triangle50_1.Left
        End If
        ' Only a kept snap is counted, because every rejection path has already left through Exit
        ' Sub.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            ' compteurtriangle is converted implicitly to text for the compteur label.
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
