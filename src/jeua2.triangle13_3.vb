' Handles the drop of one draggable triangle piece on Panel1 by trying to fit it against pieces
' already placed. Placed pieces are recognised by being disabled, and they are found by rebuilding
' control names such as triangle7_4 and matching them in Panel1.Controls. Each candidate side is
' checked by setting couleur1, calling couleur_triangle and reading couleur; each accepted side's
' number comes from setting chiffre, calling chiffrage and reading chiffred, chiffreg or chiffreh.
' Three attempts run in a fixed order: to the right of a placed piece, then to its left, then
' above it, each running only when the earlier ones found nothing in range. Success disables the
' piece, opens a new calculseul window with one to three exercises and increments the counter,
' while every rejection sends the piece back to triangle13_2's position and jumps to the closing
' label.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Each attempt first snaps the piece when it is within ten units of a target spot. It then
    ''' checks the other touching sides at exact coordinates and rejects any overlap with a placed
    ''' piece before building the exercise window. All results pass between the phases through
    ''' form-level fields, so the order of the blocks below matters: later blocks read the flags and
    ''' numbers the earlier ones wrote.
    ''' </summary>
    Private Sub triangle13_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle13_3.MouseUpEvent
        ' The right button swaps this piece for triangle13_4 and brings that one to the front. The
        ' placement checks below do not run for triangle13_3.
        If e.button = 2 Then
            triangle13_3.Visible = False
            triangle13_4.Visible = True
            triangle13_4.BringToFront()
            Exit Sub

        End If
        ' Only the left button clears _mouseDown. Any button other than the left and the right
        ' still runs the placement logic below, with the flag unchanged.
        If e.button = 1 Then
            Me._mouseDown = False
        End If
        ' The nine flags are indexed by attempt (1 right, 2 left, 3 above). The trg flags mark the
        ' first side, the trd flags the second side neighbour and the trh flags the neighbour
        ' below. They are form-level, so they must be cleared on every release, or a previous
        ' drop's flags would open extra exercise rows for this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's fixed numbers for its three sides. Each exercise row pairs one of
        ' them with the number read from the touching side of a neighbour; for example, the
        ' right-attach first row pairs chiffre2d with chiffre1g, which is 7.
        chiffre1g = 7
        chiffre1d = 4
        chiffre1b = 9
        ' Scans every name from triangle1_2 to triangle61_6 with an even suffix 2, 4 or 6, walking
        ' all of Panel1's controls for each name. Names that match no control are simply skipped,
        ' so gaps in the numbering are harmless.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a piece already placed, because a
                        ' successful snap disables the moving piece. Only placed pieces lying more
                        ' than one piece height above socle1's top are snap targets.
                        If ctrl.Enabled = False And ctrl.Top < Me.socle1.Top - Me.triangle1_1.Height Then
                            ' Mid from position 9 strips the eight-letter prefix, so "triangle7_4"
                            ' yields "coul7_4d". The trailing letter picks which side of that
                            ' piece couleur_triangle is asked about, and couleur is read straight
                            ' after the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snaps when the piece is within ten units on both axes of the spot 30
                            ' to the right of ctrl. Example: ctrl at Top 205, Left 120, with
                            ' triangle13_3 released at Top 212, Left 148, gives 7 and 148 - 150 =
                            ' -2. Both are in range, so the piece snaps to Top 205, Left 150.
                            If Me.triangle13_3.Top - ctrl.Top <= 10 And Me.triangle13_3.Top - ctrl.Top >= -10 And Me.triangle13_3.Left - (ctrl.Left + 30) <= 10 And Me.triangle13_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Every side test in this handler also accepts colour 4 next to
                                ' the side-specific code (2 here). Any other value is treated as a
                                ' mismatch.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the same side name held in chiffre. Its
                                    ' side-specific result is copied at once, because the later
                                    ' chiffrage calls for other sides write the same shared
                                    ' fields.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    Me.triangle13_3.Top = ctrl.Top
                                    Me.triangle13_3.Left = ctrl.Left + 30

                                    ' Disabling marks the piece as placed. This is what lets later
                                    ' drops, and the overlap scan below, treat it as a neighbour.
                                    triangle13_3.Enabled = False
                                    ' The scan does not stop at the first match. If several placed
                                    ' pieces are within range, the last one in scan order decides
                                    ' the final position and chiffre2d.
                                    trg1 = 1
                                Else
                                    ' A nearby piece with the wrong colour sends triangle13_3 back
                                    ' to triangle13_2's position and abandons the drop. Enabled is
                                    ' left as it was at that moment.
                                    triangle13_3.Top = triangle13_2.Top
                                    triangle13_3.Left = triangle13_2.Left
                                    ' Jumping to fin skips the remaining scans, the exercise
                                    ' window and the counter.
                                    GoTo fin

                                End If

                            End If
                        End If

                    End If

                Next
            Next
        Next
        ' The second and third side checks run only after a snap, because they compare exact
        ' coordinates taken from the snapped position.
        If trg1 = 1 Then

            ' Same name scan as above, but without the height limit against socle1, since the
            ' neighbour is found by exact position.
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality finds a placed piece sitting 30 further to the
                                ' right. Its g side must read colour 1 or 4, and its number
                                ' becomes chiffre3g for the second exercise row.
                                If triangle13_3.Left + 30 = ctrl2.Left And triangle13_3.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch on this second side undoes the placement
                                        ' completely. The position is reset and the piece is
                                        ' re-enabled, so it can be dragged again.
                                        triangle13_3.Top = triangle13_2.Top
                                        triangle13_3.Left = triangle13_2.Left

                                        triangle13_3.Enabled = True
                                        GoTo fin

                                    End If
                                End If

                            End If
                        End If

                    Next
                Next
            Next
        End If
        If trg1 = 1 Then
            ' Third side check, run after the right-hand check has passed, so a mismatch here also
            ' undoes the placement.
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Looks for a placed piece exactly 53 units below. Its h side must
                                ' read colour 3 or 4, and its number becomes chiffre4h for the
                                ' third exercise row.
                                If triangle13_3.Top + 53 = ctrl3.Top And triangle13_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle13_3.Top = triangle13_2.Top
                                        triangle13_3.Left = triangle13_2.Left
                                        triangle13_3.Enabled = True
                                        GoTo fin
                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If

        ' Overlap check over the odd-suffixed names from triangle1_1 to triangle61_5. It runs
        ' whether or not the right attach succeeded, at the piece's current position.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test matters because triangle13_3 belongs to this same set
                            ' and was just disabled at this exact spot. Without the test, the
                            ' piece would always collide with itself and every drop would be
                            ' rejected.
                            If triangle13_3.Top = ctrl4.Top And triangle13_3.Left = ctrl4.Left And ctrl4.Name <> "triangle13_3" Then
                                ' The piece ends enabled at triangle13_2's position. The drop is
                                ' abandoned before any exercise window or counter change.
                                triangle13_3.Enabled = True
                                triangle13_3.Top = triangle13_2.Top
                                triangle13_3.Left = triangle13_2.Left
                                triangle13_3.Enabled = True
                                GoTo fin
                            End If

                        End If
                    End If

                Next
            Next
        Next


        ' Only a completed right attach that survived the overlap check gets here. A new
        ' calculseul instance is created and shown on each accepted drop, and its fields are
        ' filled after Show.
        If trg1 = 1 Then

            Dim calculseul33 As New calculseul
            calculseul33.Show()
            ' Each value of operation writes its own sign: 1 gives "+", 2 "-", 3 "x" and 4 ":".
            ' Any other value leaves the row's numbers and sign as the new window created them.
            If operation = 1 Then
                calculseul33.chiffre1.Text = chiffre2d
                calculseul33.chiffre2.Text = chiffre1g
                calculseul33.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction and division, the operand that compares greater is shown first.
                ' For example, chiffre2d 3 against chiffre1g 7 is shown as 7 - 3.
                If chiffre2d > chiffre1g Then
                    calculseul33.chiffre1.Text = chiffre2d
                    calculseul33.chiffre2.Text = chiffre1g

                Else
                    calculseul33.chiffre1.Text = chiffre1g
                    calculseul33.chiffre2.Text = chiffre2d
                End If
                calculseul33.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd + 1 lies in [1, 3) and Int gives 1 or
                ' 2 with even odds. For example, Rnd 0.7 gives 2.4, so mul is 2 and the piece's
                ' own number is shown first. Randomize reseeds from the system timer before every
                ' draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul33.chiffre1.Text = chiffre2d
                    calculseul33.chiffre2.Text = chiffre1g
                Else
                    calculseul33.chiffre1.Text = chiffre1g
                    calculseul33.chiffre2.Text = chiffre2d
                End If
                calculseul33.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same ordering as subtraction, greater operand first, so the
                ' dividend is never the smaller of the two.
                If chiffre2d > chiffre1g Then
                    calculseul33.chiffre1.Text = chiffre2d
                    calculseul33.chiffre2.Text = chiffre1g
                Else
                    calculseul33.chiffre1.Text = chiffre1g
                    calculseul33.chiffre2.Text = chiffre2d
                End If
                calculseul33.signe1.Text = ":"
            End If
            'ensuite trd1

            If trd1 = 1 Then
                ' The second row appears only when the right-hand neighbour also matched. It pairs
                ' that neighbour's g number, chiffre3g, with chiffre1d under the same
                ' per-operation ordering rules as row one.
                If operation = 1 Then
                    calculseul33.chiffre3.Text = chiffre3g
                    calculseul33.chiffre4.Text = chiffre1d
                    calculseul33.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul33.chiffre3.Text = chiffre3g
                        calculseul33.chiffre4.Text = chiffre1d
                    Else
                        calculseul33.chiffre3.Text = chiffre1d
                        calculseul33.chiffre4.Text = chiffre3g

                    End If
                    calculseul33.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul33.chiffre3.Text = chiffre3g
                        calculseul33.chiffre4.Text = chiffre1d
                    Else
                        calculseul33.chiffre3.Text = chiffre1d
                        calculseul33.chiffre4.Text = chiffre3g

                    End If

                    calculseul33.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul33.chiffre3.Text = chiffre3g
                        calculseul33.chiffre4.Text = chiffre1d
                    Else
                        calculseul33.chiffre3.Text = chiffre1d
                        calculseul33.chiffre4.Text = chiffre3g

                    End If
                    calculseul33.signe2.Text = ":"
                End If

            End If

            'trh1
            If trh1 = 1 Then
                ' The third row pairs the number from the neighbour below, chiffre4h, with
                ' chiffre1b, using the same ordering rules.
                If operation = 1 Then
                    calculseul33.chiffre5.Text = chiffre4h
                    calculseul33.chiffre6.Text = chiffre1b
                    calculseul33.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseul33.chiffre5.Text = chiffre4h
                        calculseul33.chiffre6.Text = chiffre1b
                    Else
                        calculseul33.chiffre5.Text = chiffre1b
                        calculseul33.chiffre6.Text = chiffre4h

                    End If
                    calculseul33.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul33.chiffre5.Text = chiffre4h
                        calculseul33.chiffre6.Text = chiffre1b
                    Else
                        calculseul33.chiffre5.Text = chiffre1b
                        calculseul33.chiffre6.Text = chiffre4h

                    End If
                    calculseul33.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseul33.chiffre5.Text = chiffre4h
                        calculseul33.chiffre6.Text = chiffre1b
                    Else
                        calculseul33.chiffre5.Text = chiffre1b
                        calculseul33.chiffre6.Text = chiffre4h

                    End If
                    calculseul33.signe3.Text = ":"
                End If
            End If


            ' Rows without a matched neighbour are filled with "/" and have their answer box
            ' disabled, so only the rows built from real neighbours can be answered.
            If trd1 = 0 Then
                calculseul33.chiffre3.Text = "/"
                calculseul33.chiffre4.Text = "/"
                calculseul33.resultat2.Text = "/"
                calculseul33.resultat2.Enabled = False
            End If

            ' The same blanking applies to the third row when no neighbour below matched.
            If trh1 = 0 Then
                calculseul33.chiffre5.Text = "/"
                calculseul33.chiffre6.Text = "/"
                calculseul33.resultat3.Text = "/"
                calculseul33.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing, leaving the first
            ' row alone.
            If trd1 = 0 And trh1 = 0 Then
                calculseul33.total.Text = "/"
                calculseul33.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row's m labels get nombrechiffre followed by
            ' " x". Rows left blank keep their labels.
            If chiffremultiple = 1 Then
                calculseul33.m1.Text = nombrechiffre & " x"
                calculseul33.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul33.m3.Text = nombrechiffre & " x"
                    calculseul33.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul33.m5.Text = nombrechiffre & " x"
                    calculseul33.m6.Text = nombrechiffre & " x"
                End If
            End If


        End If
        'ensuite à gauche

        If trg1 = 0 Then
            ' Left-attach attempt, reached only when no placed piece was in range for the right
            ' attach. The target spot is 30 to the left of ctrl, and ctrl's g side must read
            ' colour 1 or 4.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < Me.socle1.Top - Me.triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: ctrl at Left 120, Top 205, with the piece released at
                                ' Left 95, Top 200, gives 95 - 90 = 5 and -5. Both are in range,
                                ' so the piece snaps to Left 90, Top 205.
                                If Me.triangle13_3.Top - ctrl.Top <= 10 And Me.triangle13_3.Top - ctrl.Top >= -10 And Me.triangle13_3.Left - (ctrl.Left - 30) <= 10 And Me.triangle13_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        Me.triangle13_3.Top = ctrl.Top
                                        Me.triangle13_3.Left = ctrl.Left - 30

                                        triangle13_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is never cleared in
                                        ' this handler, so its value outlives the drop.
                                        gauche = 1
                                    Else
                                        triangle13_3.Top = triangle13_2.Top
                                        triangle13_3.Left = triangle13_2.Left
                                        GoTo fin

                                    End If

                                End If
                            End If

                        End If

                    Next
                Next
            Next
            ' The side checks mirror the right attach, because the far neighbour now lies on the
            ' opposite side.
            If trg2 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The second neighbour for the left attach sits exactly 30
                                    ' further left. Its d side must read colour 2 or 4, and its
                                    ' number goes to chiffre3d.
                                    If triangle13_3.Left - 30 = ctrl2.Left And triangle13_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle13_3.Top = triangle13_2.Top
                                            triangle13_3.Left = triangle13_2.Left
                                            triangle13_3.Enabled = True
                                            GoTo fin

                                        End If
                                    End If

                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' The check below is the same as in the right attach. It writes the shared chiffre4h
            ' and the trh2 flag for this attempt.
            If trg2 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle13_3.Top + 53 = ctrl3.Top And triangle13_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle13_3.Top = triangle13_2.Top
                                            triangle13_3.Left = triangle13_2.Left
                                            triangle13_3.Enabled = True
                                            GoTo fin
                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' The earlier overlap check ran before this snap moved the piece, so it is repeated at
            ' the new position.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle13_3.Top = ctrl4.Top And triangle13_3.Left = ctrl4.Left And ctrl4.Name <> "triangle13_3" Then
                                    triangle13_3.Enabled = True
                                    triangle13_3.Top = triangle13_2.Top
                                    triangle13_3.Left = triangle13_2.Left
                                    triangle13_3.Enabled = True
                                    GoTo fin
                                End If

                            End If
                        End If

                    Next
                Next
            Next
            ' The window layout is the same as for the right attach with the sides swapped. Row
            ' one pairs chiffre2g with chiffre1d, and row two pairs chiffre3d with chiffre1g.
            If trg2 = 1 Then
                ' A separate calculseul instance is created for this path; the windows from
                ' earlier drops stay open independently.
                Dim calculseul31 As New calculseul
                calculseul31.Show()
                If operation = 1 Then
                    calculseul31.chiffre1.Text = chiffre2g
                    calculseul31.chiffre2.Text = chiffre1d
                    calculseul31.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul31.chiffre1.Text = chiffre2g
                        calculseul31.chiffre2.Text = chiffre1d
                    Else
                        calculseul31.chiffre1.Text = chiffre1d
                        calculseul31.chiffre2.Text = chiffre2g
                    End If

                    calculseul31.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul31.chiffre1.Text = chiffre2g
                        calculseul31.chiffre2.Text = chiffre1d
                    Else
                        calculseul31.chiffre1.Text = chiffre1d
                        calculseul31.chiffre2.Text = chiffre2g

                    End If
                    calculseul31.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul31.chiffre1.Text = chiffre2g
                        calculseul31.chiffre2.Text = chiffre1d
                    Else
                        calculseul31.chiffre1.Text = chiffre1d
                        calculseul31.chiffre2.Text = chiffre2g
                    End If

                    calculseul31.signe1.Text = ":"
                End If
                'ensuite trd2

                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul31.chiffre3.Text = chiffre3d
                        calculseul31.chiffre4.Text = chiffre1g
                        calculseul31.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul31.chiffre3.Text = chiffre3d
                            calculseul31.chiffre4.Text = chiffre1g
                        Else
                            calculseul31.chiffre3.Text = chiffre1g
                            calculseul31.chiffre4.Text = chiffre3d

                        End If
                        calculseul31.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul31.chiffre3.Text = chiffre3d
                            calculseul31.chiffre4.Text = chiffre1g
                        Else
                            calculseul31.chiffre3.Text = chiffre1g
                            calculseul31.chiffre4.Text = chiffre3d

                        End If

                        calculseul31.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul31.chiffre3.Text = chiffre3d
                            calculseul31.chiffre4.Text = chiffre1g
                        Else
                            calculseul31.chiffre3.Text = chiffre1g
                            calculseul31.chiffre4.Text = chiffre3d

                        End If
                        calculseul31.signe2.Text = ":"
                    End If
                End If
                'trh2
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul31.chiffre5.Text = chiffre4h
                        calculseul31.chiffre6.Text = chiffre1b
                        calculseul31.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul31.chiffre5.Text = chiffre4h
                            calculseul31.chiffre6.Text = chiffre1b
                        Else
                            calculseul31.chiffre5.Text = chiffre1b
                            calculseul31.chiffre6.Text = chiffre4h
                        End If

                        calculseul31.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul31.chiffre5.Text = chiffre4h
                            calculseul31.chiffre6.Text = chiffre1b
                        Else
                            calculseul31.chiffre5.Text = chiffre1b
                            calculseul31.chiffre6.Text = chiffre4h

                        End If
                        calculseul31.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul31.chiffre5.Text = chiffre4h
                            calculseul31.chiffre6.Text = chiffre1b
                        Else
                            calculseul31.chiffre5.Text = chiffre1b
                            calculseul31.chiffre6.Text = chiffre4h
                        End If
                        calculseul31.signe3.Text = ":"
                    End If
                End If
                ' Unmatched rows are blanked with "/" and their boxes disabled, as in the
                ' right-attach window.
                If trd2 = 0 Then
                    calculseul31.chiffre3.Text = "/"
                    calculseul31.chiffre4.Text = "/"
                    calculseul31.resultat2.Text = "/"
                    calculseul31.resultat2.Enabled = False

                End If

                If trh2 = 0 Then
                    calculseul31.chiffre5.Text = "/"
                    calculseul31.chiffre6.Text = "/"
                    calculseul31.resultat3.Text = "/"
                    calculseul31.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul31.total.Text = "/"
                    calculseul31.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul31.m1.Text = nombrechiffre & " x"
                    calculseul31.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul31.m3.Text = nombrechiffre & " x"
                        calculseul31.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul31.m5.Text = nombrechiffre & " x"
                        calculseul31.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If

        End If
        ' Above-attach attempt, reached only when neither side attach found a piece in range. The
        ' target spot is 53 above ctrl, and ctrl's h side must read colour 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then

                            ' The same height limit against socle1 applies, so pieces resting low
                            ' near the base are not targets.
                            If ctrl.Enabled = False And ctrl.Top < Me.socle1.Top - Me.triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The expression reads (Top - ctrl.Top) + 53, so it is zero when
                                ' the piece sits exactly 53 above ctrl. Example: ctrl.Top 205 and
                                ' a release at Top 150 gives -2, which is in range, so the piece
                                ' snaps to Top 152.
                                If Me.triangle13_3.Top - ctrl.Top + 53 <= 10 And Me.triangle13_3.Top - ctrl.Top + 53 >= -10 And Me.triangle13_3.Left - ctrl.Left <= 10 And Me.triangle13_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Placing the piece 53 above ctrl is the same offset that
                                        ' the below-neighbour checks in the other attempts look
                                        ' for.
                                        Me.triangle13_3.Top = ctrl.Top - 53
                                        Me.triangle13_3.Left = ctrl.Left

                                        triangle13_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle13_3.Top = triangle13_2.Top
                                        triangle13_3.Left = triangle13_2.Left
                                        GoTo fin

                                    End If

                                End If
                            End If

                        End If

                    Next
                Next
            Next
            ' After an above attach, the neighbours beside the piece are checked at exact
            ' positions.
            If trg3 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' A placed piece exactly 30 to the left must show colour 2 or
                                    ' 4 on its d side. It supplies chiffre3d and sets trd3.
                                    If triangle13_3.Left - 30 = ctrl2.Left And triangle13_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle13_3.Top = triangle13_2.Top
                                            triangle13_3.Left = triangle13_2.Left
                                            triangle13_3.Enabled = True
                                            GoTo fin

                                        End If
                                    End If

                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' A second side check follows. A mismatch here also resets and re-enables the piece.
            If trg3 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' A placed piece exactly 30 to the right must show colour 1 or
                                    ' 4 on its g side; any other colour undoes the placement.
                                    If triangle13_3.Left + 30 = ctrl3.Left And triangle13_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle13_3.Top = triangle13_2.Top
                                            triangle13_3.Left = triangle13_2.Left
                                            triangle13_3.Enabled = True
                                            GoTo fin

                                        End If
                                    End If

                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' Overlap check at the position chosen by the above attach, which may differ from
            ' where either earlier check looked.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle13_3.Top = ctrl4.Top And triangle13_3.Left = ctrl4.Left And ctrl4.Name <> "triangle13_3" Then
                                    triangle13_3.Enabled = True
                                    triangle13_3.Top = triangle13_2.Top
                                    triangle13_3.Left = triangle13_2.Left
                                    triangle13_3.Enabled = True
                                    GoTo fin
                                End If

                            End If
                        End If

                    Next
                Next
            Next
            ' Row one of this window pairs chiffre2h, the number from the piece below, with
            ' chiffre1b.
            If trg3 = 1 Then
                Dim calculseul32 As New calculseul
                calculseul32.Show()
                ' Operand ordering and the random swap for multiplication follow the same rules as
                ' in the other two windows.
                If operation = 1 Then
                    calculseul32.chiffre1.Text = chiffre2h
                    calculseul32.chiffre2.Text = chiffre1b
                    calculseul32.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculseul32.chiffre1.Text = chiffre2h
                        calculseul32.chiffre2.Text = chiffre1b
                    Else
                        calculseul32.chiffre1.Text = chiffre1b
                        calculseul32.chiffre2.Text = chiffre2h
                    End If
                    calculseul32.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul32.chiffre1.Text = chiffre2h
                        calculseul32.chiffre2.Text = chiffre1b
                    Else
                        calculseul32.chiffre1.Text = chiffre1b
                        calculseul32.chiffre2.Text = chiffre2h

                    End If
                    calculseul32.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseul32.chiffre1.Text = chiffre2h
                        calculseul32.chiffre2.Text = chiffre1b
                    Else
                        calculseul32.chiffre1.Text = chiffre1b
                        calculseul32.chiffre2.Text = chiffre2h
                    End If

                    calculseul32.signe1.Text = ":"
                End If
                'ensuite trd3
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul32.chiffre3.Text = chiffre3d
                        calculseul32.chiffre4.Text = chiffre1g
                        calculseul32.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul32.chiffre3.Text = chiffre3d
                            calculseul32.chiffre4.Text = chiffre1g
                        Else
                            calculseul32.chiffre3.Text = chiffre1g
                            calculseul32.chiffre4.Text = chiffre3d
                        End If

                        calculseul32.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul32.chiffre3.Text = chiffre3d
                            calculseul32.chiffre4.Text = chiffre1g
                        Else
                            calculseul32.chiffre3.Text = chiffre1g
                            calculseul32.chiffre4.Text = chiffre3d

                        End If

                        calculseul32.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul32.chiffre3.Text = chiffre3d
                            calculseul32.chiffre4.Text = chiffre1g
                        Else
                            calculseul32.chiffre3.Text = chiffre1g
                            calculseul32.chiffre4.Text = chiffre3d
                        End If

                        calculseul32.signe2.Text = ":"
                    End If

                End If

                'trh3
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul32.chiffre5.Text = chiffre4h
                        calculseul32.chiffre6.Text = chiffre1b
                        calculseul32.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul32.chiffre5.Text = chiffre4h
                            calculseul32.chiffre6.Text = chiffre1b
                        Else
                            calculseul32.chiffre5.Text = chiffre1b
                            calculseul32.chiffre6.Text = chiffre4h
                        End If
                        calculseul32.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul32.chiffre5.Text = chiffre4h
                            calculseul32.chiffre6.Text = chiffre1b
                        Else
                            calculseul32.chiffre5.Text = chiffre1b
                            calculseul32.chiffre6.Text = chiffre4h

                        End If
                        calculseul32.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseul32.chiffre5.Text = chiffre4h
                            calculseul32.chiffre6.Text = chiffre1b
                        Else
                            calculseul32.chiffre5.Text = chiffre1b
                            calculseul32.chiffre6.Text = chiffre4h
                        End If
                        calculseul32.signe3.Text = ":"
                    End If
                End If
                ' Blank rows get "/" and disabled boxes, and the total is disabled only when both
                ' extra rows are blank.
                If trd3 = 0 Then
                    calculseul32.chiffre3.Text = "/"
                    calculseul32.chiffre4.Text = "/"
                    calculseul32.resultat2.Text = "/"
                    calculseul32.resultat2.Enabled = False

                End If

                If trh3 = 0 Then
                    calculseul32.chiffre5.Text = "/"
                    calculseul32.chiffre6.Text = "/"
                    calculseul32.resultat3.Text = "/"
                    calculseul32.resultat3.Enabled = False

                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul32.total.Text = "/"
                    calculseul32.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul32.m1.Text = nombrechiffre & " x"
                    calculseul32.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul32.m3.Text = nombrechiffre & " x"
                        calculseul32.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul32.m5.Text = nombrechiffre & " x"
                        calculseul32.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If
        ' The counter advances once per accepted drop, whichever attempt succeeded. Rejections
        ' jump to fin and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' If no attempt came within range of a placed piece, the piece returns to triangle13_2's
        ' position. Its Enabled state is left unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle13_3.Top = triangle13_2.Top
            triangle13_3.Left = triangle13_2.Left
        End If
' Every rejection path lands here after its own position reset, skipping the exercise window and
' the counter.
fin:
    End Sub
End Class
