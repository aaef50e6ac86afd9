' Handles the mouse release of the draggable piece triangle34_6 on Panel1. It tries to snap the
' piece beside or under a piece already fixed on the board, checks every edge that touches a
' neighbour, and on success opens a calculseul window with one arithmetic row per matched edge.
' Three placement modes are tried in order and exclude each other: anchored on the left, anchored
' on the right, then anchored above. Each mode runs a tolerant search for an anchor, exact
' searches for the two other neighbours, a check that the slot is not already taken, and then
' fills the window. Steps pass results through the tr* flags and chiffre* values, and keys are set
' in couleur1 or chiffre before couleur_triangle or chiffrage is called. Any rejected edge sends
' the piece back onto triangle34_1 and leaves the handler, while a completed placement leaves the
' piece disabled and raises compteurtriangle.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    Private Sub triangle34_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle34_6.MouseUpEvent
        ' One window variable per placement mode; at most one window is created per release,
        ' because mode 2 runs only when mode 1 found no anchor and mode 3 only when neither did.
        Dim calculs1, calculs2, calculs3 As calculseul

        ' The right button hides this piece and brings triangle34_1 to the front. The handler leaves
        ' here, so the snapping checks below do not run on triangle34_6.
        If e.button = 2 Then
            triangle34_6.Visible = False
            triangle34_1.Visible = True
            triangle34_1.BringToFront()
            Exit Sub
        End If

        ' Button 1 ends the drag by clearing _mouseDown. Any button other than 2 still falls
        ' through to the snapping logic below, even one that leaves _mouseDown untouched.
        If e.button = 1 Then _mouseDown = False

        ' All nine edge flags are cleared at the start, so every later test sees only matches
        ' found during this release. The final return-to-start test and the counter depend on
        ' trg1, trg2 and trg3 being zero unless set here.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The numbers on this piece's own edges, as the pairings below show: g is the left side
        ' (8), d the right side (2) and h the top side (3). Each one becomes the second operand
        ' against the value read from the neighbour edge that touches it; for example, a left
        ' anchor's d value is paired with chiffre1g.
        chiffre1g = 8
        chiffre1d = 2
        chiffre1h = 3

        ' Mode 1 looks for a fixed piece with suffix 1, 3 or 5 that this piece should sit 30 px to
        ' the right of. Each candidate name is found by scanning all of Panel1.Controls, so one
        ' search walks the panel 61 × 3 times.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                ' Builds names such as triangle12_3; only odd suffixes are anchor candidates in
                ' these searches, while even suffixes are checked later for occupancy.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control marks a piece already fixed on the board. The height
                        ' test accepts only drops whose Top lies at least one triangle1_1 height
                        ' above socle1, so a release on or near the base never snaps; the
                        ' neighbour searches below do not apply this guard.
                        If ctrl.Enabled = False And triangle34_6.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 drops the eight-letter prefix, so triangle12_3
                            ' gives the key coul12_3d, and the length 12 simply takes the rest of
                            ' the name. Suffix d selects the anchor's right edge. couleur_triangle
                            ' takes no arguments: the key is placed in couleur1 first and couleur
                            ' is tested after the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' Tolerance box of ±10 px around the snap point (ctrl.Left + 30,
                            ' ctrl.Top). Example: an anchor at Left 100, Top 200 and a release at
                            ' Left 137, Top 195 give 137 − 130 = 7 and 195 − 200 = −5, both
                            ' inside, so the piece snaps to Left 130, Top 200.
                            If triangle34_6.Top - ctrl.Top <= 10 And triangle34_6.Top - ctrl.Top >= -10 And triangle34_6.Left - (ctrl.Left + 30) <= 10 And triangle34_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' A couleur of 1 or 4 accepts the anchor's right edge. Any other
                                ' value rejects the drop: the piece goes back onto triangle34_1
                                ' and the handler ends, so no window opens and the counter stays
                                ' as it is.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage also reads its input from a shared value: the same
                                    ' key goes into chiffre, and the number for that edge is read
                                    ' back from chiffred into chiffre2d, the first operand of row
                                    ' 1.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping to exact coordinates lets the neighbour and
                                    ' occupancy checks below compare positions with strict
                                    ' equality. Disabling the piece marks it as fixed, like the
                                    ' anchors it is matched against, and makes it skip modes 2 and
                                    ' 3 through trg1.
                                    triangle34_6.Top = ctrl.Top
                                    triangle34_6.Left = ctrl.Left + 30
                                    triangle34_6.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle34_6.Top = triangle34_1.Top
                                    triangle34_6.Left = triangle34_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If

                Next ctrl
            Next

        Next

        '################################### A droite

        If trg1 = 1 Then

            ' Right-hand neighbour for mode 1: a fixed odd-suffix piece exactly 30 px to the right
            ' on the same row. Exact equality works only because the piece was just snapped; no
            ' tolerance and no height guard apply here.
            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' Suffix g reads the neighbour's left edge, the one touching this
                                ' piece's d side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()


                                ' With the piece at Left 130 after the snap, only a fixed piece at
                                ' exactly Left 160 on the same Top qualifies.
                                If triangle34_6.Left + 30 = ctrl2.Left And triangle34_6.Top = ctrl2.Top Then

                                    ' A couleur of 2 or 4 accepts the edge, and chiffreg becomes
                                    ' chiffre3g, later paired with chiffre1d (2). On rejection the
                                    ' piece, already disabled by the snap, is enabled again and
                                    ' sent back to triangle34_1, and the handler ends before any
                                    ' window opens.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle34_6.Top = triangle34_1.Top
                                        triangle34_6.Left = triangle34_1.Left
                                        triangle34_6.Enabled = True
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If

                    Next ctrl2
                Next
            Next
        End If
        '##################################################### A DROITE + 1 lign

        If trg1 = 1 Then

            ' Neighbour above for mode 1: a fixed piece at the same Left whose Top is exactly 53
            ' px higher; 53 is the vertical offset between rows used throughout this handler.
            For f = 1 To 61

                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                ' Suffix b reads the upper piece's bottom edge, which meets this
                                ' piece's h side. A couleur of 3 or 4 accepts it, and chiffreb
                                ' becomes chiffre4b, later paired with chiffre1h (3).
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()


                                ' With the piece at Top 200, the piece above must have Top 147
                                ' exactly.
                                If triangle34_6.Top - 53 = ctrl3.Top And triangle34_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle34_6.Top = triangle34_1.Top
                                        triangle34_6.Left = triangle34_1.Left
                                        triangle34_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next ctrl3
                Next

            Next

        End If
        '########################################################################### Reinitialiser
        For h = 1 To 61
            ' Occupancy check over the even suffixes 2, 4 and 6, the family triangle34_6 belongs
            ' to. If a fixed one already sits at exactly this position, the drop is cancelled
            ' before any window is created or the counter changes. It runs even when nothing
            ' snapped; then only an exact coincidence of coordinates can trigger it.
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' Exact coordinates are enough because fixed pieces sit on snapped
                            ' positions. The name test stops the piece from matching itself, since
                            ' it is also disabled after a snap.
                            If triangle34_6.Top = ctrl4.Top And triangle34_6.Left = ctrl4.Left And ctrl4.Name <> "triangle34_6" Then
                                triangle34_6.Enabled = True
                                triangle34_6.Top = triangle34_1.Top
                                triangle34_6.Left = triangle34_1.Left
                                triangle34_6.Enabled = True

                                Exit Sub

                            End If
                        End If
                    End If
                Next ctrl4
            Next
        Next

        '###########################################################

        If trg1 = 1 Then
            ' Mode 1 window. Row 1 pairs the left anchor's chiffre2d with chiffre1g, row 2 pairs
            ' the right neighbour's chiffre3g with chiffre1d, and row 3 pairs the upper
            ' neighbour's chiffre4b with chiffre1h. The window is shown first and its labels are
            ' filled afterwards.
            calculs1 = New calculseul
            calculs1.Show()

            ' operation chooses the sign. 1 (addition) keeps the neighbour first. 2 (subtraction)
            ' and 4 (division) put the larger number first: with a neighbour value of 5 and
            ' chiffre1g = 8, subtraction shows 8 - 5. 3 (multiplication) picks the order at
            ' random. Values are written straight into the Text properties.
            If operation = 1 Then
                calculs1.chiffre1.Text = chiffre2d
                calculs1.chiffre2.Text = chiffre1g
                calculs1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' On a tie the Else branch puts chiffre1g first, which shows the same pair either
                ' way.
                If chiffre2d > chiffre1g Then
                    calculs1.chiffre1.Text = chiffre2d
                    calculs1.chiffre2.Text = chiffre1g
                Else
                    calculs1.chiffre1.Text = chiffre1g
                    calculs1.chiffre2.Text = chiffre2d
                End If
                calculs1.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd lies in [0, 1), so 2 * Rnd() + 1
                ' lies in [1, 3) and Int gives 1 or 2 with about even odds: 1 keeps the neighbour
                ' first and 2 swaps the operands.
                Randomize()
                mul = Int(((2 * Rnd()) + 1))
                If mul = 1 Then
                    calculs1.chiffre1.Text = chiffre2d
                    calculs1.chiffre2.Text = chiffre1g
                Else
                    calculs1.chiffre1.Text = chiffre1g
                    calculs1.chiffre2.Text = chiffre2d
                End If
                calculs1.signe1.Text = "x"
            ElseIf operation = 4 Then

                ' Division uses the subtraction rule: larger operand first, with chiffre1g first
                ' on a tie.
                If chiffre2d > chiffre1g Then
                    calculs1.chiffre1.Text = chiffre2d
                    calculs1.chiffre2.Text = chiffre1g
                Else
                    calculs1.chiffre1.Text = chiffre1g
                    calculs1.chiffre2.Text = chiffre2d
                End If
                calculs1.signe1.Text = ":"
            End If


            ' Row 2 is filled only when the right-hand neighbour matched, using the same
            ' per-operation ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculs1.chiffre3.Text = chiffre3g
                    calculs1.chiffre4.Text = chiffre1d
                    calculs1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculs1.chiffre3.Text = chiffre3g
                        calculs1.chiffre4.Text = chiffre1d
                    Else
                        calculs1.chiffre3.Text = chiffre1d
                        calculs1.chiffre4.Text = chiffre3g
                    End If
                    calculs1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Each row draws its own random order, so rows of one window can differ.
                    mul = Int(((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calculs1.chiffre3.Text = chiffre3g
                        calculs1.chiffre4.Text = chiffre1d
                    Else
                        calculs1.chiffre3.Text = chiffre1d
                        calculs1.chiffre4.Text = chiffre3g
                    End If
                    calculs1.signe2.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calculs1.chiffre3.Text = chiffre3g
                        calculs1.chiffre4.Text = chiffre1d
                    Else
                        calculs1.chiffre3.Text = chiffre1d
                        calculs1.chiffre4.Text = chiffre3g
                    End If
                    calculs1.signe2.Text = ":"
                End If
            End If

            ' Row 3 is filled only when a piece above matched, pairing chiffre4b with chiffre1h
            ' under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculs1.chiffre5.Text = chiffre4b
                    calculs1.chiffre6.Text = chiffre1h
                    calculs1.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then
                        calculs1.chiffre5.Text = chiffre4b
                        calculs1.chiffre6.Text = chiffre1h
                    Else
                        calculs1.chiffre5.Text = chiffre1h
                        calculs1.chiffre6.Text = chiffre4b
                    End If
                    calculs1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calculs1.chiffre5.Text = chiffre4b
                        calculs1.chiffre6.Text = chiffre1h
                    Else
                        calculs1.chiffre5.Text = chiffre1h
                        calculs1.chiffre6.Text = chiffre4b
                    End If
                    calculs1.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then
                        calculs1.chiffre5.Text = chiffre4b
                        calculs1.chiffre6.Text = chiffre1h
                    Else
                        calculs1.chiffre5.Text = chiffre1h
                        calculs1.chiffre6.Text = chiffre4b
                    End If
                    calculs1.signe3.Text = ":"
                End If
            End If

            ' Rows with no matched neighbour show '/' and their result box is disabled, so only
            ' rows built from real edges can take an answer.
            If trd1 = 0 Then
                calculs1.chiffre3.Text = "/"
                calculs1.chiffre4.Text = "/"
                calculs1.resultat2.Text = "/"
                calculs1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculs1.chiffre5.Text = "/"
                calculs1.chiffre6.Text = "/"
                calculs1.resultat3.Text = "/"
                calculs1.resultat3.Enabled = False
            End If
            ' With neither extra row matched, the total box is disabled as well, leaving row 1 as
            ' the only active row.
            If trd1 = 0 And trh1 = 0 Then
                calculs1.total.Text = "/"
                calculs1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled operand gets a label of nombrechiffre
            ' followed by ' x', for example '10 x' when nombrechiffre is 10. Rows 2 and 3 get the
            ' label only when their neighbour matched.
            If chiffremultiple = 1 Then
                calculs1.m1.Text = nombrechiffre & " x"
                calculs1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculs1.m3.Text = nombrechiffre & " x"
                    calculs1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculs1.m5.Text = nombrechiffre & " x"
                    calculs1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        '####################################################################################  AUTRE SENS

        If trg1 = 0 Then

            ' Mode 2, tried only when mode 1 found no anchor. The piece goes 30 px to the left of
            ' a fixed piece and uses the anchor's left edge (suffix g, couleur 2 or 4) against
            ' this piece's d side. The height guard and the reject path work as in mode 1.
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle34_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The snap point is (ctrl.Left − 30, ctrl.Top): an anchor at Left
                                ' 100 accepts releases with Left from 60 to 80 and places the
                                ' piece at 70, with Top within ±10 of the anchor's.
                                If triangle34_6.Top - ctrl.Top <= 10 And triangle34_6.Top - ctrl.Top >= -10 And triangle34_6.Left - (ctrl.Left - 30) <= 10 And triangle34_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g is the row 1 operand in this mode, paired
                                        ' later with chiffre1d (2).
                                        chiffre2g = chiffreg

                                        triangle34_6.Top = ctrl.Top
                                        triangle34_6.Left = ctrl.Left - 30
                                        triangle34_6.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle34_6.Top = triangle34_1.Top
                                        triangle34_6.Left = triangle34_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next ctrl
                Next
            Next

            If trg2 = 1 Then

                ' Left-hand neighbour for mode 2: a fixed piece exactly 30 px to the left on the
                ' same row. It is read through its right edge (suffix d, couleur 1 or 4) into
                ' chiffre3d, later paired with chiffre1g (8).
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' With the piece at Left 70, only a fixed piece at exactly
                                    ' Left 40 on the same Top qualifies.
                                    If triangle34_6.Left - 30 = ctrl2.Left And triangle34_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle34_6.Top = triangle34_1.Top
                                            triangle34_6.Left = triangle34_1.Left
                                            triangle34_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next ctrl2
                    Next
                Next
            End If
            '##################################################### A DROITE + 1 lign

            If trg2 = 1 Then

                ' Neighbour above for mode 2, checked as in mode 1: same Left, exactly 53 px
                ' higher, and bottom edge b with couleur 3 or 4 feeding chiffre4b.
                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle34_6.Top - 53 = ctrl3.Top And triangle34_6.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle34_6.Top = triangle34_1.Top
                                            triangle34_6.Left = triangle34_1.Left
                                            triangle34_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next ctrl3
                    Next

                Next

            End If
            '########################################################################### Reinitialiser
            For h = 1 To 61
                ' The same occupancy check as mode 1, reached only when mode 1 found no anchor.
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle34_6.Top = ctrl4.Top And triangle34_6.Left = ctrl4.Left And ctrl4.Name <> "triangle34_6" Then
                                    triangle34_6.Enabled = True
                                    triangle34_6.Top = triangle34_1.Top
                                    triangle34_6.Left = triangle34_1.Left
                                    triangle34_6.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next
            Next

            '###########################################################

            If trg2 = 1 Then
                ' Mode 2 window. Row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d with
                ' chiffre1g, and row 3 pairs chiffre4b with chiffre1h, with the same sign and
                ' ordering rules as the mode 1 window.
                calculs2 = New calculseul
                calculs2.Show()
                If operation = 1 Then
                    calculs2.chiffre1.Text = chiffre2g
                    calculs2.chiffre2.Text = chiffre1d
                    calculs2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculs2.chiffre1.Text = chiffre2g
                        calculs2.chiffre2.Text = chiffre1d
                    Else
                        calculs2.chiffre1.Text = chiffre1d
                        calculs2.chiffre2.Text = chiffre2g
                    End If
                    calculs2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calculs2.chiffre1.Text = chiffre2g
                        calculs2.chiffre2.Text = chiffre1d
                    Else
                        calculs2.chiffre1.Text = chiffre1d
                        calculs2.chiffre2.Text = chiffre2g
                    End If
                    calculs2.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calculs2.chiffre1.Text = chiffre2g
                        calculs2.chiffre2.Text = chiffre1d
                    Else
                        calculs2.chiffre1.Text = chiffre1d
                        calculs2.chiffre2.Text = chiffre2g
                    End If
                    calculs2.signe1.Text = ":"
                End If

                ' Row 2 exists only when a left-hand neighbour matched in this mode.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculs2.chiffre3.Text = chiffre3d
                        calculs2.chiffre4.Text = chiffre1g
                        calculs2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculs2.chiffre3.Text = chiffre3d
                            calculs2.chiffre4.Text = chiffre1g
                        Else
                            calculs2.chiffre3.Text = chiffre1g
                            calculs2.chiffre4.Text = chiffre3d
                        End If
                        calculs2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calculs2.chiffre3.Text = chiffre3d
                            calculs2.chiffre4.Text = chiffre1g
                        Else
                            calculs2.chiffre3.Text = chiffre1g
                            calculs2.chiffre4.Text = chiffre3d
                        End If
                        calculs2.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calculs2.chiffre3.Text = chiffre3d
                            calculs2.chiffre4.Text = chiffre1g
                        Else
                            calculs2.chiffre3.Text = chiffre1g
                            calculs2.chiffre4.Text = chiffre3d
                        End If
                        calculs2.signe2.Text = ":"
                    End If
                End If

                ' Row 3 exists only when a piece above matched in this mode.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculs2.chiffre5.Text = chiffre4b
                        calculs2.chiffre6.Text = chiffre1h
                        calculs2.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            calculs2.chiffre5.Text = chiffre4b
                            calculs2.chiffre6.Text = chiffre1h
                        Else
                            calculs2.chiffre5.Text = chiffre1h
                            calculs2.chiffre6.Text = chiffre4b
                        End If
                        calculs2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calculs2.chiffre5.Text = chiffre4b
                            calculs2.chiffre6.Text = chiffre1h
                        Else
                            calculs2.chiffre5.Text = chiffre1h
                            calculs2.chiffre6.Text = chiffre4b
                        End If
                        calculs2.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            calculs2.chiffre5.Text = chiffre4b
                            calculs2.chiffre6.Text = chiffre1h
                        Else
                            calculs2.chiffre5.Text = chiffre1h
                            calculs2.chiffre6.Text = chiffre4b
                        End If
                        calculs2.signe3.Text = ":"
                    End If
                End If

                ' Unmatched rows are blanked with '/' and their result boxes disabled, as in mode
                ' 1.
                If trd2 = 0 Then
                    calculs2.chiffre3.Text = "/"
                    calculs2.chiffre4.Text = "/"
                    calculs2.resultat2.Text = "/"
                    calculs2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculs2.chiffre5.Text = "/"
                    calculs2.chiffre6.Text = "/"
                    calculs2.resultat3.Text = "/"
                    calculs2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculs2.total.Text = "/"
                    calculs2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculs2.m1.Text = nombrechiffre & " x"
                    calculs2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculs2.m3.Text = nombrechiffre & " x"
                        calculs2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculs2.m5.Text = nombrechiffre & " x"
                        calculs2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If


        '##########################################################################  -1 Ligne

        If trg1 = 0 And trg2 = 0 Then

            ' Mode 3, tried only when neither side anchor matched. The piece sits directly under a
            ' fixed piece, 53 px lower at the same Left, and uses the anchor's bottom edge (suffix
            ' b, couleur 3 or 4) against this piece's h side.
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle34_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The snap point is (ctrl.Left, ctrl.Top + 53): an anchor at Top
                                ' 200 accepts releases with Top from 243 to 263 and places the
                                ' piece at 253, with Left within ±10 of the anchor's.
                                If triangle34_6.Top - ctrl.Top - 53 <= 10 And triangle34_6.Top - ctrl.Top - 53 >= -10 And triangle34_6.Left - ctrl.Left <= 10 And triangle34_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' chiffre2b, the row 1 operand here, will be paired with
                                        ' chiffre1h (3).
                                        triangle34_6.Top = ctrl.Top + 53
                                        triangle34_6.Left = ctrl.Left
                                        triangle34_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle34_6.Top = triangle34_1.Top
                                        triangle34_6.Left = triangle34_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next ctrl
                Next
            Next

            If trg3 = 1 Then

                ' Left-hand neighbour for mode 3: exactly 30 px left on the same row, read through
                ' its right edge (suffix d, couleur 1 or 4) into chiffre3d and flagged by trd3.
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle34_6.Left - 30 = ctrl2.Left And triangle34_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle34_6.Top = triangle34_1.Top
                                            triangle34_6.Left = triangle34_1.Left
                                            triangle34_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next ctrl2
                    Next
                Next
            End If

            If trg3 = 1 Then

                ' Right-hand neighbour for mode 3: exactly 30 px right on the same row, read
                ' through its left edge (suffix g, couleur 2 or 4) into chiffre4g. In this mode
                ' trh3 marks this right-hand match; no piece above is checked.
                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle34_6.Left + 30 = ctrl3.Left And triangle34_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle34_6.Top = triangle34_1.Top
                                            triangle34_6.Left = triangle34_1.Left
                                            triangle34_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next ctrl3
                    Next

                Next

            End If

            '########################################################################### Reinitialiser
            For h = 1 To 61
                ' The same occupancy check, reached only when neither side anchor matched.
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                ' A match here cancels the mode 3 placement, including any
                                ' neighbour values already read into chiffre3d or chiffre4g.
                                If triangle34_6.Top = ctrl4.Top And triangle34_6.Left = ctrl4.Left And ctrl4.Name <> "triangle34_6" Then
                                    triangle34_6.Enabled = True
                                    triangle34_6.Top = triangle34_1.Top
                                    triangle34_6.Left = triangle34_1.Left
                                    triangle34_6.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next ctrl4
                Next
            Next


            '###########################################################

            If trg3 = 1 Then
                ' Mode 3 window. Row 1 pairs chiffre2b with chiffre1h, row 2 pairs the left
                ' neighbour's chiffre3d with chiffre1g, and row 3 pairs the right neighbour's
                ' chiffre4g with chiffre1d.
                calculs3 = New calculseul
                calculs3.Show()

                If operation = 1 Then
                    calculs3.chiffre1.Text = chiffre2b
                    calculs3.chiffre2.Text = chiffre1h
                    calculs3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculs3.chiffre1.Text = chiffre2b
                        calculs3.chiffre2.Text = chiffre1h
                    Else
                        calculs3.chiffre1.Text = chiffre1h
                        calculs3.chiffre2.Text = chiffre2b
                    End If
                    calculs3.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(((2 * Rnd()) + 1))
                    If mul = 1 Then
                        calculs3.chiffre1.Text = chiffre2b
                        calculs3.chiffre2.Text = chiffre1h
                    Else
                        calculs3.chiffre1.Text = chiffre1h
                        calculs3.chiffre2.Text = chiffre2b
                    End If
                    calculs3.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        calculs3.chiffre1.Text = chiffre2b
                        calculs3.chiffre2.Text = chiffre1h
                    Else
                        calculs3.chiffre1.Text = chiffre1h
                        calculs3.chiffre2.Text = chiffre2b
                    End If
                    calculs3.signe1.Text = ":"
                End If

                ' Row 2 exists only when a left-hand neighbour matched in this mode.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculs3.chiffre3.Text = chiffre3d
                        calculs3.chiffre4.Text = chiffre1g
                        calculs3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculs3.chiffre3.Text = chiffre3d
                            calculs3.chiffre4.Text = chiffre1g
                        Else
                            calculs3.chiffre3.Text = chiffre1g
                            calculs3.chiffre4.Text = chiffre3d
                        End If
                        calculs3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calculs3.chiffre3.Text = chiffre3d
                            calculs3.chiffre4.Text = chiffre1g
                        Else
                            calculs3.chiffre3.Text = chiffre1g
                            calculs3.chiffre4.Text = chiffre3d
                        End If
                        calculs3.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calculs3.chiffre3.Text = chiffre3d
                            calculs3.chiffre4.Text = chiffre1g
                        Else
                            calculs3.chiffre3.Text = chiffre1g
                            calculs3.chiffre4.Text = chiffre3d
                        End If
                        calculs3.signe2.Text = ":"
                    End If

                End If

                ' Row 3 comes from the right-hand neighbour in this mode, under the same ordering
                ' rules.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculs3.chiffre5.Text = chiffre4g
                        calculs3.chiffre6.Text = chiffre1d
                        calculs3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculs3.chiffre5.Text = chiffre4g
                            calculs3.chiffre6.Text = chiffre1d
                        Else
                            calculs3.chiffre5.Text = chiffre1d
                            calculs3.chiffre6.Text = chiffre4g
                        End If
                        calculs3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(((2 * Rnd()) + 1))
                        If mul = 1 Then
                            calculs3.chiffre5.Text = chiffre4g
                            calculs3.chiffre6.Text = chiffre1d
                        Else
                            calculs3.chiffre5.Text = chiffre1d
                            calculs3.chiffre6.Text = chiffre4g
                        End If
                        calculs3.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            calculs3.chiffre5.Text = chiffre4g
                            calculs3.chiffre6.Text = chiffre1d
                        Else
                            calculs3.chiffre5.Text = chiffre1d
                            calculs3.chiffre6.Text = chiffre4g
                        End If
                        calculs3.signe3.Text = ":"
                    End If

                End If

                ' Unmatched rows are blanked with '/' and their result boxes disabled, as in the
                ' other modes.
                If trd3 = 0 Then
                    calculs3.chiffre3.Text = "/"
                    calculs3.chiffre4.Text = "/"
                    calculs3.resultat2.Text = "/"
                    calculs3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculs3.chiffre5.Text = "/"
                    calculs3.chiffre6.Text = "/"
                    calculs3.resultat3.Text = "/"
                    calculs3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculs3.total.Text = "/"
                    calculs3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculs3.m1.Text = nombrechiffre & " x"
                    calculs3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculs3.m3.Text = nombrechiffre & " x"
                        calculs3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculs3.m5.Text = nombrechiffre & " x"
                        calculs3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        '###################################################################

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            ' No anchor was found in any mode, so the piece goes back onto triangle34_1. Enabled
            ' is not changed, because no snap disabled it.
            triangle34_6.Top = triangle34_1.Top
            triangle34_6.Left = triangle34_1.Left

        End If

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            ' Counts completed placements only. Rejected or cancelled drops leave the handler
            ' earlier, and a drop with no anchor fails this test.
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
