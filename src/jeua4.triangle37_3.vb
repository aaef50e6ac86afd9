' Handles the release of the piece triangle37_3 on Panel1. It tries to snap the piece next to a
' piece already fixed there, checks that the touching sides have matching colours, and then opens
' a calculseul window with up to three operations built from the numbers on those sides. Three
' placement attempts run in order, and each one runs only if the earlier ones did not snap: the
' target is 30 pixels to the left (trg1), 30 to the right (trg2), or 53 below (trg3). Each attempt
' snaps and disables the piece, then looks for exact neighbours on its other sides, then backs out
' if an odd-numbered fixed piece already sits on the same spot. Data moves between steps through
' form-level fields that are shared with couleur_triangle, chiffrage and the rest of the form, and
' a missed or rejected drop puts the piece back at triangle37_2's position.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Right button (2) hides this piece and brings triangle37_4 to the front in its place. Left
    ''' button (1) ends the drag. The snap logic below does not run after a right release.
    ''' </summary>
    Private Sub triangle37_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle37_3.MouseUpEvent
        If e.button = 2 Then
            triangle37_3.Visible = False
            triangle37_4.Visible = True
            triangle37_4.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Resets the per-release flags. trgN records that attempt N snapped the piece; trdN and
        ' trhN record that a second or third touching side was found for it. These flags decide
        ' which later attempts run and which rows of the window are filled, so they must start at
        ' 0 on every release.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers for this piece's own sides, suffixed g, d and b. Each one is paired in the
        ' window with the number read from the side it touches. For example, chiffre1g is paired
        ' with chiffre2d in the first attempt and chiffre1d with chiffre2g in the second.
        chiffre1g = 1
        chiffre1d = 7
        chiffre1b = 4
        ' First attempt. It builds names from triangle1_2 to triangle61_6 with even second numbers
        ' only, which gives 183 candidate names, and compares each name against every control on
        ' Panel1. The control that carries the name is the one tested.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only a disabled piece, meaning one already fixed, counts as a target,
                        ' and only if its Top is above socle1.Top minus triangle1_1.Height. For
                        ' example, with socle1.Top 500 and a height of 53, the target's Top must
                        ' be below 447.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest. For example, "triangle12_4" gives "12_4", so couleur1
                            ' becomes "coul12_4d", the d side of that piece.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so couleur1 must name the
                            ' side being checked before couleur_triangle runs.
                            couleur_triangle()
                            ' Snap window: the piece must be within 10 pixels on both axes of the
                            ' spot 30 pixels right of the target. With a target at Top 100, Left
                            ' 200, a drop at Top 107, Left 238 passes, because 7 and 238 - 230 = 8
                            ' are both within 10.
                            If (triangle37_3.Top - ctrl.Top <= 10) And (triangle37_3.Top - ctrl.Top >= -10) And (triangle37_3.Left - (ctrl.Left + 30) <= 10) And (triangle37_3.Left - (ctrl.Left + 30) >= -10) Then
                                ' The target's d side is accepted when its colour is 2 or 4. Any
                                ' other colour rejects the whole release.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre names the same side so that chiffrage can produce
                                    ' its number in chiffred. That number is copied to chiffre2d
                                    ' before another chiffrage call can change it.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snaps to the exact offset, because the neighbour and
                                    ' occupancy tests below use exact equality. Disabling the
                                    ' piece marks it as fixed, which is the state the Enabled =
                                    ' False tests look for. The scan does not stop after a snap,
                                    ' so later candidates are tested against the snapped position.
                                    triangle37_3.Top = ctrl.Top
                                    triangle37_3.Left = ctrl.Left + 30
                                    triangle37_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Colour mismatch: the piece returns to triangle37_2's
                                    ' position, and Exit Sub skips every later attempt, the window
                                    ' and the counter.
                                    triangle37_3.Top = triangle37_2.Top
                                    triangle37_3.Left = triangle37_2.Left
                                   
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next


            Next

        Next
        ' Second side for attempt 1: a fixed even-numbered piece exactly 30 pixels to the right on
        ' the same row. No tolerance is needed here because the piece has already been snapped
        ' onto the grid.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' This piece's right edge meets the neighbour's g side, so that
                                ' side's colour and number are read.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' With the piece snapped at Top 100, Left 230, only a piece at
                                ' exactly Top 100, Left 260 qualifies.
                                If (triangle37_3.Left + 30) = ctrl2.Left And triangle37_3.Top = ctrl2.Top Then
                                    ' The neighbour's g side must be colour 1 or 4. A mismatch
                                    ' undoes the snap and re-enables the piece, because the snap
                                    ' had disabled it.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' Kept as chiffre3g for row 2 of the window, where it is
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle37_3.Top = triangle37_2.Top
                                        triangle37_3.Left = triangle37_2.Left
                                        triangle37_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If
        ' Third side for attempt 1: a fixed even-numbered piece exactly 53 pixels lower in the
        ' same column. Its h side must be colour 3 or 4, and its number goes to chiffre4h for row
        ' 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Continuing the example, a piece snapped at Top 100, Left 230
                                ' only matches a piece at exactly Top 153, Left 230.
                                If (triangle37_3.Top + 53) = ctrl3.Top And (triangle37_3.Left) = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        ' Same undo as the other mismatch: back to triangle37_2's
                                        ' position, enabled again, and nothing after this point
                                        ' runs.
                                        triangle37_3.Top = triangle37_2.Top
                                        triangle37_3.Left = triangle37_2.Left
                                        triangle37_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If

        ' Occupancy check. It only looks at odd-numbered pieces (_1, _3 and _5), and a fixed one
        ' at exactly the same Top and Left invalidates the spot. This runs after the neighbour
        ' scans, so their flags are already set but are never used when this check exits.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' The loop also visits triangle37_3 itself because 3 is odd, and the
                            ' name test keeps the piece from being counted as occupying its own
                            ' spot.
                            If triangle37_3.Top = ctrl4.Top And triangle37_3.Left = ctrl4.Left And ctrl4.Name <> "triangle37_3" Then
                                ' The piece goes back to triangle37_2's spot and is enabled again.
                                ' Exit Sub then prevents the window and the counter increment even
                                ' though trg1 may be 1.
                                triangle37_3.Enabled = True
                                triangle37_3.Top = triangle37_2.Top
                                triangle37_3.Left = triangle37_2.Left
                                triangle37_3.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' Attempt 1 succeeded, so a new calculseul window is shown and filled. Row 1 (chiffre1,
        ' chiffre2, signe1) is always set, and rows 2 and 3 depend on trd1 and trh1.
        If trg1 = 1 Then
            Dim nouvelle_fenetre As New calculseul()
            nouvelle_fenetre.Show()

            ' operation selects the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". For any other
            ' value, row 1's numbers and sign are left untouched.
            If operation = 1 Then
                nouvelle_fenetre.chiffre1.Text = chiffre2d
                nouvelle_fenetre.chiffre2.Text = chiffre1g
                nouvelle_fenetre.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the value that compares greater goes first. For example,
                ' chiffre2d 3 and chiffre1g 1 give 3 - 1, while chiffre2d 1 would give 1 - 1
                ' through the Else branch.
                If chiffre2d > chiffre1g Then
                    nouvelle_fenetre.chiffre1.Text = chiffre2d
                    nouvelle_fenetre.chiffre2.Text = chiffre1g
                Else
                    nouvelle_fenetre.chiffre1.Text = chiffre1g
                    nouvelle_fenetre.chiffre2.Text = chiffre2d
                End If
                nouvelle_fenetre.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator. Rnd is at least 0 and below 1, so Int(2 * Rnd()
                ' + 1) is 1 or 2, and the two factors are written in either order with equal odds.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    nouvelle_fenetre.chiffre1.Text = chiffre2d
                    nouvelle_fenetre.chiffre2.Text = chiffre1g
                Else
                    nouvelle_fenetre.chiffre1.Text = chiffre1g
                    nouvelle_fenetre.chiffre2.Text = chiffre2d
                End If
                nouvelle_fenetre.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same greater-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    nouvelle_fenetre.chiffre1.Text = chiffre2d
                    nouvelle_fenetre.chiffre2.Text = chiffre1g
                Else
                    nouvelle_fenetre.chiffre1.Text = chiffre1g
                    nouvelle_fenetre.chiffre2.Text = chiffre2d
                End If
                nouvelle_fenetre.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbour was found. It pairs that
            ' neighbour's g number, chiffre3g, with this piece's chiffre1d, using the same sign
            ' and ordering rules as row 1.
            If trd1 = 1 Then


                If operation = 1 Then
                    nouvelle_fenetre.chiffre3.Text = chiffre3g
                    nouvelle_fenetre.chiffre4.Text = chiffre1d
                    nouvelle_fenetre.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        nouvelle_fenetre.chiffre3.Text = chiffre3g
                        nouvelle_fenetre.chiffre4.Text = chiffre1d
                    Else
                        nouvelle_fenetre.chiffre3.Text = chiffre1d
                        nouvelle_fenetre.chiffre4.Text = chiffre3g
                    End If
                    nouvelle_fenetre.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        nouvelle_fenetre.chiffre3.Text = chiffre3g
                        nouvelle_fenetre.chiffre4.Text = chiffre1d
                    Else
                        nouvelle_fenetre.chiffre3.Text = chiffre1d
                        nouvelle_fenetre.chiffre4.Text = chiffre3g
                    End If
                    nouvelle_fenetre.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        nouvelle_fenetre.chiffre3.Text = chiffre3g
                        nouvelle_fenetre.chiffre4.Text = chiffre1d
                    Else
                        nouvelle_fenetre.chiffre3.Text = chiffre1d
                        nouvelle_fenetre.chiffre4.Text = chiffre3g
                    End If
                    nouvelle_fenetre.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when the piece below was found. It pairs chiffre4h with this
            ' piece's chiffre1b under the same rules.
            If trh1 = 1 Then

                If operation = 1 Then
                    nouvelle_fenetre.chiffre5.Text = chiffre4h
                    nouvelle_fenetre.chiffre6.Text = chiffre1b
                    nouvelle_fenetre.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        nouvelle_fenetre.chiffre5.Text = chiffre4h
                        nouvelle_fenetre.chiffre6.Text = chiffre1b
                    Else
                        nouvelle_fenetre.chiffre5.Text = chiffre1b
                        nouvelle_fenetre.chiffre6.Text = chiffre4h
                    End If
                    nouvelle_fenetre.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        nouvelle_fenetre.chiffre5.Text = chiffre4h
                        nouvelle_fenetre.chiffre6.Text = chiffre1b
                    Else
                        nouvelle_fenetre.chiffre5.Text = chiffre1b
                        nouvelle_fenetre.chiffre6.Text = chiffre4h
                    End If
                    nouvelle_fenetre.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        nouvelle_fenetre.chiffre5.Text = chiffre4h
                        nouvelle_fenetre.chiffre6.Text = chiffre1b
                    Else
                        nouvelle_fenetre.chiffre5.Text = chiffre1b
                        nouvelle_fenetre.chiffre6.Text = chiffre4h
                    End If
                    nouvelle_fenetre.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" in both numbers and the result box, and that
            ' result box is disabled.
            If trd1 = 0 Then
                nouvelle_fenetre.chiffre3.Text = "/"
                nouvelle_fenetre.chiffre4.Text = "/"
                nouvelle_fenetre.resultat2.Text = "/"
                nouvelle_fenetre.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                nouvelle_fenetre.chiffre5.Text = "/"
                nouvelle_fenetre.chiffre6.Text = "/"
                nouvelle_fenetre.resultat3.Text = "/"
                nouvelle_fenetre.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are absent. If at least one extra row
            ' exists, total stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                nouvelle_fenetre.total.Text = "/"
                nouvelle_fenetre.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of row 1 and of each filled extra row get
            ' nombrechiffre followed by " x". For example, a nombrechiffre of 3 shows "3 x".
            If chiffremultiple = 1 Then
                nouvelle_fenetre.m1.Text = nombrechiffre & " x"
                nouvelle_fenetre.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    nouvelle_fenetre.m3.Text = nombrechiffre & " x"
                    nouvelle_fenetre.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    nouvelle_fenetre.m5.Text = nombrechiffre & " x"
                    nouvelle_fenetre.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        ' Second attempt, run only when the first did not snap. It mirrors attempt 1 with the
        ' target 30 pixels to the right: the piece snaps to ctrl.Left - 30, and the target's g
        ' side must be colour 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' With a target at Top 100, Left 200, a drop at Top 96, Left 165
                                ' passes, because -4 and 165 - 170 = -5 are both within 10. The
                                ' piece then snaps to Top 100, Left 170.
                                If (triangle37_3.Top - ctrl.Top <= 10) And (triangle37_3.Top - ctrl.Top >= -10) And (triangle37_3.Left - (ctrl.Left - 30) <= 10) And (triangle37_3.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        chiffre2g = chiffreg
                                        triangle37_3.Top = ctrl.Top
                                        triangle37_3.Left = ctrl.Left - 30
                                        triangle37_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' Colour mismatch on the snap target: the piece returns to
                                        ' triangle37_2's position and the handler ends before
                                        ' attempt 3 can run.
                                        triangle37_3.Top = triangle37_2.Top
                                        triangle37_3.Left = triangle37_2.Left

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next


                Next

            Next
            ' The extra neighbour for attempt 2 sits exactly 30 pixels to the left on the same
            ' row. Its d side must be colour 2 or 4, and its number goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Continuing the example, a piece snapped at Left 170, Top 100
                                    ' matches only a piece at exactly Left 140, Top 100.
                                    If triangle37_3.Left - 30 = ctrl2.Left And triangle37_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle37_3.Top = triangle37_2.Top
                                            triangle37_3.Left = triangle37_2.Left
                                            triangle37_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' Piece exactly 53 pixels below in the same column: its h side must be colour 3 or 4,
            ' and its number goes to chiffre4h, the same field attempt 1 uses.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle37_3.Top + 53 = ctrl3.Top And triangle37_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle37_3.Top = triangle37_2.Top
                                            triangle37_3.Left = triangle37_2.Left
                                            triangle37_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next


            End If

            ' Same occupancy check as in attempt 1, run on the spot attempt 2 snapped to. It also
            ' runs when attempt 2 found nothing, which leaves the piece at its dropped position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle37_3.Top = ctrl4.Top And triangle37_3.Left = ctrl4.Left And ctrl4.Name <> "triangle37_3" Then
                                    triangle37_3.Enabled = True
                                    triangle37_3.Top = triangle37_2.Top
                                    triangle37_3.Left = triangle37_2.Left

                                    triangle37_3.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' Window for attempt 2. Row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d
            ' with chiffre1g, and row 3 pairs chiffre4h with chiffre1b, with the same operation
            ' rules as attempt 1.
            If trg2 = 1 Then
                Dim nouvelle_fenetre2 As New calculseul()

                nouvelle_fenetre2.Show()

                If operation = 1 Then
                    nouvelle_fenetre2.chiffre1.Text = chiffre2g
                    nouvelle_fenetre2.chiffre2.Text = chiffre1d
                    nouvelle_fenetre2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        nouvelle_fenetre2.chiffre1.Text = chiffre2g
                        nouvelle_fenetre2.chiffre2.Text = chiffre1d
                    Else
                        nouvelle_fenetre2.chiffre1.Text = chiffre1d
                        nouvelle_fenetre2.chiffre2.Text = chiffre2g
                    End If
                    nouvelle_fenetre2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        nouvelle_fenetre2.chiffre1.Text = chiffre2g
                        nouvelle_fenetre2.chiffre2.Text = chiffre1d
                    Else
                        nouvelle_fenetre2.chiffre1.Text = chiffre1d
                        nouvelle_fenetre2.chiffre2.Text = chiffre2g
                    End If
                    nouvelle_fenetre2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        nouvelle_fenetre2.chiffre1.Text = chiffre2g
                        nouvelle_fenetre2.chiffre2.Text = chiffre1d
                    Else
                        nouvelle_fenetre2.chiffre1.Text = chiffre1d
                        nouvelle_fenetre2.chiffre2.Text = chiffre2g
                    End If
                    nouvelle_fenetre2.signe1.Text = ":"
                End If
                ' Row 2 exists only when the left-hand neighbour was found.
                If trd2 = 1 Then

                    If operation = 1 Then
                        nouvelle_fenetre2.chiffre3.Text = chiffre3d
                        nouvelle_fenetre2.chiffre4.Text = chiffre1g
                        nouvelle_fenetre2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            nouvelle_fenetre2.chiffre3.Text = chiffre3d
                            nouvelle_fenetre2.chiffre4.Text = chiffre1g
                        Else
                            nouvelle_fenetre2.chiffre3.Text = chiffre1g
                            nouvelle_fenetre2.chiffre4.Text = chiffre3d
                        End If
                        nouvelle_fenetre2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            nouvelle_fenetre2.chiffre3.Text = chiffre3d
                            nouvelle_fenetre2.chiffre4.Text = chiffre1g
                        Else
                            nouvelle_fenetre2.chiffre3.Text = chiffre1g
                            nouvelle_fenetre2.chiffre4.Text = chiffre3d
                        End If
                        nouvelle_fenetre2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            nouvelle_fenetre2.chiffre3.Text = chiffre3d
                            nouvelle_fenetre2.chiffre4.Text = chiffre1g
                        Else
                            nouvelle_fenetre2.chiffre3.Text = chiffre1g
                            nouvelle_fenetre2.chiffre4.Text = chiffre3d
                        End If
                        nouvelle_fenetre2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then

                    If operation = 1 Then
                        nouvelle_fenetre2.chiffre5.Text = chiffre4h
                        nouvelle_fenetre2.chiffre6.Text = chiffre1b
                        nouvelle_fenetre2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            nouvelle_fenetre2.chiffre5.Text = chiffre4h
                            nouvelle_fenetre2.chiffre6.Text = chiffre1b
                        Else
                            nouvelle_fenetre2.chiffre5.Text = chiffre1b
                            nouvelle_fenetre2.chiffre6.Text = chiffre4h
                        End If
                        nouvelle_fenetre2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            nouvelle_fenetre2.chiffre5.Text = chiffre4h
                            nouvelle_fenetre2.chiffre6.Text = chiffre1b
                        Else
                            nouvelle_fenetre2.chiffre5.Text = chiffre1b
                            nouvelle_fenetre2.chiffre6.Text = chiffre4h
                        End If
                        nouvelle_fenetre2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            nouvelle_fenetre2.chiffre5.Text = chiffre4h
                            nouvelle_fenetre2.chiffre6.Text = chiffre1b
                        Else
                            nouvelle_fenetre2.chiffre5.Text = chiffre1b
                            nouvelle_fenetre2.chiffre6.Text = chiffre4h
                        End If
                        nouvelle_fenetre2.signe3.Text = ":"
                    End If
                End If
                ' The "/" handling for missing rows and the total box works as in attempt 1, here
                ' keyed on trd2 and trh2.
                If trd2 = 0 Then
                    nouvelle_fenetre2.chiffre3.Text = "/"
                    nouvelle_fenetre2.chiffre4.Text = "/"
                    nouvelle_fenetre2.resultat2.Text = "/"
                    nouvelle_fenetre2.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    nouvelle_fenetre2.chiffre5.Text = "/"
                    nouvelle_fenetre2.chiffre6.Text = "/"
                    nouvelle_fenetre2.resultat3.Text = "/"
                    nouvelle_fenetre2.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    nouvelle_fenetre2.total.Text = "/"
                    nouvelle_fenetre2.total.Enabled = False
                End If

                ' The m label prefixes follow the same rule as in attempt 1, using the attempt 2
                ' flags.
                If chiffremultiple = 1 Then
                    nouvelle_fenetre2.m1.Text = nombrechiffre & " x"
                    nouvelle_fenetre2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        nouvelle_fenetre2.m3.Text = nombrechiffre & " x"
                        nouvelle_fenetre2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        nouvelle_fenetre2.m5.Text = nombrechiffre & " x"
                        nouvelle_fenetre2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If
        ' Third attempt, run only when neither sideways attempt snapped. The target is the piece
        ' directly below, and the tolerance test adds 53 to the Top difference so the piece lines
        ' up 53 pixels above the target.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' With a target at Top 300, Left 200, a drop at Top 250, Left 205
                                ' passes, because 250 - 300 + 53 = 3 and 5 are both within 10. The
                                ' piece snaps to Top 247, Left 200.
                                If (triangle37_3.Top - ctrl.Top + 53 <= 10) And (triangle37_3.Top - ctrl.Top + 53 >= -10) And (triangle37_3.Left - ctrl.Left <= 10) And (triangle37_3.Left - ctrl.Left >= -10) Then
                                    ' The target's h side must be colour 3 or 4. Its number, kept
                                    ' as chiffre2h, is paired with this piece's chiffre1b in row
                                    ' 1.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle37_3.Top = ctrl.Top - 53
                                        triangle37_3.Left = ctrl.Left
                                        triangle37_3.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle37_3.Top = triangle37_2.Top
                                        triangle37_3.Left = triangle37_2.Left
                                       
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next
            ' Neighbour exactly 30 pixels to the left: its d side must be colour 2 or 4, and its
            ' number goes to chiffre3d with trd3 set.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle37_3.Left - 30 = ctrl2.Left And triangle37_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle37_3.Top = triangle37_2.Top
                                            triangle37_3.Left = triangle37_2.Left

                                            triangle37_3.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next


                    Next
                Next
            End If

            ' Neighbour exactly 30 pixels to the right: its g side must be colour 1 or 4, its
            ' number goes to chiffre3g, and trd3 is set as well. Either sideways neighbour
            ' therefore turns on row 2.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle37_3.Left + 30) = ctrl3.Left And triangle37_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle37_3.Top = triangle37_2.Top
                                            triangle37_3.Left = triangle37_2.Left
                                            triangle37_3.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next


                    Next
                Next
            End If

            ' Same occupancy check as the earlier attempts, against odd-numbered fixed pieces at
            ' the exact same spot.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle37_3.Top = ctrl4.Top And triangle37_3.Left = ctrl4.Left And ctrl4.Name <> "triangle37_3" Then
                                    triangle37_3.Enabled = True
                                    triangle37_3.Top = triangle37_2.Top
                                    triangle37_3.Left = triangle37_2.Left
                                    triangle37_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Window for attempt 3. Row 1 pairs chiffre2h with chiffre1b, and row 2 pairs
            ' chiffre3d with chiffre1g under the same operation rules.
            If trg3 = 1 Then
                Dim nouvelle_fenetre3 As New calculseul()
                nouvelle_fenetre3.Show()

                If operation = 1 Then
                    nouvelle_fenetre3.chiffre1.Text = chiffre2h
                    nouvelle_fenetre3.chiffre2.Text = chiffre1b
                    nouvelle_fenetre3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        nouvelle_fenetre3.chiffre1.Text = chiffre2h
                        nouvelle_fenetre3.chiffre2.Text = chiffre1b
                    Else
                        nouvelle_fenetre3.chiffre1.Text = chiffre1b
                        nouvelle_fenetre3.chiffre2.Text = chiffre2h
                    End If
                    nouvelle_fenetre3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        nouvelle_fenetre3.chiffre1.Text = chiffre2h
                        nouvelle_fenetre3.chiffre2.Text = chiffre1b
                    Else
                        nouvelle_fenetre3.chiffre1.Text = chiffre1b
                        nouvelle_fenetre3.chiffre2.Text = chiffre2h
                    End If
                    nouvelle_fenetre3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        nouvelle_fenetre3.chiffre1.Text = chiffre2h
                        nouvelle_fenetre3.chiffre2.Text = chiffre1b
                    Else
                        nouvelle_fenetre3.chiffre1.Text = chiffre1b
                        nouvelle_fenetre3.chiffre2.Text = chiffre2h
                    End If
                    nouvelle_fenetre3.signe1.Text = ":"
                End If
                If trd3 = 1 Then


                    If operation = 1 Then
                        nouvelle_fenetre3.chiffre3.Text = chiffre3d
                        nouvelle_fenetre3.chiffre4.Text = chiffre1g
                        nouvelle_fenetre3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            nouvelle_fenetre3.chiffre3.Text = chiffre3d
                            nouvelle_fenetre3.chiffre4.Text = chiffre1g
                        Else
                            nouvelle_fenetre3.chiffre3.Text = chiffre1g
                            nouvelle_fenetre3.chiffre4.Text = chiffre3d
                        End If
                        nouvelle_fenetre3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            nouvelle_fenetre3.chiffre3.Text = chiffre3d
                            nouvelle_fenetre3.chiffre4.Text = chiffre1g
                        Else
                            nouvelle_fenetre3.chiffre3.Text = chiffre1g
                            nouvelle_fenetre3.chiffre4.Text = chiffre3d
                        End If
                        nouvelle_fenetre3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            nouvelle_fenetre3.chiffre3.Text = chiffre3d
                            nouvelle_fenetre3.chiffre4.Text = chiffre1g
                        Else
                            nouvelle_fenetre3.chiffre3.Text = chiffre1g
                            nouvelle_fenetre3.chiffre4.Text = chiffre3d
                        End If
                        nouvelle_fenetre3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        nouvelle_fenetre3.chiffre5.Text = chiffre4h
                        nouvelle_fenetre3.chiffre6.Text = chiffre1b
                        nouvelle_fenetre3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            nouvelle_fenetre3.chiffre5.Text = chiffre4h
                            nouvelle_fenetre3.chiffre6.Text = chiffre1b
                        Else
                            nouvelle_fenetre3.chiffre5.Text = chiffre1b
                            nouvelle_fenetre3.chiffre6.Text = chiffre4h
                        End If
                        nouvelle_fenetre3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            nouvelle_fenetre3.chiffre5.Text = chiffre4h
                            nouvelle_fenetre3.chiffre6.Text = chiffre1b
                        Else
                            nouvelle_fenetre3.chiffre5.Text = chiffre1b
                            nouvelle_fenetre3.chiffre6.Text = chiffre4h
                        End If
                        nouvelle_fenetre3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            nouvelle_fenetre3.chiffre5.Text = chiffre4h
                            nouvelle_fenetre3.chiffre6.Text = chiffre1b
                        Else
                            nouvelle_fenetre3.chiffre5.Text = chiffre1b
                            nouvelle_fenetre3.chiffre6.Text = chiffre4h
                        End If
                        nouvelle_fenetre3.signe3.Text = ":"
                    End If
                End If
                ' Missing rows get "/" and disabled result boxes, and total is disabled when both
                ' flags are 0, as in the other attempts.
                If trd3 = 0 Then
                    nouvelle_fenetre3.chiffre3.Text = "/"
                    nouvelle_fenetre3.chiffre4.Text = "/"
                    nouvelle_fenetre3.resultat2.Text = "/"
                    nouvelle_fenetre3.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    nouvelle_fenetre3.chiffre5.Text = "/"
                    nouvelle_fenetre3.chiffre6.Text = "/"
                    nouvelle_fenetre3.resultat3.Text = "/"
                    nouvelle_fenetre3.resultat3.Enabled = False

                End If
                If trd3 = 0 And trh3 = 0 Then
                    nouvelle_fenetre3.total.Text = "/"
                    nouvelle_fenetre3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    nouvelle_fenetre3.m1.Text = nombrechiffre & " x"
                    nouvelle_fenetre3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        nouvelle_fenetre3.m3.Text = nombrechiffre & " x"
                        nouvelle_fenetre3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        nouvelle_fenetre3.m5.Text = nombrechiffre & " x"
                        nouvelle_fenetre3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If
        ' Any snap that survived the colour and occupancy checks adds one to compteurtriangle and
        ' shows the new count in compteur. Early exits never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No attempt found a target in range, so the piece is put back at triangle37_2's position.
        ' It is not disabled on this path, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle37_3.Top = triangle37_2.Top
            triangle37_3.Left = triangle37_2.Left

        End If

    End Sub
End Class
