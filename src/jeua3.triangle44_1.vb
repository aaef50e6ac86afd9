' Handles the release of the mouse on the piece triangle44_1. A right click swaps it for
' triangle44_2; any other release tries to lock it onto a placed piece. There are three ways to
' place it, tried in order: to the right of a placed piece, to its left, or above it. A placement
' holds only if the colour code on each touching edge is allowed. Once the piece is placed, the
' numbers on the touching edges go into a new calculseul window. Every rejection sends the piece
' back to triangle44_2's coordinates. The state shared between steps lives in form-level fields.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' The whole drop runs in one pass: snap attempt, edge checks, overlap check, calculation
    ''' window, then the counter. Each rejection moves triangle44_1 onto triangle44_2's coordinates
    ''' and leaves with Exit Sub. Any step added later in the method is therefore skipped whenever
    ''' an earlier check rejects the drop.
    ''' </summary>
    Private Sub triangle44_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle44_1.MouseUpEvent

        ' A right click swaps this piece for triangle44_2 and leaves the handler, so the snap logic
        ' below does not run for that release.
        If e.button = 2 Then

            ' Only visibility and z-order change here. triangle44_1 keeps its current position and
            ' Enabled state, so a later swap back shows it where it was left.
            triangle44_1.Visible = False
            triangle44_2.Visible = True
            ' BringToFront raises the newly shown twin in the panel's z-order, so it is drawn over
            ' any piece it overlaps.
            triangle44_2.BringToFront()
            Exit Sub

        End If




        ' Only a left release clears _mouseDown. Releases of other buttons, apart from the right
        ' click handled above, leave the flag as it was but still run all the placement code
        ' below.
        If e.button = 1 Then
            _mouseDown = False

        End If

        ' These nine flags are form fields, not locals, so they keep their values between drops.
        ' Resetting them here stops a previous drop's success from being read as this one's. The
        ' trg flags say which placement route succeeded. The trd and trh flags say whether a
        ' second or third edge also touched a placed piece.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' The three numbers printed on this particular piece, one per edge suffix (g, d and the
        ' bottom edge). They are fixed for triangle44_1 and are paired with neighbours' numbers in
        ' the calculation window.
        chiffre1g = 2
        chiffre1d = 3
        chiffre1b = 6

        ' First route: the piece is dropped to the right of a placed piece. The names tried are
        ' triangle1_2 to triangle61_6 with even suffixes only, which is 183 names. For each name,
        ' every control in Panel1 is walked and matched by Name, so a name with no control simply
        ' finds nothing. The scan does not stop at a match, so a later match can overwrite an
        ' earlier one.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Me.Panel1.Controls

                    If ctrl.Name = triangle Then


                        ' A candidate must already be placed (Enabled = False) and lie above the
                        ' base by more than one piece height. For example, with socle1.Top 500 and
                        ' a height of 50, only pieces whose Top is under 450 qualify. Pieces still
                        ' resting on the base are ignored as anchors.
                        If ctrl.Enabled = False And ctrl.Top() < (socle1.Top - triangle1_1.Height) Then

                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' "triangle12_4" yields "12_4" and couleur1 becomes "coul12_4d". A
                            ' length of 12 just takes the rest of the name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is tested right after this call, so the colour check below
                            ' depends on this call having updated couleur for the name just placed
                            ' in couleur1.
                            couleur_triangle()

                            ' This is a tolerance test of ±10 pixels on both axes around the spot
                            ' 30 pixels to the right of the candidate. Example: candidate at Left
                            ' 100, Top 200 and piece dropped at 135, 195. Then dx = 135 − 130 = 5
                            ' and dy = 195 − 200 = −5, both within range, so the piece snaps.
                            If triangle44_1.Top - ctrl.Top <= 10 And triangle44_1.Top - ctrl.Top >= -10 And
                                triangle44_1.Left - (ctrl.Left + 30) <= 10 And triangle44_1.Left - (ctrl.Left + 30) >= -10 Then


                                ' On this edge the neighbour's colour code must be 1 to 4. Any
                                ' other code rejects the whole drop immediately, even if a later
                                ' candidate would have matched.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                    ' chiffre is set to the same "coul…d" key as couleur1.
                                    ' chiffred is read right after chiffrage, so the neighbour's
                                    ' number is copied into chiffre2d for the first line of the
                                    ' calculation.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap uses the exact coordinates that the later
                                    ' exact-equality checks and the overlap scan compare against.
                                    ' This is why those checks can use = instead of a tolerance.
                                    triangle44_1.Top = ctrl.Top
                                    triangle44_1.Left = ctrl.Left + 30

                                    ' Every scan in this handler treats Enabled = False as meaning
                                    ' "placed". Disabling the piece is what marks it placed, and
                                    ' it is why the overlap scan below must skip this piece by
                                    ' name.
                                    triangle44_1.Enabled = False

                                    trg1 = 1
                                Else

                                    ' The piece returns to triangle44_2's coordinates. At this
                                    ' point trg1 is still 0, so no window opens and the counter is
                                    ' untouched.
                                    triangle44_1.Top = triangle44_2.Top
                                    triangle44_1.Left = triangle44_2.Left

                                    Exit Sub
                                End If
                            End If
                        End If
                    End If

                Next
            Next
        Next

        ' Second edge, checked only after a successful snap. It looks for a placed piece exactly
        ' 30 pixels to the right, on the same Top, and reads that piece's g code. A match adds a
        ' second line to the calculation but is not required for the placement.
        If trg1 = 1 Then

            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Me.Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact equality is enough here because the piece has just been
                                ' snapped to grid coordinates derived from another placed piece.
                                If triangle44_1.Left + 30 = ctrl2.Left And triangle44_1.Top = ctrl2.Top Then


                                    ' This edge accepts only codes 2 or 4, a narrower set than the
                                    ' 1 to 4 accepted on the first edge.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()
                                        ' chiffre3g holds the right-hand neighbour's number and is
                                        ' paired with chiffre1d, this piece's own number on that
                                        ' side.
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else
                                        ' Unlike the first-edge rejection, this path must also
                                        ' re-enable the piece. It was disabled on snap, and
                                        ' leaving it disabled would keep it counted as placed at
                                        ' its old spot.
                                        triangle44_1.Top = triangle44_2.Top
                                        triangle44_1.Left = triangle44_2.Left
                                        triangle44_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If


        ' Third edge: a placed piece exactly 53 pixels below with the same Left. Only its h code
        ' is read. Success sets trh1 and feeds the third line of the calculation.
        If trg1 = 1 Then

            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Me.Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' This uses the same exact-offset rule as the side check, with a
                                ' vertical step of 53 pixels instead of a horizontal step of 30.
                                If triangle44_1.Top + 53 = ctrl3.Top And triangle44_1.Left = ctrl3.Left Then


                                    ' The lower neighbour's h code must be 1 or 4. Any other code
                                    ' undoes the whole placement, including the first-edge snap.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh

                                        trh1 = 1

                                    Else
                                        triangle44_1.Top = triangle44_2.Top
                                        triangle44_1.Left = triangle44_2.Left
                                        triangle44_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If
        '*************************************************
        For h = 1 To 61 Step 1
            ' Overlap check over the odd-suffixed names (suffixes 1, 3 and 5). This loop sits
            ' outside the If trg1 block, so it runs on every drop that reaches it. When nothing
            ' snapped, it compares against the raw drop position.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Me.Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle44_1 has an odd suffix and
                            ' is disabled after a snap. Without the test it would always match its
                            ' own position and reject every placement.
                            If triangle44_1.Top = ctrl4.Top And triangle44_1.Left = ctrl4.Left And ctrl4.Name <> "triangle44_1" Then


                                ' Returning the piece enabled and at triangle44_2's coordinates
                                ' puts it back in its unplaced state. This route's window and
                                ' counter are both skipped.
                                triangle44_1.Enabled = True
                                triangle44_1.Top = triangle44_2.Top
                                triangle44_1.Left = triangle44_2.Left
                                triangle44_1.Enabled = True

                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' A fresh calculseul instance is created for each successful drop. The window is shown
        ' first, and the lines below then fill in its operand, sign and placeholder fields.
        If trg1 = 1 Then

            Dim calculseuls1 As calculseul
            calculseuls1 = New calculseul
            calculseuls1.Show()
            ' operation selects the arithmetic sign and the operand order. Addition keeps the
            ' neighbour's number first and this piece's number second.
            If operation = 1 Then
                calculseuls1.chiffre1.Text = chiffre2d
                calculseuls1.chiffre2.Text = chiffre1g
                calculseuls1.signe1.Text = "+"


            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first, so the result is never negative.
                ' With chiffre2d = 5 and chiffre1g = 2 the window shows 5 − 2; with chiffre2d = 1
                ' it shows 2 − 1. Equal values take the Else branch, which puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calculseuls1.chiffre1.Text = chiffre2d
                    calculseuls1.chiffre2.Text = chiffre1g
                Else
                    calculseuls1.chiffre1.Text = chiffre1g
                    calculseuls1.chiffre2.Text = chiffre2d
                End If

                calculseuls1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so 2 *
                ' Rnd() + 1 lies in [1, 3) and Int gives 1 or 2. This picks at random which factor
                ' is written first.
                Randomize()
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then
                    calculseuls1.chiffre1.Text = chiffre2d
                    calculseuls1.chiffre2.Text = chiffre1g
                Else
                    calculseuls1.chiffre1.Text = chiffre1g
                    calculseuls1.chiffre2.Text = chiffre2d
                End If
                calculseuls1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands like subtraction, so the dividend is never smaller
                ' than the divisor.
                If chiffre2d > chiffre1g Then
                    calculseuls1.chiffre1.Text = chiffre2d
                    calculseuls1.chiffre2.Text = chiffre1g
                Else
                    calculseuls1.chiffre1.Text = chiffre1g
                    calculseuls1.chiffre2.Text = chiffre2d
                End If
                calculseuls1.signe1.Text = ":"
            End If


            ' The second calculation line is filled only when the right-hand edge matched.
            ' Otherwise the placeholder block below fills the same fields.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseuls1.chiffre3.Text = chiffre3g
                    calculseuls1.chiffre4.Text = chiffre1d
                    calculseuls1.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseuls1.chiffre3.Text = chiffre3g
                        calculseuls1.chiffre4.Text = chiffre1d
                    Else
                        calculseuls1.chiffre3.Text = chiffre1d
                        calculseuls1.chiffre4.Text = chiffre3g
                    End If

                    calculseuls1.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)


                    If mul = 1 Then
                        calculseuls1.chiffre3.Text = chiffre3g
                        calculseuls1.chiffre4.Text = chiffre1d

                    Else
                        calculseuls1.chiffre3.Text = chiffre1d
                        calculseuls1.chiffre4.Text = chiffre3g

                    End If

                    calculseuls1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseuls1.chiffre3.Text = chiffre3g
                        calculseuls1.chiffre4.Text = chiffre1d
                    Else
                        calculseuls1.chiffre3.Text = chiffre1d
                        calculseuls1.chiffre4.Text = chiffre3g
                    End If
                    calculseuls1.signe2.Text = ":"
                End If

            End If

            ' The third line pairs the lower neighbour's number chiffre4h with this piece's own
            ' bottom number chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseuls1.chiffre5.Text = chiffre4h
                    calculseuls1.chiffre6.Text = chiffre1b
                    calculseuls1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculseuls1.chiffre5.Text = chiffre4h
                        calculseuls1.chiffre6.Text = chiffre1b
                    Else
                        calculseuls1.chiffre5.Text = chiffre1b
                        calculseuls1.chiffre6.Text = chiffre4h
                    End If

                    calculseuls1.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculseuls1.chiffre5.Text = chiffre4h
                        calculseuls1.chiffre6.Text = chiffre1b

                    Else
                        calculseuls1.chiffre5.Text = chiffre1b
                        calculseuls1.chiffre6.Text = chiffre4h

                    End If

                    calculseuls1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculseuls1.chiffre5.Text = chiffre4h
                        calculseuls1.chiffre6.Text = chiffre1b
                    Else
                        calculseuls1.chiffre5.Text = chiffre1b
                        calculseuls1.chiffre6.Text = chiffre4h
                    End If
                    calculseuls1.signe3.Text = ":"
                End If

            End If

            ' A "/" marks a line with no touching neighbour. Its answer box is also disabled, so
            ' the user cannot type a result for a calculation that does not exist.
            If trd1 = 0 Then
                calculseuls1.chiffre3.Text = "/"
                calculseuls1.chiffre4.Text = "/"
                calculseuls1.resultat2.Text = "/"
                calculseuls1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculseuls1.chiffre5.Text = "/"
                calculseuls1.chiffre6.Text = "/"
                calculseuls1.resultat3.Text = "/"
                calculseuls1.resultat3.Enabled = False
            End If

            ' The total box is disabled only when both extra lines are missing. A single line
            ' needs no total, while any second line keeps the total active.
            If trd1 = 0 And trh1 = 0 Then
                calculseuls1.total.Text = "/"
                calculseuls1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each active operand label gets a multiplier prefix built
            ' from nombrechiffre and " x". Labels for missing lines stay blank because their flags
            ' are 0.
            If chiffremultiple = 1 Then
                calculseuls1.m1.Text = nombrechiffre & " x"
                calculseuls1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseuls1.m3.Text = nombrechiffre & " x"
                    calculseuls1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseuls1.m5.Text = nombrechiffre & " x"
                    calculseuls1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        'FIN CALCUL SEUL TRG1

        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************
        'CALCUL DEPUIS TRG2
        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************


        If trg1 = 0 Then

            ' Second route, tried only when the first found no anchor. The piece is snapped to the
            ' left of a placed piece, 30 pixels before it. The scan, the height filter above the
            ' base and the ±10 tolerance match the first route.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top() < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: candidate at Left 200, Top 100 and piece dropped at
                                ' 165, 104. Then 165 − (200 − 30) = −5 and 104 − 100 = 4, both
                                ' within ±10, so the piece snaps to 170, 100.
                                If triangle44_1.Top - ctrl.Top <= 10 And triangle44_1.Top - ctrl.Top >= -10 And
                                triangle44_1.Left - (ctrl.Left - 30) <= 10 And triangle44_1.Left - (ctrl.Left - 30) >= -10 Then


                                    ' Here the anchor lies on the piece's right, so the anchor's g
                                    ' code is read, and only 2 or 4 is accepted.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle44_1.Top = ctrl.Top
                                        triangle44_1.Left = ctrl.Left - 30

                                        triangle44_1.Enabled = False

                                        trg2 = 1
                                        ' gauche is set only on this route. This handler never
                                        ' reads it back.
                                        gauche = 1
                                    Else

                                        triangle44_1.Top = triangle44_2.Top
                                        triangle44_1.Left = triangle44_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            If trg2 = 1 Then

                ' With the anchor on the right, the optional side neighbour is looked for 30
                ' pixels to the left, and its d code is read.
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle44_1.Left - 30 = ctrl2.Left And triangle44_1.Top = ctrl2.Top Then


                                        ' This accepts the same 1 to 4 range as the d edge of the
                                        ' first route, keeping the rule tied to the edge suffix
                                        ' rather than to the route.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            ' chiffre3d is later paired with chiffre1g, this
                                            ' piece's own number on the left side.
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle44_1.Top = triangle44_2.Top
                                            triangle44_1.Left = triangle44_2.Left
                                            triangle44_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If


                        Next
                    Next
                Next
            End If

            If trg2 = 1 Then

                ' The lower neighbour check is the same as in the first route and sets trh2 from
                ' the h code.
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle44_1.Top + 53 = ctrl3.Top And triangle44_1.Left = ctrl3.Left Then


                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1

                                        Else
                                            triangle44_1.Top = triangle44_2.Top
                                            triangle44_1.Left = triangle44_2.Left
                                            triangle44_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            '*************************************************
            For h = 1 To 61 Step 1
                ' This second overlap pass runs after the left-side snap. It catches a snapped
                ' position that coincides exactly with another placed odd-suffixed piece. The
                ' earlier pass only saw the drop position.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle44_1.Top = ctrl4.Top And triangle44_1.Left = ctrl4.Left And ctrl4.Name <> "triangle44_1" Then


                                    triangle44_1.Enabled = True
                                    triangle44_1.Top = triangle44_2.Top
                                    triangle44_1.Left = triangle44_2.Left
                                    triangle44_1.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next


            If trg2 = 1 Then

                ' This window works like the first route's window, but the operand pairs are
                ' mirrored: the anchor's chiffre2g goes with this piece's chiffre1d, and a left
                ' neighbour's chiffre3d goes with chiffre1g.
                Dim calculseuls2 As calculseul
                calculseuls2 = New calculseul
                calculseuls2.Show()

                If operation = 1 Then
                    calculseuls2.chiffre1.Text = chiffre2g
                    calculseuls2.chiffre2.Text = chiffre1d
                    calculseuls2.signe1.Text = "+"


                ElseIf operation = 2 Then
                    ' Subtraction again writes the larger of the two values first. With chiffre2g
                    ' = 4 and chiffre1d = 3 the window shows 4 − 3.
                    If chiffre2g > chiffre1d Then
                        calculseuls2.chiffre1.Text = chiffre2g
                        calculseuls2.chiffre2.Text = chiffre1d
                    Else
                        calculseuls2.chiffre1.Text = chiffre1d
                        calculseuls2.chiffre2.Text = chiffre2g
                    End If

                    calculseuls2.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)


                    If mul = 1 Then
                        calculseuls2.chiffre1.Text = chiffre2g
                        calculseuls2.chiffre2.Text = chiffre1d

                    Else
                        calculseuls2.chiffre1.Text = chiffre1d
                        calculseuls2.chiffre2.Text = chiffre2g

                    End If

                    calculseuls2.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calculseuls2.chiffre1.Text = chiffre2g
                        calculseuls2.chiffre2.Text = chiffre1d
                    Else
                        calculseuls2.chiffre1.Text = chiffre1d
                        calculseuls2.chiffre2.Text = chiffre2g
                    End If


                    calculseuls2.signe1.Text = ":"
                End If

                ' The second line appears only when a neighbour on the left matched exactly after
                ' the snap.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calculseuls2.chiffre3.Text = chiffre3d
                        calculseuls2.chiffre4.Text = chiffre1g
                        calculseuls2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseuls2.chiffre3.Text = chiffre3d
                            calculseuls2.chiffre4.Text = chiffre1g
                        Else
                            calculseuls2.chiffre3.Text = chiffre1g
                            calculseuls2.chiffre4.Text = chiffre3d
                        End If
                        calculseuls2.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculseuls2.chiffre3.Text = chiffre3d
                            calculseuls2.chiffre4.Text = chiffre1g
                        Else
                            calculseuls2.chiffre3.Text = chiffre1g
                            calculseuls2.chiffre4.Text = chiffre3d
                        End If

                        calculseuls2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseuls2.chiffre3.Text = chiffre3d
                            calculseuls2.chiffre4.Text = chiffre1g
                        Else
                            calculseuls2.chiffre3.Text = chiffre1g
                            calculseuls2.chiffre4.Text = chiffre3d
                        End If

                        calculseuls2.signe2.Text = ":"
                    End If
                End If

                ' The bottom pairing is the same as in the first route, using the same chiffre4h
                ' and chiffre1b fields.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseuls2.chiffre5.Text = chiffre4h
                        calculseuls2.chiffre6.Text = chiffre1b
                        calculseuls2.signe3.Text = "+"

                    ElseIf operation = 2 Then


                        If chiffre4h > chiffre1b Then
                            calculseuls2.chiffre5.Text = chiffre4h
                            calculseuls2.chiffre6.Text = chiffre1b
                        Else
                            calculseuls2.chiffre5.Text = chiffre1b
                            calculseuls2.chiffre6.Text = chiffre4h
                        End If

                        calculseuls2.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculseuls2.chiffre5.Text = chiffre4h
                            calculseuls2.chiffre6.Text = chiffre1b
                        Else
                            calculseuls2.chiffre5.Text = chiffre1b
                            calculseuls2.chiffre6.Text = chiffre4h
                        End If

                        calculseuls2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseuls2.chiffre5.Text = chiffre4h
                            calculseuls2.chiffre6.Text = chiffre1b
                        Else
                            calculseuls2.chiffre5.Text = chiffre1b
                            calculseuls2.chiffre6.Text = chiffre4h
                        End If

                        calculseuls2.signe3.Text = ":"
                    End If
                End If

                ' The placeholder and disabling rules are the same as in the first route. They run
                ' after the operand fields are filled, so they only affect lines whose flags are
                ' 0.
                If trd2 = 0 Then
                    calculseuls2.chiffre3.Text = "/"
                    calculseuls2.chiffre4.Text = "/"
                    calculseuls2.resultat2.Text = "/"
                    calculseuls2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseuls2.chiffre5.Text = "/"
                    calculseuls2.chiffre6.Text = "/"
                    calculseuls2.resultat3.Text = "/"
                    calculseuls2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculseuls2.total.Text = "/"
                    calculseuls2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseuls2.m1.Text = nombrechiffre & " x"
                    calculseuls2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseuls2.m3.Text = nombrechiffre & " x"
                        calculseuls2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseuls2.m5.Text = nombrechiffre & " x"
                        calculseuls2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************
        'CALCUL DEPUIS TRG3
        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************

        If trg1 = 0 And trg2 = 0 Then

            ' Third route, tried only when neither side route found an anchor. The piece is placed
            ' directly above a placed piece, 53 pixels higher, with the same Left.
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top() < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Adding 53 compares the piece against the spot 53 pixels above
                                ' the anchor. Example: anchor Top 300 and piece Top 250 give 250 −
                                ' 300 + 53 = 3, which is inside ±10, so the piece snaps to Top
                                ' 247.
                                If triangle44_1.Top - ctrl.Top + 53 <= 10 And triangle44_1.Top - ctrl.Top + 53 >= -10 And
                                triangle44_1.Left - ctrl.Left <= 10 And triangle44_1.Left - ctrl.Left >= -10 Then


                                    ' The anchor sits below, so its h code is read, and only 1 or
                                    ' 4 passes, matching the rule used for the bottom edge in the
                                    ' other routes.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        chiffrage()
                                        ' chiffre2h holds the anchor's number and is paired with
                                        ' this piece's chiffre1b in the first calculation line.
                                        chiffre2h = chiffreh
                                        triangle44_1.Top = ctrl.Top - 53
                                        triangle44_1.Left = ctrl.Left

                                        triangle44_1.Enabled = False

                                        trg3 = 1
                                    Else

                                        triangle44_1.Top = triangle44_2.Top
                                        triangle44_1.Left = triangle44_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            If trg3 = 1 Then

                ' After a vertical snap, both horizontal sides are checked. A match on either side
                ' sets the single flag trd3, storing the number in chiffre3d for the left side or
                ' chiffre3g for the right side.
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' This is the left-hand neighbour, exactly 30 pixels before
                                    ' the piece on the same Top. Its d code is read and any value
                                    ' from 1 to 4 is accepted.
                                    If triangle44_1.Left - 30 = ctrl2.Left And triangle44_1.Top = ctrl2.Top Then


                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle44_1.Top = triangle44_2.Top
                                            triangle44_1.Left = triangle44_2.Left
                                            triangle44_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If


                        Next
                    Next
                Next
            End If
            '********************

            If trg3 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    ' This is the right-hand neighbour, exactly 30 pixels after
                                    ' the piece. Its g code must be 2 or 4, otherwise the vertical
                                    ' placement is undone.
                                    If triangle44_1.Left + 30 = ctrl3.Left And triangle44_1.Top = ctrl3.Top Then


                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1

                                        Else
                                            triangle44_1.Top = triangle44_2.Top
                                            triangle44_1.Left = triangle44_2.Left
                                            triangle44_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            '*************************************************
            For h = 1 To 61 Step 1
                ' The third overlap pass runs after the vertical snap, for the same reason as the
                ' second pass.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle44_1.Top = ctrl4.Top And triangle44_1.Left = ctrl4.Left And ctrl4.Name <> "triangle44_1" Then


                                    triangle44_1.Enabled = True
                                    triangle44_1.Top = triangle44_2.Top
                                    triangle44_1.Left = triangle44_2.Left
                                    triangle44_1.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' This window is built only for the vertical route. Its first line uses the anchor
            ' below, and its second line is filled whenever trd3 is set.
            If trg3 = 1 Then

                Dim calculseuls3 As calculseul
                calculseuls3 = New calculseul
                calculseuls3.Show()

                ' For addition the anchor's number comes first and this piece's bottom number
                ' second.
                If operation = 1 Then
                    calculseuls3.chiffre1.Text = chiffre2h
                    calculseuls3.chiffre2.Text = chiffre1b
                    calculseuls3.signe1.Text = "+"


                ElseIf operation = 2 Then
                    ' Subtraction writes the larger value first. With chiffre2h = 2 and chiffre1b
                    ' = 6 the window shows 6 − 2.
                    If chiffre2h > chiffre1b Then
                        calculseuls3.chiffre1.Text = chiffre2h
                        calculseuls3.chiffre2.Text = chiffre1b
                    Else
                        calculseuls3.chiffre1.Text = chiffre1b
                        calculseuls3.chiffre2.Text = chiffre2h
                    End If


                    calculseuls3.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculseuls3.chiffre1.Text = chiffre2h
                        calculseuls3.chiffre2.Text = chiffre1b
                    Else
                        calculseuls3.chiffre1.Text = chiffre1b
                        calculseuls3.chiffre2.Text = chiffre2h
                    End If


                    calculseuls3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculseuls3.chiffre1.Text = chiffre2h
                        calculseuls3.chiffre2.Text = chiffre1b
                    Else
                        calculseuls3.chiffre1.Text = chiffre1b
                        calculseuls3.chiffre2.Text = chiffre2h
                    End If

                    calculseuls3.signe1.Text = ":"

                End If

                ' The second line is built from chiffre3d and chiffre1g, whichever side set trd3.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseuls3.chiffre3.Text = chiffre3d
                        calculseuls3.chiffre4.Text = chiffre1g
                        calculseuls3.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseuls3.chiffre3.Text = chiffre3d
                            calculseuls3.chiffre4.Text = chiffre1g
                        Else
                            calculseuls3.chiffre3.Text = chiffre1g
                            calculseuls3.chiffre4.Text = chiffre3d
                        End If
                        calculseuls3.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculseuls3.chiffre3.Text = chiffre3d
                            calculseuls3.chiffre4.Text = chiffre1g
                        Else
                            calculseuls3.chiffre3.Text = chiffre1g
                            calculseuls3.chiffre4.Text = chiffre3d
                        End If

                        calculseuls3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseuls3.chiffre3.Text = chiffre3d
                            calculseuls3.chiffre4.Text = chiffre1g
                        Else
                            calculseuls3.chiffre3.Text = chiffre1g
                            calculseuls3.chiffre4.Text = chiffre3d
                        End If
                        calculseuls3.signe2.Text = ":"
                    End If
                End If


                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseuls3.chiffre5.Text = chiffre4h
                        calculseuls3.chiffre6.Text = chiffre1b
                        calculseuls3.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseuls3.chiffre5.Text = chiffre4h
                            calculseuls3.chiffre6.Text = chiffre1b
                        Else
                            calculseuls3.chiffre5.Text = chiffre1b
                            calculseuls3.chiffre6.Text = chiffre4h
                        End If

                        calculseuls3.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculseuls3.chiffre5.Text = chiffre4h
                            calculseuls3.chiffre6.Text = chiffre1b
                        Else
                            calculseuls3.chiffre5.Text = chiffre1b
                            calculseuls3.chiffre6.Text = chiffre4h
                        End If


                        calculseuls3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculseuls3.chiffre5.Text = chiffre4h
                            calculseuls3.chiffre6.Text = chiffre1b
                        Else
                            calculseuls3.chiffre5.Text = chiffre1b
                            calculseuls3.chiffre6.Text = chiffre4h
                        End If
                        calculseuls3.signe3.Text = ":"

                    End If
                End If

                ' When no side neighbour matched, the second line shows "/" and its answer box is
                ' disabled.
                If trd3 = 0 Then
                    calculseuls3.chiffre3.Text = "/"
                    calculseuls3.chiffre4.Text = "/"
                    calculseuls3.resultat2.Text = "/"
                    calculseuls3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseuls3.chiffre5.Text = "/"
                    calculseuls3.chiffre6.Text = "/"
                    calculseuls3.resultat3.Text = "/"
                    calculseuls3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculseuls3.total.Text = "/"
                    calculseuls3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseuls3.m1.Text = nombrechiffre & " x"
                    calculseuls3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseuls3.m3.Text = nombrechiffre & " x"
                        calculseuls3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseuls3.m5.Text = nombrechiffre & " x"
                        calculseuls3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If


        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************
        'COMPTURE DE DE BOUTTON TRIANGLE
        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************
        '******************************************************************

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            ' The counter increases only when one of the three routes placed the piece. Rejected
            ' drops exit earlier, and drops with no anchor fail this test. The label shows the
            ' running total.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No route found an anchor, so the piece returns to triangle44_2's coordinates. It was
        ' never disabled on this path, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle44_1.Top = triangle44_2.Top
            triangle44_1.Left = triangle44_2.Left

        End If


    End Sub
End Class
