' Handles a mouse release on triangle40_6 inside Panel1. It tries to snap the piece against an
' already placed (disabled) odd-numbered triangle, checks the colour of the touching edge, and
' otherwise moves it back onto triangle40_1's position. Three attachment cases are tried in order:
' 30 pixels right of a neighbour, 30 pixels left of one, then 53 pixels below one, each running
' only if the earlier ones snapped nothing. After a snap, neighbours at exact offsets add up to
' two more edge pairs, and a disabled even-numbered piece on the same spot cancels the drop. A new
' calculseul form shows one arithmetic line per edge pair, and compteurtriangle is incremented.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' The shared helpers are driven through fields: couleur1 or chiffre is set first, then
    ''' couleur_triangle or chiffrage is called, then couleur or chiffred, chiffreg or chiffreb is
    ''' read back, so that order must be kept everywhere below.
    ''' </summary>
    Private Sub triangle40_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle40_6.MouseUpEvent
        ' The right button only hides triangle40_6 and brings triangle40_1 forward. The placement
        ' checks below do not run for triangle40_6 on the same release.
        If e.button = 2 Then
            triangle40_6.Visible = False
            triangle40_1.Visible = True
            triangle40_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A release with any button other than 1 or 2
        ' still runs every placement check but leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The trg, trd and trh flags are not declared in this handler, so they are cleared on each
        ' release; otherwise flags from an earlier drop would open the follow-up checks and form
        ' rows of this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are triangle40_6's own edge values. Each neighbour edge found below is paired with
        ' one of them in the calculseul lines, for example a neighbour's d edge with chiffre1g = 8
        ' and a b edge with chiffre1h = 7.
        chiffre1g = 8
        chiffre1d = 8
        chiffre1h = 7
        ' Case 1. The two loops build the names triangle1_1 to triangle61_5 with odd second
        ' indexes only (1, 3, 5), so 183 names in all, and every name is compared against each
        ' control in Panel1.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    ' Only disabled controls count as placed neighbours. This handler marks
                    ' triangle40_6 the same way when it snaps, by setting Enabled to False.
                    If ctrl.Name = triangle Then
                        ' The piece must sit higher than socle1's top by more than triangle1_1's
                        ' height. A drop on or near socle1 never snaps here and ends up on
                        ' triangle40_1's position at the end of the handler.
                        If ctrl.Enabled = False And triangle40_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' triangle12_3 gives 12_3 and couleur1 becomes coul12_3d. The name of
                            ' the colour field for that neighbour's d edge is built the same way.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Both offsets must lie within 10 pixels of the neighbour's Left + 30
                            ' and its Top. For example, a neighbour at Left 100, Top 200 and a
                            ' piece dropped at Left 137, Top 195 give 137 - 130 = 7 and 195 - 200
                            ' = -5, so the piece snaps to Left 130, Top 200.
                            If triangle40_6.Top - ctrl.Top <= 10 And triangle40_6.Top - ctrl.Top >= -10 And triangle40_6.Left - (ctrl.Left + 30) <= 10 And triangle40_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 1 or 4 accepts a d edge. Any other value rejects
                                ' the whole drop, even though the position matched.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffred is read right after chiffrage, which was called
                                    ' with chiffre naming this neighbour's d edge. The value is
                                    ' kept in chiffre2d for the first calculseul line.
                                    chiffre2d = chiffred
                                    triangle40_6.Top = ctrl.Top
                                    triangle40_6.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, the same state the
                                    ' scans use to recognise neighbours. The scan keeps running,
                                    ' so a later control also within tolerance would snap it again
                                    ' and overwrite chiffre2d.
                                    triangle40_6.Enabled = False
                                    ' trg1 opens the two follow-up neighbour checks and the
                                    ' calculseul form. It also blocks cases 2 and 3.
                                    trg1 = 1
                                Else
                                    ' A wrong colour sends the piece back onto triangle40_1's
                                    ' position. Exit Sub skips the form and the counter.
                                    triangle40_6.Top = triangle40_1.Top
                                    triangle40_6.Left = triangle40_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the piece now snapped, a second neighbour must sit exactly 30 pixels to its right
        ' at the same Top. Exact equality works because the snap set Left and Top to grid values;
        ' for a piece at Left 130, Top 200, that is a disabled odd control at Left 160, Top 200.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The edge looked up here is the neighbour's g edge, and it is
                                ' accepted for couleur 2 or 4.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle40_6.Left + 30 = ctrl2.Left And triangle40_6.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the second calculseul line and is
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This rejection also re-enables the piece, which undoes
                                        ' the Enabled = False set by the snap, and leaves before
                                        ' the form opens.
                                        triangle40_6.Top = triangle40_1.Top
                                        triangle40_6.Left = triangle40_1.Left
                                        triangle40_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The third neighbour must sit exactly 53 pixels above at the same Left; for a piece at
        ' Top 200 that is Top 147. Its b edge is accepted for couleur 3 or 4, and its value goes
        ' to chiffre4b, paired with chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle40_6.Top - 53 = ctrl3.Top And triangle40_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle40_6.Top = triangle40_1.Top
                                        triangle40_6.Left = triangle40_1.Left
                                        triangle40_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The overlap test scans the even-numbered names triangle1_2 to triangle61_6 and skips
        ' triangle40_6 itself. A disabled even piece at exactly the same Top and Left means the
        ' spot is taken, so the piece goes back and is re-enabled. The test runs before the form,
        ' so a cancelled drop shows nothing and does not count.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle40_6.Top = ctrl4.Top And triangle40_6.Left = ctrl4.Left And ctrl4.Name <> "triangle40_6" Then
                                triangle40_6.Enabled = True
                                triangle40_6.Top = triangle40_1.Top
                                triangle40_6.Left = triangle40_1.Left
                                triangle40_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Each successful snap creates and shows a new calculseul window. Show does not wait, so
        ' the labels are filled after the window is already visible.
        If trg1 = 1 Then
            Dim calculseul As New calculseul
            calculseul.Show()
            ' operation chooses the sign and the order of each pair. For addition the neighbour's
            ' value is always written first.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first, so the shown difference is not
                ' negative. For example, chiffre2d = 5 against chiffre1g = 8 fails 5 > 8, and the
                ' line reads 8 - 5. Equal values take the Else branch, which shows the same
                ' numbers.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer. Because Rnd returns a value from 0 up to but
                ' not including 1, Int(2 * Rnd() + 1) is either 1 or 2, which picks either order
                ' of the two factors.
                Randomize()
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
                ' Division uses the same larger-first rule as subtraction, so the dividend is
                ' never smaller than the divisor.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g

                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If
            ' The second line (chiffre3, chiffre4, signe2) is filled only when the neighbour 30
            ' pixels to the right was found. It uses the same per-operation rules as the first
            ' line.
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
            ' The third line (chiffre5, chiffre6, signe3) comes from the neighbour 53 pixels above
            ' and pairs chiffre4b with chiffre1h.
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
            ' Lines without a neighbour show "/" in every box, and their result box is disabled so
            ' that nothing can be entered there.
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
            ' When only the first line exists, the total box gets "/" and is disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If
            ' With chiffremultiple = 1, each number that is shown gets a prefix label of
            ' nombrechiffre followed by " x"; for example, nombrechiffre 3 gives "3 x". Unused
            ' lines keep their m labels untouched.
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
        ' Case 2 runs only if case 1 snapped nothing. The target is 30 pixels left of a
        ' neighbour's Left, and that neighbour's g edge is tested for couleur 2 or 4. For example,
        ' a neighbour at Left 100 gives a target of 70, and a drop at Left 78 is 8 pixels off, so
        ' it snaps.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle40_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle40_6.Top - ctrl.Top <= 10 And triangle40_6.Top - ctrl.Top >= -10 And triangle40_6.Left - (ctrl.Left - 30) <= 10 And triangle40_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle40_6.Top = ctrl.Top
                                        triangle40_6.Left = ctrl.Left - 30
                                        triangle40_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this case, which records that the
                                        ' snap was made to the left of the neighbour.
                                        gauche = 1
                                    Else
                                        triangle40_6.Top = triangle40_1.Top
                                        triangle40_6.Left = triangle40_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The follow-up neighbour here sits exactly 30 pixels to the left of the piece. Its d
            ' edge (couleur 1 or 4) gives chiffre3d, which is paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle40_6.Left - 30 = ctrl2.Left And triangle40_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle40_6.Top = triangle40_1.Top
                                            triangle40_6.Left = triangle40_1.Left
                                            triangle40_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The check of the neighbour above is the same as in case 1: exactly 53 pixels up at
            ' the same Left, b edge couleur 3 or 4, and the value goes to chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle40_6.Top - 53 = ctrl3.Top And triangle40_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle40_6.Top = triangle40_1.Top
                                            triangle40_6.Left = triangle40_1.Left
                                            triangle40_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same occupied-spot test runs again, because this case places the piece at a
            ' different position than case 1.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle40_6.Top = ctrl4.Top And triangle40_6.Left = ctrl4.Left And ctrl4.Name <> "triangle40_6" Then
                                    triangle40_6.Enabled = True
                                    triangle40_6.Top = triangle40_1.Top
                                    triangle40_6.Left = triangle40_1.Left
                                    triangle40_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The first line now pairs the neighbour's g value chiffre2g with the piece's
            ' chiffre1d, with the same ordering rules per operation.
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
                ' The second line pairs chiffre3d from the left neighbour with chiffre1g.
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
                ' The third line pairs chiffre4b from the neighbour above with chiffre1h, as in
                ' case 1.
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
                ' Lines with no neighbour again get "/" in every box and a disabled result box.
                ' The total is disabled when both extra lines are missing.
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
                ' The nombrechiffre prefixes follow the same rule as in case 1, using this case's
                ' trd2 and trh2 flags.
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
        ' Case 3 runs only if neither side snap happened. The piece must be about 53 pixels below
        ' a neighbour, and it is snapped to that neighbour's Top + 53 at the same Left. For
        ' example, a neighbour at Top 147 and a piece at Top 205 give 205 - 147 - 53 = 5, which is
        ' within 10.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle40_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                If triangle40_6.Top - ctrl.Top - 53 <= 10 And triangle40_6.Top - ctrl.Top - 53 >= -10 And triangle40_6.Left - ctrl.Left <= 10 And triangle40_6.Left - ctrl.Left >= -10 Then
                                    ' The upper neighbour's b edge must have couleur 3 or 4. Its
                                    ' value chiffre2b is paired with chiffre1h on the first line.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle40_6.Top = ctrl.Top + 53
                                        triangle40_6.Left = ctrl.Left
                                        triangle40_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle40_6.Top = triangle40_1.Top
                                        triangle40_6.Left = triangle40_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After this snap, a neighbour exactly 30 pixels to the left provides a d edge
            ' (couleur 1 or 4). Its value goes to chiffre3d, paired with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle40_6.Left - 30 = ctrl2.Left And triangle40_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle40_6.Top = triangle40_1.Top
                                            triangle40_6.Left = triangle40_1.Left
                                            triangle40_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A neighbour exactly 30 pixels to the right provides a g edge (couleur 2 or 4). Its
            ' value goes to chiffre4g, which here fills the third line paired with chiffre1d, not
            ' chiffre4b as in the other two cases.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle40_6.Left + 30 = ctrl3.Left And triangle40_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle40_6.Top = triangle40_1.Top
                                            triangle40_6.Left = triangle40_1.Left
                                            triangle40_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The occupied-spot test runs again for the position set by case 3.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle40_6.Top = ctrl4.Top And triangle40_6.Left = ctrl4.Left And ctrl4.Name <> "triangle40_6" Then
                                    triangle40_6.Enabled = True
                                    triangle40_6.Top = triangle40_1.Top
                                    triangle40_6.Left = triangle40_1.Left
                                    triangle40_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form lines for case 3 are: chiffre2b with chiffre1h, then chiffre3d with
            ' chiffre1g, then chiffre4g with chiffre1d. Each follows the same ordering rules per
            ' operation.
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
                ' Missing lines and the total are shown as "/" and disabled, exactly as in the
                ' other cases.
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
                If trd3 = 0 And trh3 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If
                ' The nombrechiffre prefixes are applied for the lines that exist in case 3.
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
        ' If no case snapped, the piece returns to triangle40_1's position. Its Enabled state is
        ' not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle40_6.Top = triangle40_1.Top
            triangle40_6.Left = triangle40_1.Left
        End If
        ' The counter moves only when a snap survived every colour and overlap check, because
        ' every rejection leaves through Exit Sub before this point. compteur shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
