' Handles the release of the draggable triangle piece triangle60_6 on the board in Panel1, and
' either snaps it beside an already placed triangle or sends it back to the position of
' triangle60_1. The handler tries three anchorings in a fixed order: to the right of a placed
' piece, then to its left, then below it. Each later anchoring runs only if the earlier ones
' failed. After an anchoring, two passes look for a second neighbour beside the piece and a third
' one above or beside it. Each matching side's digit comes from the shared helpers
' couleur_triangle and chiffrage, which communicate through class fields. When a match is found, a
' calculseul form opens with one arithmetic row per touching pair of sides.
Imports System.Math

Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once per mouse release on triangle60_6. All of its results go into class fields and
    ''' form controls, and a rejected drop always leaves the piece at triangle60_1's coordinates.
    ''' </summary>
    Private Sub triangle60_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle60_6.MouseUpEvent
        ' Button code 2 is the right button and 1 the left. The right-click swap to triangle60_1
        ' ends the handler, so the drop checks below do not run.
        If e.button = 2 Then
            triangle60_6.Visible = False
            triangle60_1.Visible = True
            triangle60_1.BringToFront()
            Exit Sub
        End If
        ' The shared _mouseDown flag is cleared only on a left release. A button code that is
        ' neither 1 nor 2 leaves that flag untouched, but the drop checks below still run.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The trg flags record which of the three anchorings succeeded, and the trd and trh flags
        ' record whether the second and third neighbours matched. They are reset on every release
        ' so that a previous drop cannot open rows in the calculation form.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own digits on its left (g), right (d) and top (h) sides. Each row
        ' of the calculation pairs one of them with the digit on the touching side of a neighbour.
        chiffre1g = 2
        chiffre1d = 5
        chiffre1h = 7

        ' In the first anchoring, the piece is placed directly to the right of a placed triangle.
        ' Only names ending in _1, _3 or _5 are scanned here, for rows 1 to 61. Each name is found
        ' by a linear scan of Panel1.Controls, so a full pass tests 183 names against every
        ' control.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' In these scans, Enabled = False is what marks a triangle as already
                        ' placed. The height test accepts the drop only while the piece's top is
                        ' more than one triangle height above socle1's top.
                        If ctrl.Enabled = False And triangle60_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' "triangle12_3" gives "coul12_3d", which is the key for that
                            ' triangle's right side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle works from the name set in couleur1 and leaves its
                            ' result in couleur, so couleur1 must be assigned first.
                            Call couleur_triangle()
                            ' The piece must be within 10 pixels of the slot 30 pixels right of
                            ' the candidate. For example, with the candidate at Top 100 and Left
                            ' 200, a drop at Top 106 and Left 225 gives differences of 6 and -5,
                            ' so it snaps to Top 100 and Left 230.
                            If triangle60_6.Top - ctrl.Top <= 10 And triangle60_6.Top - ctrl.Top >= -10 And triangle60_6.Left - (ctrl.Left + 30) <= 10 And triangle60_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Any of the codes 1 to 4 is accepted on a right side. A code
                                ' outside that range rejects the drop at once, even if other
                                ' candidates have not been checked yet.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                    ' chiffrage reads the key in chiffre and leaves the side's
                                    ' digit in chiffred. That value is copied into chiffre2d
                                    ' before any later call overwrites it.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is what lets the later
                                    ' neighbour passes and the overlap check compare positions
                                    ' with "=" instead of a tolerance.
                                    triangle60_6.Top = ctrl.Top
                                    triangle60_6.Left = ctrl.Left + 30

                                    ' Disabling the piece makes it count as placed for every scan
                                    ' that tests Enabled = False. Because the loops do not stop, a
                                    ' later candidate that also fits can still overwrite the snap.
                                    triangle60_6.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A wrong colour sends the piece back to triangle60_1's
                                    ' position and ends the handler. No calculation form opens and
                                    ' the counter does not change.
                                    triangle60_6.Top = triangle60_1.Top
                                    triangle60_6.Left = triangle60_1.Left


                                    Exit Sub

                                End If
                            End If

                        End If
                    End If

                Next
            Next
        Next

        ' The second pass, run only after anchoring to the right, looks for a placed triangle that
        ' sits exactly 30 pixels to the piece's right. That triangle's left side (g) meets this
        ' piece's right side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle60_6.Left + 30 = ctrl2.Left And triangle60_6.Top = ctrl2.Top Then
                                    ' A left side accepts only codes 2 or 4. Any other code in the
                                    ' touching triangle cancels the whole drop, even though the
                                    ' anchoring already succeeded.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else

                                        triangle60_6.Top = triangle60_1.Top
                                        triangle60_6.Left = triangle60_1.Left

                                        ' The piece was disabled when it snapped, so a rejection
                                        ' here has to enable it again or it would stay fixed at
                                        ' triangle60_1's position.
                                        triangle60_6.Enabled = True

                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If
                    Next
                Next

            Next
        End If

        ' The third pass looks for a placed triangle whose top is exactly 53 pixels above the
        ' piece at the same left. That triangle's bottom side (b) meets this piece's top side (h).
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                If triangle60_6.Top - 53 = ctrl3.Top And triangle60_6.Left = ctrl3.Left Then
                                    ' A bottom side accepts only codes 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb

                                        trh1 = 1
                                    Else

                                        triangle60_6.Top = triangle60_1.Top
                                        triangle60_6.Left = triangle60_1.Left

                                        triangle60_6.Enabled = True

                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If
                    Next
                Next

            Next
        End If

        ' This overlap check looks at placed triangles whose names end in _2, _4 or _6. If one of
        ' them already sits at exactly the piece's coordinates, the drop is cancelled. The piece's
        ' own name is excluded so that it never collides with itself.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle60_6.Top = ctrl4.Top And triangle60_6.Left = ctrl4.Left And ctrl4.Name <> "triangle60_6" Then

                                triangle60_6.Enabled = True
                                triangle60_6.Top = triangle60_1.Top
                                triangle60_6.Left = triangle60_1.Left

                                triangle60_6.Enabled = True

                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' The form is built only after all checks pass, so an early Exit Sub never leaves a
        ' half-filled calculation window. Row 1 is always filled, and rows 2 and 3 only when trd1
        ' or trh1 is set.
        If trg1 = 1 Then

            Dim calcul As New calculseul

            calcul.Show()
            ' Timer2 is started and valide is set to "1" along with the form. The handler's own
            ' code never reads either of them.
            Timer2.Enabled = True
            valide.Text = "1"

            ' The operation field selects the row type: 1 is addition, 2 subtraction, 3
            ' multiplication and 4 division. Any other value leaves the operands and sign of every
            ' row unset.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For subtraction the operand that compares greater with ">" goes first, so for
                ' example 3 and 5 show as 5 - 3. When the two are equal, chiffre1g goes first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Int(2 * Rnd() + 1) yields 1 or 2 with equal odds; for example, Rnd 0.7 gives
                ' Int(2.4) = 2. This swaps the order of the factors at random. Randomize reseeds
                ' the generator on each call.
                Call Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then

                ' Division uses the same greater-first order as subtraction, so the dividend is
                ' never the smaller of the two.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = ":"

            End If

            ' Row 2 pairs the right neighbour's left digit (chiffre3g) with this piece's right
            ' digit (chiffre1d), using the same ordering rules per operation as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Call Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If

                    calcul.signe2.Text = "x"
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

            ' Row 3 pairs the digit of the triangle above (chiffre4b) with this piece's top digit
            ' (chiffre1h).
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Call Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If

                    calcul.signe3.Text = "x"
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

            ' A row with no matching neighbour is filled with "/" and its result box is disabled,
            ' so only real pairings can be answered.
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

            ' The total is disabled only when both optional rows are empty, that is, when the
            ' answer is a single row.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, every operand label of each active row is prefixed with
            ' nombrechiffre followed by " x".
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

        ' The second anchoring, tried only when the first found nothing, places the piece directly
        ' to the left of a placed triangle. That triangle's left side meets this piece's right
        ' side.
        If trg1 = 0 Then


            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle60_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' The target slot is 30 pixels left of the candidate. For example,
                                ' with the candidate at Left 200, a drop at Left 176 gives 176 -
                                ' 170 = 6, so the piece snaps to Left 170.
                                If triangle60_6.Top - ctrl.Top <= 10 And triangle60_6.Top - ctrl.Top >= -10 And triangle60_6.Left - (ctrl.Left - 30) <= 10 And triangle60_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg

                                        triangle60_6.Top = ctrl.Top
                                        triangle60_6.Left = ctrl.Left - 30

                                        triangle60_6.Enabled = False
                                        trg2 = 1

                                        ' gauche is set only by this anchoring, and the handler
                                        ' never resets it.
                                        gauche = 1

                                    Else

                                        triangle60_6.Top = triangle60_1.Top
                                        triangle60_6.Left = triangle60_1.Left

                                        Exit Sub

                                    End If
                                End If

                            End If
                        End If

                    Next
                Next
            Next

            ' With the piece left of its anchor, the second neighbour is the placed triangle
            ' exactly 30 pixels to its left. That triangle's right side meets this piece's left
            ' side, and any code from 1 to 4 is accepted there.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle60_6.Left - 30 = ctrl2.Left And triangle60_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else

                                            triangle60_6.Top = triangle60_1.Top
                                            triangle60_6.Left = triangle60_1.Left

                                            triangle60_6.Enabled = True

                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            ' As in the first anchoring, the third neighbour is the triangle exactly 53 pixels
            ' above, whose bottom side must carry code 3 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle60_6.Top - 53 = ctrl3.Top And triangle60_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else

                                            triangle60_6.Top = triangle60_1.Top
                                            triangle60_6.Left = triangle60_1.Left

                                            triangle60_6.Enabled = True

                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' This is the same exact-position overlap check, run after this anchoring's snap and
            ' before any form is opened.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle60_6.Top = ctrl4.Top And triangle60_6.Left = ctrl4.Left And ctrl4.Name <> "triangle60_6" Then

                                    triangle60_6.Enabled = True
                                    triangle60_6.Top = triangle60_1.Top
                                    triangle60_6.Left = triangle60_1.Left

                                    triangle60_6.Enabled = True

                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            If trg2 = 1 Then


                Dim calcul As New calculseul

                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                ' Row 1 here pairs the anchor's left digit (chiffre2g) with this piece's right
                ' digit (chiffre1d), which mirrors the first anchoring.
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Call Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If

                    calcul.signe1.Text = ":"
                End If

                ' Row 2 pairs the left neighbour's right digit (chiffre3d) with this piece's left
                ' digit (chiffre1g).
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Call Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"

                    End If


                End If

                ' Row 3 reuses chiffre4b, the same field the first anchoring fills. Only one
                ' anchoring can run per release, so the two never mix.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                        calcul.signe3.Text = "+"


                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If

                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Call Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "x"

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

                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"

                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"

                    End If

                End If
            End If

        End If

        ' The third anchoring, tried only when both side anchorings failed, places the piece
        ' directly below a placed triangle. That triangle's bottom side meets this piece's top
        ' side.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle60_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' The slot is 53 pixels below the candidate. For example, with the
                                ' candidate at Top 100 and Left 200, a drop at Top 160 and Left
                                ' 195 gives 160 - 100 - 53 = 7 and -5, so the piece snaps to Top
                                ' 153 and Left 200.
                                If triangle60_6.Top - ctrl.Top - 53 <= 10 And triangle60_6.Top - ctrl.Top - 53 >= -10 And triangle60_6.Left - ctrl.Left <= 10 And triangle60_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb

                                        triangle60_6.Top = ctrl.Top + 53
                                        triangle60_6.Left = ctrl.Left

                                        triangle60_6.Enabled = False
                                        trg3 = 1

                                    Else

                                        triangle60_6.Top = triangle60_1.Top
                                        triangle60_6.Left = triangle60_1.Left

                                        Exit Sub

                                    End If
                                End If

                            End If
                        End If

                    Next
                Next
            Next

            ' After a vertical anchoring, the second neighbour is the triangle exactly 30 pixels
            ' to the left. Its right side meets this piece's left side and accepts codes 1 to 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle60_6.Left - 30 = ctrl2.Left And triangle60_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else

                                            triangle60_6.Top = triangle60_1.Top
                                            triangle60_6.Left = triangle60_1.Left

                                            triangle60_6.Enabled = True

                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' The remaining neighbour is the triangle exactly 30 pixels to the right. It is
            ' recorded in trh3 and chiffre4g, and it fills row 3 even though it is a side contact.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle60_6.Left + 30 = ctrl3.Left And triangle60_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg

                                            trh3 = 1
                                        Else

                                            triangle60_6.Top = triangle60_1.Top
                                            triangle60_6.Left = triangle60_1.Left

                                            triangle60_6.Enabled = True

                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' This is the same overlap check again, guarding the vertical snap before the form
            ' opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle60_6.Top = ctrl4.Top And triangle60_6.Left = ctrl4.Left And ctrl4.Name <> "triangle60_6" Then

                                    triangle60_6.Enabled = True
                                    triangle60_6.Top = triangle60_1.Top
                                    triangle60_6.Left = triangle60_1.Left

                                    triangle60_6.Enabled = True

                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then
                Dim calcul As New calculseul

                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    ' Row 1 pairs the anchor's bottom digit (chiffre2b) with this piece's top
                    ' digit (chiffre1h).
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Call Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If

                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If

                    calcul.signe1.Text = ":"

                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        ' Row 2 pairs the left neighbour's right digit (chiffre3d) with this
                        ' piece's left digit (chiffre1g), as in the second anchoring.
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Call Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If

                        calcul.signe2.Text = ":"

                    End If


                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        ' Row 3 pairs the right neighbour's left digit (chiffre4g) with this
                        ' piece's right digit (chiffre1d).
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"


                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If

                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Call Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If

                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If

                        calcul.signe3.Text = ":"

                    End If

                End If

                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"

                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"

                    End If

                End If
            End If

        End If

        ' When no anchoring matched any placed triangle, the piece returns to triangle60_1's
        ' position. It stays enabled because it was never snapped.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle60_6.Top = triangle60_1.Top
            triangle60_6.Left = triangle60_1.Left

        End If

        ' The counter increases only for a drop that reached the end after anchoring, meaning a
        ' calculation form was opened. Every rejection leaves the handler through Exit Sub before
        ' this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub

End Class
