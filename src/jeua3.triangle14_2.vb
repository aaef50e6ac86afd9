' Handles the release of the draggable piece triangle14_2 on Panel1 and decides whether it snaps
' next to a piece already fixed on the board. If it snaps, the handler opens a calculseul window
' built from the number pairs on the edges that touch. It tries three anchor placements in order:
' 30 px right of a fixed piece, 30 px left of one, then 53 px below one. Each later attempt runs
' only when the earlier ones found no anchor, and each snap then checks two further neighbours at
' exact pixel offsets. Edge checks use couleur_triangle and chiffrage: the code sets couleur1 or
' chiffre before each call and reads couleur or chiffred/chiffreg/chiffreb right after, and a
' disabled control counts as a placed piece. Form-level fields such as operation, chiffremultiple,
' nombrechiffre and compteurtriangle carry state between this handler and the rest of the form.
Partial Public Class jeua3
    Inherits Form

    Private Sub triangle14_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle14_2.MouseUpEvent
        ' Right-click hides this piece and shows triangle14_3 in front. The handler leaves here, so
        ' the checks below do not run.
        If e.button = 2 Then
            triangle14_2.Visible = False
            triangle14_3.Visible = True
            triangle14_3.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A button value other than 1 or 2 skips that
        ' reset but still runs all the placement tests below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Flags for the three attempts: trgN means attempt N snapped the piece to an anchor, and
        ' trdN and trhN mean its second and third neighbours matched. They must start at 0 on
        ' every release, because the branches below and the counter update at the end decide what
        ' to do from them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Numbers on this piece's own three edges. Each anchor or neighbour number found below is
        ' paired with one of these in a row of the calculseul window.
        chiffre1g = 9
        chiffre1d = 6
        chiffre1h = 6
        ' Attempt 1 looks for a fixed piece to the left of the release point, so that triangle14_2
        ' ends up 30 px to its right. Candidate names use the odd suffixes 1, 3 and 5 for indices
        ' 1 to 61. Each name is matched by a full scan of Panel1.Controls, so one attempt makes
        ' 183 scans.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as anchors, which is the same mark this
                        ' handler puts on the piece when it snaps. The socle1 test allows snapping
                        ' only when the release Top is above socle1.Top minus one triangle1_1
                        ' height.
                        If ctrl.Enabled = False And triangle14_2.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight-letter prefix "triangle", so
                            ' triangle7_3 yields "coul7_3d". couleur_triangle runs before the
                            ' distance test, so couleur is refreshed for every disabled candidate,
                            ' not only the nearby one.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' A tolerance of 10 px each way around the target point (ctrl.Top,
                            ' ctrl.Left + 30). Example: ctrl at Top 205, Left 120 and a release at
                            ' Top 210, Left 145 give differences of 5 and -5, so the piece snaps
                            ' to Top 205, Left 150.
                            If triangle14_2.Top - ctrl.Top <= 10 And triangle14_2.Top - ctrl.Top >= -10 And triangle14_2.Left - (ctrl.Left + 30) <= 10 And triangle14_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' couleur 2 or 4 accepts the anchor's d edge. Any other value
                                ' sends the piece back and ends the whole release with no window
                                ' and no counter change.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage receives the same key that was built for
                                    ' couleur_triangle, and chiffred is read right after it as the
                                    ' anchor's number.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping copies the anchor's exact Top and its Left + 30.
                                    ' This is why the neighbour tests below can use exact equality
                                    ' instead of a tolerance.
                                    triangle14_2.Top = ctrl.Top
                                    triangle14_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, using the same Enabled
                                    ' test that the scans here apply to every other control.
                                    triangle14_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Every rejection in this handler moves the piece onto
                                    ' triangle14_1's current Top and Left.
                                    triangle14_2.Top = triangle14_1.Top
                                    triangle14_2.Left = triangle14_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second neighbour for attempt 1 is a fixed piece exactly 30 px to the right at the same
        ' Top. The snapped coordinates make exact comparison possible.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' This checks the neighbour's g edge: the key ends in g, and
                                ' chiffreg is read after chiffrage.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle14_2.Left + 30 = ctrl2.Left And triangle14_2.Top = ctrl2.Top Then
                                    ' couleur 3 or 4 accepts the neighbour. Otherwise the piece is
                                    ' sent back and re-enabled, which discards the snap made above
                                    ' even though trg1 is already 1.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle14_2.Top = triangle14_1.Top
                                        triangle14_2.Left = triangle14_1.Left
                                        ' Re-enabling removes the placed mark that was set at the
                                        ' snap, so the piece no longer counts as fixed.
                                        triangle14_2.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

        End If
        ' Third neighbour for attempt 1 is a fixed piece exactly 53 px above at the same Left. For
        ' example, a piece snapped at Top 205 matches a control at Top 152.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle14_2.Top - 53 = ctrl3.Top And triangle14_2.Left = ctrl3.Left Then
                                    ' couleur 1 or 4 accepts the neighbour's b edge, and its
                                    ' number goes to chiffre4b.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle14_2.Top = triangle14_1.Top
                                        triangle14_2.Left = triangle14_1.Left
                                        triangle14_2.Enabled = True

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard: a disabled piece with suffix 2, 4 or 6 at exactly the same Top and Left
        ' sends the piece back and ends the release. triangle14_2 is excluded by name because
        ' after a snap it is disabled and would match itself.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle14_2.Top = ctrl4.Top And triangle14_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle14_2" Then
                                triangle14_2.Enabled = True
                                triangle14_2.Top = triangle14_1.Top
                                triangle14_2.Left = triangle14_1.Left
                                triangle14_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' One successful attempt-1 release opens a new calculseul window, which this handler does
        ' not keep a reference to. Row 1 pairs chiffre2d with chiffre1g, row 2 pairs chiffre3g
        ' with chiffre1d, and row 3 pairs chiffre4b with chiffre1h.
        If trg1 = 1 Then
            Dim calculseul3 As New calculseul
            calculseul3.Show()
            ' operation picks the sign. 1 is addition in fixed order, 2 is subtraction with the
            ' operand that compares greater first, 3 is multiplication in random order, and 4 is
            ' division ordered like subtraction. Any other value leaves the row's numbers and sign
            ' as the window had them.
            If operation = 1 Then
                calculseul3.chiffre1.Text = chiffre2d
                calculseul3.chiffre2.Text = chiffre1g
                calculseul3.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example: chiffre2d 4 and chiffre1g 9 fail this test, so the row shows 9 - 4.
                If chiffre2d > chiffre1g Then
                    calculseul3.chiffre1.Text = chiffre2d
                    calculseul3.chiffre2.Text = chiffre1g
                Else
                    calculseul3.chiffre1.Text = chiffre1g
                    calculseul3.chiffre2.Text = chiffre2d
                End If
                calculseul3.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Int(Rnd() * 2 + 1) is 1 when Rnd is below 0.5 and 2 otherwise. For example, Rnd
                ' 0.7 gives Int(2.4) = 2, which puts chiffre1g first. Randomize reseeds from the
                ' system timer on each call.
                Randomize()
                mul = Int(Rnd() * (3 - 1) + 1)
                If mul = 1 Then
                    calculseul3.chiffre1.Text = chiffre2d
                    calculseul3.chiffre2.Text = chiffre1g
                Else
                    calculseul3.chiffre1.Text = chiffre1g
                    calculseul3.chiffre2.Text = chiffre2d
                End If
                calculseul3.signe1.Text = "x"

            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul3.chiffre1.Text = chiffre2d
                    calculseul3.chiffre2.Text = chiffre1g
                Else
                    calculseul3.chiffre1.Text = chiffre1g
                    calculseul3.chiffre2.Text = chiffre2d
                End If
                calculseul3.signe1.Text = ":"
            End If

            ' Row 2 is filled only if the right-hand neighbour matched; otherwise the blanking
            ' block below marks it with slashes.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul3.chiffre3.Text = chiffre3g
                    calculseul3.chiffre4.Text = chiffre1d
                    calculseul3.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul3.chiffre3.Text = chiffre3g
                        calculseul3.chiffre4.Text = chiffre1d
                    Else
                        calculseul3.chiffre3.Text = chiffre1d
                        calculseul3.chiffre4.Text = chiffre3g
                    End If
                    calculseul3.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * (3 - 1) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre3.Text = chiffre3g
                        calculseul3.chiffre4.Text = chiffre1d
                    Else
                        calculseul3.chiffre3.Text = chiffre1d
                        calculseul3.chiffre4.Text = chiffre3g
                    End If
                    calculseul3.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul3.chiffre3.Text = chiffre3g
                        calculseul3.chiffre4.Text = chiffre1d
                    Else
                        calculseul3.chiffre3.Text = chiffre1d
                        calculseul3.chiffre4.Text = chiffre3g
                    End If
                    calculseul3.signe2.Text = ":"
                End If

            End If
            ' Row 3 uses the neighbour above and follows the same sign and ordering rules as rows
            ' 1 and 2.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul3.chiffre5.Text = chiffre4b
                    calculseul3.chiffre6.Text = chiffre1h
                    calculseul3.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul3.chiffre5.Text = chiffre4b
                        calculseul3.chiffre6.Text = chiffre1h
                    Else
                        calculseul3.chiffre5.Text = chiffre1h
                        calculseul3.chiffre6.Text = chiffre4b
                    End If
                    calculseul3.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * (3 - 1) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre5.Text = chiffre4b
                        calculseul3.chiffre6.Text = chiffre1h
                    Else
                        calculseul3.chiffre5.Text = chiffre1h
                        calculseul3.chiffre6.Text = chiffre4b
                    End If
                    calculseul3.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul3.chiffre5.Text = chiffre4b
                        calculseul3.chiffre6.Text = chiffre1h
                    Else
                        calculseul3.chiffre5.Text = chiffre1h
                        calculseul3.chiffre6.Text = chiffre4b
                    End If
                    calculseul3.signe3.Text = ":"
                End If

            End If
            ' An unmatched row shows "/" in both operands and in its result box, and the box is
            ' disabled so only rows with a real edge pair take an answer.
            If trd1 = 0 Then
                calculseul3.chiffre3.Text = "/"
                calculseul3.chiffre4.Text = "/"
                calculseul3.resultat2.Text = "/"
                calculseul3.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul3.chiffre5.Text = "/"
                calculseul3.chiffre6.Text = "/"
                calculseul3.resultat3.Text = "/"
                calculseul3.resultat3.Enabled = False
            End If
            ' With neither extra neighbour, the total box is also blanked and disabled, so only
            ' row 1 stays active.
            If trd1 = 0 And trh1 = 0 Then
                calculseul3.total.Text = "/"
                calculseul3.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each active row's operands get a label of nombrechiffre
            ' followed by " x". Rows left at "/" keep their m labels unchanged.
            If chiffremultiple = 1 Then
                calculseul3.m1.Text = nombrechiffre & " x"
                calculseul3.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul3.m3.Text = nombrechiffre & " x"
                    calculseul3.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul3.m5.Text = nombrechiffre & " x"
                    calculseul3.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Attempt 2 runs only when attempt 1 found no anchor. It looks for a fixed piece to the
        ' right, so that triangle14_2 ends up 30 px to its left, and tests that anchor's g edge
        ' with couleur 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle14_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target Left is ctrl.Left - 30. Example: ctrl at Left 200
                                ' gives a target of 170, and a release at Left 178 is 8 away, so
                                ' it snaps.
                                If triangle14_2.Top - ctrl.Top <= 10 And triangle14_2.Top - ctrl.Top >= -10 And triangle14_2.Left - (ctrl.Left - 30) <= 10 And triangle14_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle14_2.Top = ctrl.Top
                                        triangle14_2.Left = ctrl.Left - 30
                                        triangle14_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not read anywhere
                                        ' in this handler.
                                        gauche = 1

                                    Else
                                        triangle14_2.Top = triangle14_1.Top
                                        triangle14_2.Left = triangle14_1.Left
                                        ' Leaving here also skips attempt 3 and the counter
                                        ' update.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second neighbour for attempt 2 is a fixed piece exactly 30 px to the left at the
            ' same Top. Its d edge must have couleur 2 or 4, and its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle14_2.Left - 30 = ctrl2.Left And triangle14_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle14_2.Top = triangle14_1.Top
                                            triangle14_2.Left = triangle14_1.Left
                                            triangle14_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' Third neighbour for attempt 2 uses the same 53 px-above test and b edge as attempt
            ' 1, but writes trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle14_2.Top - 53 = ctrl3.Top And triangle14_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle14_2.Top = triangle14_1.Top
                                            triangle14_2.Left = triangle14_1.Left
                                            triangle14_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap guard as in attempt 1, applied to the position set by attempt 2.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle14_2.Top = ctrl4.Top And triangle14_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle14_2" Then
                                    triangle14_2.Enabled = True
                                    triangle14_2.Top = triangle14_1.Top
                                    triangle14_2.Left = triangle14_1.Left
                                    triangle14_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Window for attempt 2: row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d
            ' with chiffre1g, and row 3 pairs chiffre4b with chiffre1h. Sign and ordering rules
            ' match the first window.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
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
                    mul = Int(Rnd() * (3 - 1) + 1)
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
                        mul = Int(Rnd() * (3 - 1) + 1)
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
                        mul = Int(Rnd() * (3 - 1) + 1)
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
                ' Blanking works as in the first window, but keyed on trd2 and trh2.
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
        ' Attempt 3 runs only when neither side anchor was found. It looks for a fixed piece
        ' directly above, so that triangle14_2 sits 53 px below it at the same Left, and tests
        ' that anchor's b edge with couleur 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle14_2.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The 53 px offset is folded into the Top difference. Example:
                                ' ctrl at Top 100, Left 80 and a release at Top 160, Left 85 give
                                ' 160 - 100 - 53 = 7 and 5, both within 10, so the piece snaps to
                                ' Top 153, Left 80.
                                If triangle14_2.Top - ctrl.Top - 53 <= 10 And triangle14_2.Top - ctrl.Top - 53 >= -10 And triangle14_2.Left - ctrl.Left <= 10 And triangle14_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle14_2.Top = ctrl.Top + 53
                                        triangle14_2.Left = ctrl.Left
                                        triangle14_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle14_2.Top = triangle14_1.Top
                                        triangle14_2.Left = triangle14_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Second neighbour for attempt 3 is a fixed piece exactly 30 px to the left at the
            ' same Top. Its d edge must have couleur 2 or 4, and its number goes to chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle14_2.Left - 30 = ctrl2.Left And triangle14_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle14_2.Top = triangle14_1.Top
                                            triangle14_2.Left = triangle14_1.Left
                                            triangle14_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' Third neighbour for attempt 3 is a fixed piece exactly 30 px to the right, tested on
            ' its g edge with couleur 3 or 4. Here trh3 marks that side neighbour, not one above,
            ' and its number goes to chiffre4g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle14_2.Left + 30 = ctrl3.Left And triangle14_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle14_2.Top = triangle14_1.Top
                                            triangle14_2.Left = triangle14_1.Left
                                            triangle14_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap guard again, applied to the position set by attempt 3.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle14_2.Top = ctrl4.Top And triangle14_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle14_2" Then
                                    triangle14_2.Enabled = True
                                    triangle14_2.Top = triangle14_1.Top
                                    triangle14_2.Left = triangle14_1.Left
                                    triangle14_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Window for attempt 3: row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d
            ' with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calculseul1 As New calculseul
                calculseul1.Show()
                If operation = 1 Then
                    calculseul1.chiffre1.Text = chiffre2b
                    calculseul1.chiffre2.Text = chiffre1h
                    calculseul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul1.chiffre1.Text = chiffre2b
                        calculseul1.chiffre2.Text = chiffre1h
                    Else
                        calculseul1.chiffre1.Text = chiffre1h
                        calculseul1.chiffre2.Text = chiffre2b
                    End If
                    calculseul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * (3 - 1) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre1.Text = chiffre2b
                        calculseul1.chiffre2.Text = chiffre1h
                    Else
                        calculseul1.chiffre1.Text = chiffre1h
                        calculseul1.chiffre2.Text = chiffre2b
                    End If
                    calculseul1.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul1.chiffre1.Text = chiffre2b
                        calculseul1.chiffre2.Text = chiffre1h
                    Else
                        calculseul1.chiffre1.Text = chiffre1h
                        calculseul1.chiffre2.Text = chiffre2b
                    End If
                    calculseul1.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre3.Text = chiffre3d
                        calculseul1.chiffre4.Text = chiffre1g
                        calculseul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * (3 - 1) + 1)
                        If mul = 1 Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul1.chiffre5.Text = chiffre4g
                        calculseul1.chiffre6.Text = chiffre1d
                        calculseul1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul1.chiffre5.Text = chiffre4g
                            calculseul1.chiffre6.Text = chiffre1d
                        Else
                            calculseul1.chiffre5.Text = chiffre1d
                            calculseul1.chiffre6.Text = chiffre4g
                        End If
                        calculseul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * (3 - 1) + 1)
                        If mul = 1 Then
                            calculseul1.chiffre5.Text = chiffre4g
                            calculseul1.chiffre6.Text = chiffre1d
                        Else
                            calculseul1.chiffre5.Text = chiffre1d
                            calculseul1.chiffre6.Text = chiffre4g
                        End If
                        calculseul1.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul1.chiffre5.Text = chiffre4g
                            calculseul1.chiffre6.Text = chiffre1d
                        Else
                            calculseul1.chiffre5.Text = chiffre1d
                            calculseul1.chiffre6.Text = chiffre4g
                        End If
                        calculseul1.signe3.Text = ":"
                    End If
                End If
                ' Blanking works as in the other windows, but keyed on trd3 and trh3.
                If trd3 = 0 Then
                    calculseul1.chiffre3.Text = "/"
                    calculseul1.chiffre4.Text = "/"
                    calculseul1.resultat2.Text = "/"
                    calculseul1.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul1.chiffre5.Text = "/"
                    calculseul1.chiffre6.Text = "/"
                    calculseul1.resultat3.Text = "/"
                    calculseul1.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul1.total.Text = "/"
                    calculseul1.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul1.m1.Text = nombrechiffre & " x"
                    calculseul1.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul1.m3.Text = nombrechiffre & " x"
                        calculseul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul1.m5.Text = nombrechiffre & " x"
                        calculseul1.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No anchor was found in any attempt, so the piece goes back to triangle14_1's position.
        ' Its Enabled state is not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle14_2.Top = triangle14_1.Top
            triangle14_2.Left = triangle14_1.Left
        End If
        ' The count rises once per successful release, however many neighbours matched, and
        ' compteur shows the running total. An earlier Exit Sub on any rejection means a rejected
        ' snap never reaches this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
