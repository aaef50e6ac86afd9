' Handles the release of the mouse on one draggable triangle piece, triangle44_2, over a board of
' triangle controls in Panel1. A right-button release swaps it for triangle44_3. Any other release
' tries three placements in order: just right of a placed piece, just left of one, or just below
' one, each within 10 pixels. After a snap, exact neighbours on the piece's other sides are
' checked with couleur_triangle. Any rejected couleur or overlap sends the piece back to
' triangle44_1's position. An accepted placement opens a calculseul window whose rows pair
' neighbour values from chiffrage with the piece's own fixed values, and the placed-piece counter
' goes up.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every release of a mouse button over triangle44_2. The three placement attempts are
    ''' chained so that each later one runs only when the earlier ones did not snap, so at most one
    ''' calculseul window opens per release. Every rejection returns the piece to triangle44_1's Top
    ''' and Left and leaves the handler at once, skipping the counter update at the end.
    ''' </summary>
    Private Sub triangle44_2_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle44_2.MouseUpEvent

        ' The right button swaps which of the two pieces is visible and brings triangle44_3 to the
        ' front. Nothing is placed, scanned or counted in that case.
        If e.button = 2 Then
            triangle44_2.Visible = False
            triangle44_3.Visible = True
            triangle44_3.BringToFront()
            Exit Sub
        End If

        ' Only button 1 ends the drag. The placement code below runs for any button but the right
        ' one.
        If e.button = 1 Then _mouseDown = False

        ' Each attempt has its own window variable, but only one of them is ever created per call.
        ' Each window is shown before its fields are filled in.
        Dim calcul As calculseul
        Dim calcul2 As calculseul
        Dim calcul3 As calculseul

        ' trg1, trg2 and trg3 record which placement attempt snapped. The trd and trh flags with
        ' the same number record whether rows 2 and 3 of that attempt's window get filled. All
        ' nine are cleared on every release, so a previous drop cannot open rows or raise the
        ' counter.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are triangle44_2's own fixed values. They are set before any pairing reads them,
        ' and each neighbour value found below is paired with one of them in a calculseul row, for
        ' example chiffre2d with chiffre1g in the first attempt.
        chiffre1g = 6
        chiffre1d = 3
        chiffre1h = 2

        ' First attempt: find a placed piece that this one can sit just to the right of. The names
        ' triangle1_1 through triangle61_5, with odd suffixes 1, 3 and 5 only, are built and
        ' matched against every control in Panel1, which scans the panel 183 times. triangle44_2
        ' has an even suffix, so it is never its own candidate here.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed, which is the same state a snap
                        ' gives this piece below. The drop must also be above socle1.Top minus
                        ' triangle1_1's height; a release at or below that line is never snapped
                        ' by this attempt.
                        If ctrl.Enabled = False And triangle44_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives coul12_3d. couleur_triangle is called with that
                            ' name in couleur1, and couleur is tested after it returns.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The snap window is 10 pixels either way on both axes, around the
                            ' spot 30 pixels right of the candidate at the same Top. Example: a
                            ' candidate at Left 100, Top 200 and a drop at Left 136, Top 195 give
                            ' differences 6 and -5, so the piece snaps to Left 130, Top 200.
                            If triangle44_2.Top - ctrl.Top <= 10 And triangle44_2.Top - ctrl.Top >= -10 And triangle44_2.Left - (ctrl.Left + 30) <= 10 And triangle44_2.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only couleur 1 or 4 on the candidate's d side accepts this
                                ' placement. Any other value sends the piece back without opening
                                ' a window.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage is called with the same d-side name in chiffre,
                                    ' and its chiffred result is copied into chiffre2d for row 1
                                    ' of the window.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping to exact coordinates matters because the neighbour
                                    ' and overlap checks below compare positions with strict
                                    ' equality. Disabling the piece gives it the same placed state
                                    ' that all the scans test for.
                                    triangle44_2.Top = ctrl.Top
                                    triangle44_2.Left = ctrl.Left + 30
                                    triangle44_2.Enabled = False
                                    ' trg1 stays 1 for the rest of the handler and gates the
                                    ' neighbour scans, the window and the counter. The loop still
                                    ' runs through the remaining candidates after a snap.
                                    trg1 = 1

                                Else

                                    ' On rejection, flags stay clear and the counter is not
                                    ' touched.
                                    triangle44_2.Top = triangle44_1.Top
                                    triangle44_2.Left = triangle44_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second neighbour of the first attempt: a placed piece exactly 30 pixels to the right at
        ' the same Top, read on its g side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                ' The piece has already snapped, so no tolerance is used here. A
                                ' candidate off by even one pixel is ignored rather than rejected.
                                If triangle44_2.Left + 30 = ctrl2.Left And triangle44_2.Top = ctrl2.Top Then

                                    ' couleur 2 or 4 on the g side is accepted, and chiffreg
                                    ' becomes chiffre3g for row 2.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else

                                        ' A mismatch undoes the snap, including re-enabling the
                                        ' piece that the first loop disabled, so it can be dragged
                                        ' again.
                                        triangle44_2.Top = triangle44_1.Top
                                        triangle44_2.Left = triangle44_1.Left
                                        triangle44_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third neighbour of the first attempt: a placed piece exactly 53 pixels higher at the
        ' same Left, read on its b side.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()

                                If triangle44_2.Top - 53 = ctrl3.Top And triangle44_2.Left = ctrl3.Left Then

                                    ' Every couleur from 1 to 4 is accepted, so only a value
                                    ' outside that range rejects the drop. The b-side value
                                    ' becomes chiffre4b for row 3.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle44_2.Top = triangle44_1.Top
                                        triangle44_2.Left = triangle44_1.Left
                                        triangle44_2.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check: any placed piece with an even suffix (2, 4 or 6) at exactly this Top and
        ' Left sends the piece back. It runs even when nothing snapped, and a hit there exits
        ' before the other two attempts are tried.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' triangle44_2 is excluded by name because it matches this pattern and
                            ' is itself disabled after a snap, so it would always overlap itself.
                            If triangle44_2.Top = ctrl4.Top And triangle44_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle44_2" Then
                                triangle44_2.Enabled = True
                                triangle44_2.Top = triangle44_1.Top
                                triangle44_2.Left = triangle44_1.Left
                                triangle44_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Window for the first attempt. Row 1 (chiffre1, signe1, chiffre2) always pairs chiffre2d
        ' with chiffre1g. Rows 2 and 3 are filled only when trd1 or trh1 was set.
        If trg1 = 1 Then
            calcul = New calculseul
            calcul.Show()

            'A + B
            If operation = 1 Then
                ' Addition keeps the neighbour value first and does not reorder the operands.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

                'A - B
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first, so the difference is not negative.
                ' On a tie the Else branch puts chiffre1g first. Example: chiffre2d 4 and
                ' chiffre1g 6 give 6 - 4.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "-"

                'A x B
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer, and Rnd returns a value in [0, 1). So
                ' Int(2 * Rnd() + 1) is 1 or 2 with even odds, and it decides which operand is
                ' shown first. The order does not change the product.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "x"

                'A : B
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = ":"
            End If

            ' Row 2 pairs the right-hand neighbour's chiffre3g with chiffre1d, using the same
            ' per-operation ordering as row 1.
            If trd1 = 1 Then
                'A + B
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"

                    'A - B
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If

                    calcul.signe2.Text = "-"

                    'A x B
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If

                    calcul.signe2.Text = "x"

                    'A : B
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If

                    calcul.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs chiffre4b, taken from the piece 53 pixels higher, with chiffre1h.
            If trh1 = 1 Then
                'A + B
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"

                    'A - B
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If

                    calcul.signe3.Text = "-"

                    'A x B
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If

                    calcul.signe3.Text = "x"

                    'A : B
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If

                    calcul.signe3.Text = ":"
                End If
            End If

            ' A row without a matched neighbour shows / in both operands and in its result box,
            ' and that result box is disabled.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If

            ' When only row 1 is filled, the total box also shows / and is disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row's two m labels get nombrechiffre followed
            ' by " x". Rows left at / keep their m labels as they were.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Second attempt, tried only if the first did not snap. The piece is placed 30 pixels left
        ' of a placed candidate and matched against that candidate's g side, with the same
        ' 10-pixel window and the same height limit.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle44_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: a candidate at Left 100, Top 200 and a drop at Left 62,
                                ' Top 208 give 62 - 70 = -8 and 8, so the piece snaps to Left 70,
                                ' Top 200.
                                If triangle44_2.Top - ctrl.Top <= 10 And triangle44_2.Top - ctrl.Top >= -10 And triangle44_2.Left - (ctrl.Left - 30) <= 10 And triangle44_2.Left - (ctrl.Left - 30) >= -10 Then

                                    ' couleur 2 or 4 on the g side accepts, and chiffreg becomes
                                    ' chiffre2g for row 1. Any other value sends the piece back
                                    ' with no window.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle44_2.Top = ctrl.Top
                                        triangle44_2.Left = ctrl.Left - 30
                                        triangle44_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt and is never cleared
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        triangle44_2.Top = triangle44_1.Top
                                        triangle44_2.Left = triangle44_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The second neighbour here is exactly 30 pixels to the left at the same Top, read on
            ' its d side.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle44_2.Left - 30 = ctrl2.Left And triangle44_2.Top = ctrl2.Top Then

                                        ' couleur 1 or 4 is accepted, and chiffred becomes
                                        ' chiffre3d for row 2. A mismatch re-enables the piece and
                                        ' sends it back.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle44_2.Top = triangle44_1.Top
                                            triangle44_2.Left = triangle44_1.Left
                                            triangle44_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The third neighbour is 53 pixels higher at the same Left, as in the first attempt,
            ' and it reuses chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle44_2.Top - 53 = ctrl3.Top And triangle44_2.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle44_2.Top = triangle44_1.Top
                                            triangle44_2.Left = triangle44_1.Left
                                            triangle44_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap check as after the first attempt. A hit here exits before the third
            ' attempt.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle44_2.Top = ctrl4.Top And triangle44_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle44_2" Then
                                    triangle44_2.Enabled = True
                                    triangle44_2.Top = triangle44_1.Top
                                    triangle44_2.Left = triangle44_1.Left
                                    triangle44_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Window for the second attempt. Its rows pair chiffre2g with chiffre1d, chiffre3d
            ' with chiffre1g, and chiffre4b with chiffre1h, with the same per-operation ordering.
            If trg2 = 1 Then
                calcul2 = New calculseul
                calcul2.Show()

                'A + B
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"

                    'A - B
                ElseIf operation = 2 Then
                    ' Larger value first for subtraction. A tie puts chiffre1d first.
                    If chiffre2g > chiffre1d Then

                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If


                    calcul2.signe1.Text = "-"

                    'A x B
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If

                    calcul2.signe1.Text = "x"

                    'A : B
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then

                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If

                    calcul2.signe1.Text = ":"
                End If

                ' Row 2 is filled only when the left-hand neighbour matched.
                If trd2 = 1 Then
                    'A + B
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"

                        'A - B
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then

                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If

                        calcul2.signe2.Text = "-"

                        'A x B
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If

                        calcul2.signe2.Text = "x"

                        'A : B
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then

                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If

                        calcul2.signe2.Text = ":"
                    End If
                End If


                ' Row 3 is filled only when the neighbour 53 pixels higher matched.
                If trh2 = 1 Then
                    'A + B
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"

                        'A - B
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If

                        calcul2.signe3.Text = "-"

                        'A x B
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If

                        calcul2.signe3.Text = "x"

                        'A : B
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If

                        calcul2.signe3.Text = ":"
                    End If
                End If

                ' Unmatched rows show / and their result boxes are disabled, as in the first
                ' window.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If

                ' The m labels follow the same rule as in the first window.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Third attempt, tried only if neither side snap worked. The piece goes 53 pixels below a
        ' placed candidate at the same Left and is matched against the candidate's b side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle44_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' Example: a candidate at Top 100, Left 40 and a drop at Top 160,
                                ' Left 45 give 160 - 100 - 53 = 7 and 5, both within 10, so the
                                ' piece snaps to Top 153, Left 40.
                                If triangle44_2.Top - ctrl.Top - 53 <= 10 And triangle44_2.Top - ctrl.Top - 53 >= -10 And triangle44_2.Left - ctrl.Left <= 10 And triangle44_2.Left - ctrl.Left >= -10 Then

                                    ' Any couleur from 1 to 4 accepts, and chiffreb becomes
                                    ' chiffre2b for row 1.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb

                                        triangle44_2.Top = ctrl.Top + 53
                                        triangle44_2.Left = ctrl.Left
                                        triangle44_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle44_2.Top = triangle44_1.Top
                                        triangle44_2.Left = triangle44_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After a snap below, the second neighbour is exactly 30 pixels to the left at the
            ' same Top, read on its d side, with couleur 1 or 4 accepted.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle44_2.Left - 30 = ctrl2.Left And triangle44_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle44_2.Top = triangle44_1.Top
                                            triangle44_2.Left = triangle44_1.Left
                                            triangle44_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The third neighbour is exactly 30 pixels to the right, read on its g side with
            ' couleur 2 or 4. Its flag trh3 controls row 3, even though this is a side neighbour
            ' rather than one above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle44_2.Left + 30 = ctrl3.Left And triangle44_2.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else

                                            triangle44_2.Top = triangle44_1.Top
                                            triangle44_2.Left = triangle44_1.Left
                                            triangle44_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap check as in the other two attempts.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle44_2.Top = ctrl4.Top And triangle44_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle44_2" Then
                                    triangle44_2.Enabled = True
                                    triangle44_2.Top = triangle44_1.Top
                                    triangle44_2.Left = triangle44_1.Left
                                    triangle44_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Window for the third attempt. Its rows pair chiffre2b with chiffre1h, chiffre3d with
            ' chiffre1g, and chiffre4g with chiffre1d.
            If trg3 = 1 Then
                calcul3 = New calculseul
                calcul3.Show()

                'A + B
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"

                    'A - B
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If

                    calcul3.signe1.Text = "-"

                    'A x B
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If

                    calcul3.signe1.Text = "x"

                    'A : B
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If

                    calcul3.signe1.Text = ":"
                End If

                ' Row 2 is filled only when the left-hand neighbour matched.
                If trd3 = 1 Then
                    'A + B
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"

                        'A - B
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If

                        calcul3.signe2.Text = "-"

                        'A x B
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If

                        calcul3.signe2.Text = "x"

                        'A : B
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If

                        calcul3.signe2.Text = ":"
                    End If
                End If

                ' Row 3 is filled only when the right-hand neighbour matched. It uses chiffre4g
                ' and chiffre1d.
                If trh3 = 1 Then
                    'A + B
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"

                        'A - B
                    ElseIf operation = 2 Then
                        ' Subtraction puts the larger value first. A tie puts chiffre1d first.
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d

                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If

                        calcul3.signe3.Text = "-"

                        'A x B
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If

                        calcul3.signe3.Text = "x"

                        'A : B
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If

                        calcul3.signe3.Text = ":"
                    End If
                End If

                ' Rows without a matched neighbour are blanked with /, as in the other windows.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' No attempt snapped, so the piece goes back to triangle44_1's position. Rejections that
        ' already exited never reach this point.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle44_2.Top = triangle44_1.Top
            triangle44_2.Left = triangle44_1.Left
        End If

        ' At most one of the three flags can be 1 here, so each accepted drop adds exactly one to
        ' compteurtriangle, which is then shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub


End Class
