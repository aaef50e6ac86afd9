' Handles the release of the piece triangle49_2 on Panel1: a right click swaps it for
' triangle49_3, and any other release tries to snap it against a piece already placed, meaning a
' disabled control. Three attachments are tried in order: to the right of a placed piece, to the
' left of one, then beneath one. Any unaccepted couleur on a touching side sends the piece back to
' triangle49_1's position and ends the handler. After a snap, the adjacent slots are searched for
' up to two more placed neighbours, and the slot is rejected if an even-suffixed placed piece
' already sits exactly there. A successful snap opens a new calculseul form holding up to three
' value pairs, combined by the sign chosen from operation, and raises the placed-piece counter;
' side colours and values pass through the shared fields couleur1, couleur, chiffre, chiffreg,
' chiffred and chiffreb around calls to couleur_triangle and chiffrage.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle49_2. Button 2 is tested first; every other button
    ''' value, not just 1, goes on to the placement logic, but only button 1 clears _mouseDown.
    ''' </summary>
    Private Sub triangle49_2_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle49_2.MouseUpEvent
        ' The right button hides this control and shows triangle49_3 in its place. The placement
        ' check below does not run for triangle49_2 on the same release.
        If e.button = 2 Then
            triangle49_2.Visible = False
            triangle49_3.Visible = True
            ' BringToFront raises triangle49_3 to the top of the panel's z-order, so it is drawn
            ' over the piece it replaces.
            triangle49_3.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are not local, so they are cleared on every release. trg1, trg2 and trg3
        ' record which attachment attempt snapped; trdN and trhN record whether that attempt found
        ' its second and third neighbour, which decides how many pairs the form shows.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        'CALCUL SEUL-----------------------------------------------
        chiffre1g = 8
        ' This piece's own values are reset on every release. Each is paired with the touching
        ' side of a neighbour: chiffre1g with a d side, chiffre1d with a g side, and chiffre1h
        ' with a b side.
        chiffre1d = 1
        chiffre1h = 2
        ' Attempt 1 scans the names triangle1_1 to triangle61_5 with odd suffixes 1, 3 and 5 only,
        ' looking for a placed piece to snap to the right of.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                ' Each name is matched by walking the whole of Panel1.Controls. A name with no
                ' matching control is skipped, and the scan costs the number of names times the
                ' number of controls.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only a drop whose Top lies above socle1.Top minus one piece height can
                        ' snap. A lower drop sets no trg flag in any attempt, and the piece is
                        ' returned to triangle49_1 at the end.
                        If ctrl.Enabled = False And triangle49_2.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from character 9 strips the eight-letter prefix "triangle", so
                            ' triangle12_3 gives couleur1 = "coul12_3d", naming that piece's d
                            ' side. The code then reads couleur as set by couleur_triangle from
                            ' this name.
                            couleur1 = "coul" + (Mid(triangle, 9, 12)) + "d"
                            couleur_triangle()
                            ' The drop must lie within 10 pixels, each way, of the slot 30 pixels
                            ' right of ctrl at the same height. For example, ctrl at Left 100 and
                            ' Top 200 accepts Left 120 to 140 and Top 190 to 210.
                            If (triangle49_2.Top - ctrl.Top) <= 10 And (triangle49_2.Top - ctrl.Top) >= -10 And (triangle49_2.Left - (ctrl.Left + 30)) <= 10 And (triangle49_2.Left - (ctrl.Left + 30)) >= -10 Then
                                ' The touching d side must have couleur 1 or 4. Any other value
                                ' sends the piece back and leaves the handler, so attempts 2 and 3
                                ' are never tried.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" + (Mid(triangle, 9, 12)) + "d"
                                    ' chiffrage is called with chiffre naming the same d side, and
                                    ' its result is read from chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is what lets the neighbour and
                                    ' overlap checks below compare positions with strict equality.
                                    triangle49_2.Top = ctrl.Top
                                    triangle49_2.Left = ctrl.Left + 30
                                    ' Enabled = False is the same test this handler uses to
                                    ' recognise placed pieces.
                                    triangle49_2.Enabled = False
                                    ' The scan carries on after a snap, and remaining controls are
                                    ' tested against the new, snapped position.
                                    trg1 = 1

                                Else
                                    ' Leaving here skips the later attempts, the form and the
                                    ' counter, because no trg flag has been set yet.
                                    triangle49_2.Top = triangle49_1.Top
                                    triangle49_2.Left = triangle49_1.Left

                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next
            Next
        Next

        ' Second neighbour for attempt 1 is a placed piece exactly 30 pixels further right at the
        ' same Top. Its g side must have couleur 3 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + (Mid(triangle2, 9, 12)) + "g"
                                couleur_triangle()
                                If triangle49_2.Left + 30 = ctrl2.Left And triangle49_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + (Mid(triangle2, 9, 12)) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 enables the second pair on the form: this
                                        ' neighbour's g value against chiffre1d.
                                        trd1 = 1
                                    Else
                                        ' A mismatch undoes the snap: the piece moves back and is
                                        ' re-enabled so it can be moved again. Because the handler
                                        ' exits, the first pair is never shown and the counter is
                                        ' not raised.
                                        triangle49_2.Top = triangle49_1.Top
                                        triangle49_2.Left = triangle49_1.Left
                                        triangle49_2.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third neighbour for attempt 1 is a placed piece exactly 53 pixels higher at the same
        ' Left. Any couleur from 1 to 4 on its b side is accepted.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + (Mid(triangle3, 9, 12)) + "b"
                                couleur_triangle()

                                If triangle49_2.Top - 53 = ctrl3.Top And triangle49_2.Left = ctrl3.Left Then
                                    ' Only a couleur outside 1 to 4 reaches the Else and undoes
                                    ' the snap.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + (Mid(triangle3, 9, 12)) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle49_2.Top = triangle49_1.Top
                                        triangle49_2.Left = triangle49_1.Left
                                        triangle49_2.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The overlap check runs whether or not attempt 1 snapped. A placed even-suffixed piece
        ' (triangle1_2 to triangle61_6) at exactly the same Top and Left rejects the slot, and the
        ' exit also prevents attempts 2 and 3. triangle49_2 is itself even-suffixed and now
        ' disabled, which is why its own name is excluded.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle49_2.Top = ctrl4.Top And triangle49_2.Left = ctrl4.Left And ctrl4.Name <> "triangle49_2" Then
                                triangle49_2.Enabled = True
                                triangle49_2.Top = triangle49_1.Top
                                triangle49_2.Left = triangle49_1.Left
                                triangle49_2.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul instance is created and shown before its fields are filled, so each
        ' successful snap opens its own form.
        If trg1 = 1 Then
            Dim calculseull As New calculseul()
            calculseull.Show()
            ' operation chooses the sign: 1 gives +, 2 gives -, 3 gives x and 4 gives :. Any other
            ' value leaves signe1 and the first pair as the form created them.
            If operation = 1 Then
                calculseull.chiffre1.Text = chiffre2d
                calculseull.chiffre2.Text = chiffre1g
                calculseull.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For subtraction, whichever value compares greater goes first. For example,
                ' chiffre2d 3 and chiffre1g 8 show 8 then 3.
                If chiffre2d > chiffre1g Then
                    calculseull.chiffre1.Text = chiffre2d
                    calculseull.chiffre2.Text = chiffre1g
                Else
                    calculseull.chiffre1.Text = chiffre1g
                    calculseull.chiffre2.Text = chiffre2d
                End If
                calculseull.signe1.Text = "-"

            ElseIf operation = 3 Then

                Randomize()
                ' Rnd returns a value of at least 0 and below 1, so 2 * Rnd() + 1 lies in [1, 3)
                ' and Int yields 1 or 2. For example, Rnd 0.7 gives 2.4, so mul is 2 and chiffre1g
                ' is shown first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseull.chiffre1.Text = chiffre2d
                    calculseull.chiffre2.Text = chiffre1g

                Else
                    calculseull.chiffre1.Text = chiffre1g
                    calculseull.chiffre2.Text = chiffre2d
                End If
                calculseull.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands like subtraction, so the value that compares
                ' greater is shown first.
                If chiffre2d > chiffre1g Then
                    calculseull.chiffre1.Text = chiffre2d
                    calculseull.chiffre2.Text = chiffre1g
                Else
                    calculseull.chiffre1.Text = chiffre1g
                    calculseull.chiffre2.Text = chiffre2d
                End If
                calculseull.signe1.Text = ":"
            End If


            ' The second pair is filled only when trd1 found the right-hand neighbour, pairing its
            ' g value (chiffre3g) with chiffre1d. The ordering rules match the first pair.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseull.chiffre3.Text = chiffre3g
                    calculseull.chiffre4.Text = chiffre1d
                    calculseull.signe2.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calculseull.chiffre3.Text = chiffre3g
                        calculseull.chiffre4.Text = chiffre1d
                    Else
                        calculseull.chiffre3.Text = chiffre1d
                        calculseull.chiffre4.Text = chiffre3g
                    End If
                    calculseull.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseull.chiffre3.Text = chiffre3g
                        calculseull.chiffre4.Text = chiffre1d

                    Else
                        calculseull.chiffre3.Text = chiffre1d
                        calculseull.chiffre4.Text = chiffre3g
                    End If
                    calculseull.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseull.chiffre3.Text = chiffre3g
                        calculseull.chiffre4.Text = chiffre1d
                    Else
                        calculseull.chiffre3.Text = chiffre1d
                        calculseull.chiffre4.Text = chiffre3g
                    End If
                    calculseull.signe2.Text = ":"
                End If
            End If

            ' The third pair is filled only when trh1 found the upper neighbour, pairing its b
            ' value (chiffre4b) with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseull.chiffre5.Text = chiffre4b
                    calculseull.chiffre6.Text = chiffre1h
                    calculseull.signe3.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then
                        calculseull.chiffre5.Text = chiffre4b
                        calculseull.chiffre6.Text = chiffre1h
                    Else
                        calculseull.chiffre5.Text = chiffre1h
                        calculseull.chiffre6.Text = chiffre4b
                    End If
                    calculseull.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseull.chiffre5.Text = chiffre4b
                        calculseull.chiffre6.Text = chiffre1h

                    Else
                        calculseull.chiffre5.Text = chiffre1h
                        calculseull.chiffre6.Text = chiffre4b
                    End If
                    calculseull.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseull.chiffre5.Text = chiffre4b
                        calculseull.chiffre6.Text = chiffre1h
                    Else
                        calculseull.chiffre5.Text = chiffre1h
                        calculseull.chiffre6.Text = chiffre4b
                    End If
                    calculseull.signe3.Text = ":"
                End If
            End If
            ' A missing pair shows "/" and its result box is disabled, so only the pairs that
            ' exist can be answered.
            If trd1 = 0 Then
                calculseull.chiffre3.Text = "/"
                calculseull.chiffre4.Text = "/"
                calculseull.resultat2.Text = "/"
                calculseull.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseull.chiffre5.Text = "/"
                calculseull.chiffre6.Text = "/"
                calculseull.resultat3.Text = "/"
                calculseull.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra pairs are missing, that is when the form
            ' holds a single pair.
            If trd1 = 0 And trh1 = 0 Then
                calculseull.total.Text = "/"
                calculseull.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of an existing pair gets nombrechiffre
            ' followed by " x". m3 to m6 stay as the form created them for missing pairs.
            If chiffremultiple = 1 Then
                calculseull.m1.Text = nombrechiffre & " x"
                calculseull.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseull.m3.Text = nombrechiffre & " x"
                    calculseull.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseull.m5.Text = nombrechiffre & " x"
                    calculseull.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Attempt 2 runs only when attempt 1 did not snap. The piece attaches to the left of a
        ' placed piece, at ctrl.Left - 30, against that piece's g side.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle49_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + (Mid(triangle, 9, 12)) + "g"
                                couleur_triangle()
                                ' For example, ctrl at Left 100 gives a target Left of 70, so
                                ' drops from Left 60 to 80 and within 10 pixels of ctrl.Top
                                ' qualify.
                                If (triangle49_2.Top - ctrl.Top) <= 10 And (triangle49_2.Top - ctrl.Top) >= -10 And (triangle49_2.Left - (ctrl.Left - 30)) <= 10 And (triangle49_2.Left - (ctrl.Left - 30)) >= -10 Then
                                    ' The touching g side needs couleur 3 or 4, the mirror of the
                                    ' d-side rule in attempt 1.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + (Mid(triangle, 9, 12)) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle49_2.Top = ctrl.Top
                                        triangle49_2.Left = ctrl.Left - 30
                                        triangle49_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this left-side snap and is
                                        ' not cleared anywhere in this handler.
                                        gauche = 1

                                    Else
                                        triangle49_2.Top = triangle49_1.Top
                                        triangle49_2.Left = triangle49_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' Second neighbour for attempt 2 is a placed piece exactly 30 pixels further left at
            ' the same Top. Its d side must have couleur 1 or 4, and its value goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + (Mid(triangle2, 9, 12)) + "d"
                                    couleur_triangle()
                                    If triangle49_2.Left - 30 = ctrl2.Left And triangle49_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + (Mid(triangle2, 9, 12)) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle49_2.Top = triangle49_1.Top
                                            triangle49_2.Left = triangle49_1.Left
                                            triangle49_2.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Third neighbour for attempt 2 follows the same upper-piece rule as attempt 1: 53
            ' pixels higher, same Left, any couleur from 1 to 4 on its b side.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + (Mid(triangle3, 9, 12)) + "b"
                                    couleur_triangle()


                                    If triangle49_2.Top - 53 = ctrl3.Top And triangle49_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + (Mid(triangle3, 9, 12)) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle49_2.Top = triangle49_1.Top
                                            triangle49_2.Left = triangle49_1.Left
                                            triangle49_2.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap check as after attempt 1. An exact overlap here also
            ' prevents attempt 3.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle49_2.Top = ctrl4.Top And triangle49_2.Left = ctrl4.Left And ctrl4.Name <> "triangle49_2" Then
                                    triangle49_2.Enabled = True
                                    triangle49_2.Top = triangle49_1.Top
                                    triangle49_2.Left = triangle49_1.Left
                                    triangle49_2.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form for attempt 2 pairs chiffre2g with chiffre1d, then chiffre3d with
            ' chiffre1g, then chiffre4b with chiffre1h, using the same sign and ordering rules as
            ' attempt 1.
            If trg2 = 1 Then
                Dim calculseull As New calculseul()
                calculseull.Show()
                If operation = 1 Then
                    calculseull.chiffre1.Text = chiffre2g
                    calculseull.chiffre2.Text = chiffre1d
                    calculseull.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        calculseull.chiffre1.Text = chiffre2g
                        calculseull.chiffre2.Text = chiffre1d
                    Else
                        calculseull.chiffre1.Text = chiffre1d
                        calculseull.chiffre2.Text = chiffre2g
                    End If
                    calculseull.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseull.chiffre1.Text = chiffre2g
                        calculseull.chiffre2.Text = chiffre1d

                    Else
                        calculseull.chiffre1.Text = chiffre1d
                        calculseull.chiffre2.Text = chiffre2g
                    End If
                    calculseull.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseull.chiffre1.Text = chiffre2g
                        calculseull.chiffre2.Text = chiffre1d
                    Else
                        calculseull.chiffre1.Text = chiffre1d
                        calculseull.chiffre2.Text = chiffre2g
                    End If
                    calculseull.signe1.Text = ":"
                End If

                ' The second pair uses the left neighbour's d value against chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseull.chiffre3.Text = chiffre3d
                        calculseull.chiffre4.Text = chiffre1g
                        calculseull.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculseull.chiffre3.Text = chiffre3d
                            calculseull.chiffre4.Text = chiffre1g
                        Else
                            calculseull.chiffre3.Text = chiffre1g
                            calculseull.chiffre4.Text = chiffre3d
                        End If
                        calculseull.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseull.chiffre3.Text = chiffre3d
                            calculseull.chiffre4.Text = chiffre1g

                        Else
                            calculseull.chiffre3.Text = chiffre1g
                            calculseull.chiffre4.Text = chiffre3d
                        End If
                        calculseull.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseull.chiffre3.Text = chiffre3d
                            calculseull.chiffre4.Text = chiffre1g
                        Else
                            calculseull.chiffre3.Text = chiffre1g
                            calculseull.chiffre4.Text = chiffre3d
                        End If
                        calculseull.signe2.Text = ":"
                    End If
                End If
                ' The third pair uses the upper neighbour's b value against chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseull.chiffre5.Text = chiffre4b
                        calculseull.chiffre6.Text = chiffre1h
                        calculseull.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            calculseull.chiffre5.Text = chiffre4b
                            calculseull.chiffre6.Text = chiffre1h
                        Else
                            calculseull.chiffre5.Text = chiffre1h
                            calculseull.chiffre6.Text = chiffre4b
                        End If
                        calculseull.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseull.chiffre5.Text = chiffre4b
                            calculseull.chiffre6.Text = chiffre1h

                        Else
                            calculseull.chiffre5.Text = chiffre1h
                            calculseull.chiffre6.Text = chiffre4b
                        End If
                        calculseull.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseull.chiffre5.Text = chiffre4b
                            calculseull.chiffre6.Text = chiffre1h
                        Else
                            calculseull.chiffre5.Text = chiffre1h
                            calculseull.chiffre6.Text = chiffre4b
                        End If
                        calculseull.signe3.Text = ":"
                    End If
                End If
                ' Missing pairs are blanked with "/" and disabled, as for attempt 1.
                If trd2 = 0 Then
                    calculseull.chiffre3.Text = "/"
                    calculseull.chiffre4.Text = "/"
                    calculseull.resultat2.Text = "/"
                    calculseull.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseull.chiffre5.Text = "/"
                    calculseull.chiffre6.Text = "/"
                    calculseull.resultat3.Text = "/"
                    calculseull.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseull.total.Text = "/"
                    calculseull.total.Enabled = False
                End If
                ' The multiplier labels follow the same rule as for attempt 1, now driven by trd2
                ' and trh2.
                If chiffremultiple = 1 Then
                    calculseull.m1.Text = nombrechiffre & " x"
                    calculseull.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseull.m3.Text = nombrechiffre & " x"
                        calculseull.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseull.m5.Text = nombrechiffre & " x"
                        calculseull.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' Attempt 3 runs only when neither side attachment snapped. The piece attaches beneath a
        ' placed piece, at ctrl.Top + 53 and the same Left, against that piece's b side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle49_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + (Mid(triangle, 9, 12)) + "b"
                                couleur_triangle()
                                ' For example, ctrl at Top 200 gives a target Top of 253, so drops
                                ' from Top 243 to 263 qualify, with Left within 10 pixels of
                                ' ctrl.Left.
                                If (triangle49_2.Top - ctrl.Top - 53) <= 10 And (triangle49_2.Top - ctrl.Top - 53) >= -10 And (triangle49_2.Left - ctrl.Left) <= 10 And (triangle49_2.Left - ctrl.Left) >= -10 Then
                                    ' As with the upper-neighbour checks, any couleur from 1 to 4
                                    ' on a b side is accepted.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + (Mid(triangle, 9, 12)) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle49_2.Top = ctrl.Top + 53
                                        triangle49_2.Left = ctrl.Left
                                        triangle49_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle49_2.Top = triangle49_1.Top
                                        triangle49_2.Left = triangle49_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' Second neighbour for attempt 3 is a placed piece 30 pixels to the left at the same
            ' Top. Its d side must have couleur 1 or 4, and its value goes to chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + (Mid(triangle2, 9, 12)) + "d"
                                    couleur_triangle()
                                    If triangle49_2.Left - 30 = ctrl2.Left And triangle49_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + (Mid(triangle2, 9, 12)) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle49_2.Top = triangle49_1.Top
                                            triangle49_2.Left = triangle49_1.Left
                                            triangle49_2.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Unlike attempts 1 and 2, the third pair here comes from a right-hand neighbour at
            ' Left + 30, not from a piece above. That neighbour's g side needs couleur 3 or 4, and
            ' its value goes to chiffre4g and sets trh3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + (Mid(triangle3, 9, 12)) + "g"
                                    couleur_triangle()

                                    If triangle49_2.Left + 30 = ctrl3.Left And triangle49_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + (Mid(triangle3, 9, 12)) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle49_2.Top = triangle49_1.Top
                                            triangle49_2.Left = triangle49_1.Left
                                            triangle49_2.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the final overlap check, run whether or not attempt 3 snapped.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle49_2.Top = ctrl4.Top And triangle49_2.Left = ctrl4.Left And ctrl4.Name <> "triangle49_2" Then
                                    triangle49_2.Enabled = True
                                    triangle49_2.Top = triangle49_1.Top
                                    triangle49_2.Left = triangle49_1.Left
                                    triangle49_2.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form for attempt 3 pairs chiffre2b with chiffre1h, then chiffre3d with
            ' chiffre1g, then chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calculseull As New calculseul()
                calculseull.Show()
                If operation = 1 Then
                    calculseull.chiffre1.Text = chiffre2b
                    calculseull.chiffre2.Text = chiffre1h
                    calculseull.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2b > chiffre1h Then
                        calculseull.chiffre1.Text = chiffre2b
                        calculseull.chiffre2.Text = chiffre1h
                    Else
                        calculseull.chiffre1.Text = chiffre1h
                        calculseull.chiffre2.Text = chiffre2b
                    End If
                    calculseull.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseull.chiffre1.Text = chiffre2b
                        calculseull.chiffre2.Text = chiffre1h

                    Else
                        calculseull.chiffre1.Text = chiffre1h
                        calculseull.chiffre2.Text = chiffre2b
                    End If
                    calculseull.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseull.chiffre1.Text = chiffre2b
                        calculseull.chiffre2.Text = chiffre1h
                    Else
                        calculseull.chiffre1.Text = chiffre1h
                        calculseull.chiffre2.Text = chiffre2b
                    End If
                    calculseull.signe1.Text = ":"
                End If

                ' The second pair uses the left neighbour's d value against chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseull.chiffre3.Text = chiffre3d
                        calculseull.chiffre4.Text = chiffre1g
                        calculseull.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculseull.chiffre3.Text = chiffre3d
                            calculseull.chiffre4.Text = chiffre1g
                        Else
                            calculseull.chiffre3.Text = chiffre1g
                            calculseull.chiffre4.Text = chiffre3d
                        End If
                        calculseull.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseull.chiffre3.Text = chiffre3d
                            calculseull.chiffre4.Text = chiffre1g

                        Else
                            calculseull.chiffre3.Text = chiffre1g
                            calculseull.chiffre4.Text = chiffre3d
                        End If
                        calculseull.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseull.chiffre3.Text = chiffre3d
                            calculseull.chiffre4.Text = chiffre1g
                        Else
                            calculseull.chiffre3.Text = chiffre1g
                            calculseull.chiffre4.Text = chiffre3d
                        End If
                        calculseull.signe2.Text = ":"
                    End If
                End If
                ' The third pair uses the right neighbour's g value against chiffre1d, so this
                ' piece's d value is used here rather than its h value.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseull.chiffre5.Text = chiffre4g
                        calculseull.chiffre6.Text = chiffre1d
                        calculseull.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then
                            calculseull.chiffre5.Text = chiffre4g
                            calculseull.chiffre6.Text = chiffre1d
                        Else
                            calculseull.chiffre5.Text = chiffre1d
                            calculseull.chiffre6.Text = chiffre4g
                        End If
                        calculseull.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseull.chiffre5.Text = chiffre4g
                            calculseull.chiffre6.Text = chiffre1d

                        Else
                            calculseull.chiffre5.Text = chiffre1d
                            calculseull.chiffre6.Text = chiffre4g
                        End If
                        calculseull.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseull.chiffre5.Text = chiffre4g
                            calculseull.chiffre6.Text = chiffre1d
                        Else
                            calculseull.chiffre5.Text = chiffre1d
                            calculseull.chiffre6.Text = chiffre4g
                        End If
                        calculseull.signe3.Text = ":"
                    End If
                End If
                ' Missing pairs are blanked with "/" and disabled, as in the other attempts.
                If trd3 = 0 Then
                    calculseull.chiffre3.Text = "/"
                    calculseull.chiffre4.Text = "/"
                    calculseull.resultat2.Text = "/"
                    calculseull.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseull.chiffre5.Text = "/"
                    calculseull.chiffre6.Text = "/"
                    calculseull.resultat3.Text = "/"
                    calculseull.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseull.total.Text = "/"
                    calculseull.total.Enabled = False
                End If
                ' The multiplier labels follow the same rule as for the other attempts, now driven
                ' by trd3 and trh3.
                If chiffremultiple = 1 Then
                    calculseull.m1.Text = nombrechiffre & " x"
                    calculseull.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseull.m3.Text = nombrechiffre & " x"
                        calculseull.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseull.m5.Text = nombrechiffre & " x"
                        calculseull.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' When no attempt snapped, including any drop at or below the socle1 line, the piece goes
        ' back to triangle49_1's position. Enabled is not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle49_2.Top = triangle49_1.Top
            triangle49_2.Left = triangle49_1.Left
        End If
        ' Every rejection exits earlier, so a set trg flag here means a completed snap.
        ' compteurtriangle is raised once per snap, and compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
