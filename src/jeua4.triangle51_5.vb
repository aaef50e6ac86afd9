' Handles the release of one triangular puzzle piece, triangle51_5, inside Panel1. It tries up to
' three ways of setting the piece against a piece already placed, in a fixed order: 30 px to the
' right of it, then 30 px to its left, then 53 px above it. Each attempt scans controls whose
' names are built as "triangle" & n & "_" & k and passes such names through the shared fields
' couleur1/couleur and chiffre/chiffreg/chiffred/chiffreh to couleur_triangle and chiffrage. A
' successful placement opens a calculseul form holding up to three number pairs and advances the
' on-screen counter. A rejected drop sends the piece back to where triangle51_2 sits.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' The result lives only in shared fields and controls: the piece's position and Enabled state,
    ''' the tr* flags, the chiffre* values, the counter and a new calculseul window. Any Exit Sub
    ''' below skips the counter update and the window.
    ''' </summary>
    Private Sub triangle51_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle51_5.MouseUpEvent
        ' A right-click swaps this piece for triangle51_6 and brings that one to the front. The
        ' placement checks below do not run after a right release.
        If e.button = 2 Then
            triangle51_5.Visible = False
            triangle51_6.Visible = True
            triangle51_6.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is cleared only for the left button. A release with any other button except
        ' the right one still runs the placement checks but leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are not declared in this method, so they keep their values between calls.
        ' Clearing them on every release stops an earlier drop's result from reaching the tests
        ' for 0 and 1 further down.
        trg1 = Nothing ' triangle gauche du triangle 5-1 est à 1 s'il est placé sur un autre
        trd1 = Nothing ' triangle droit du triangle 5-1 est à 1 s'il est placé sur un autre
        trh1 = Nothing ' triangle hauts du triangle 5-1 est à 1 s'il est placé sur un autre

        ' The second set of flags belongs to the left-side attempt: a main anchor flag plus the
        ' flags for the two extra neighbours.
        trg2 = Nothing
        trd2 = Nothing
        trh2 = Nothing

        ' The third set belongs to the attempt that puts the piece above another one.
        trg3 = Nothing
        trd3 = Nothing
        trh3 = Nothing

        ' This piece's own numbers for its g, d and b edges. Each is paired with the number on the
        ' touching edge of a neighbour, forming one row of the calculseul exercise.
        chiffre1g = 5
        chiffre1d = 4
        chiffre1b = 1

        '---------------------------------------------------déplacement du triangle 5-1 sur un autre------------------------------------

        For a = 1 To 61
            ' Only names with an even suffix (2, 4, 6) count as possible anchors. That gives 61 ×
            ' 3 = 183 names, and each one is compared against every control in Panel1.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                ' A built name with no matching control simply matches nothing. A name that
                ' appears twice would be tested twice.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Disabled means already placed; this handler also disables the piece once
                        ' it snaps (see below). Only anchors whose Top is above socle1.Top minus
                        ' one piece height are taken. This limit exists in the anchor scans only,
                        ' not in the later neighbour scans.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 takes off the 8-letter "triangle" prefix. For
                            ' example, "triangle12_4" gives "12_4", so couleur1 becomes
                            ' "coul12_4d" and names the anchor's d edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called right after couleur1 is set, and couleur
                            ' is read after it returns, so the two steps must stay in this order.
                            couleur_triangle()

                            ' The drop is accepted within ±10 px of the point 30 px right of the
                            ' anchor. Example: anchor at Left 100, Top 200; piece released at Left
                            ' 137, Top 195. Then 137 − 130 = 7 and 195 − 200 = −5, both inside the
                            ' range, so the piece snaps to Left 130, Top 200.
                            If triangle51_5.Top - ctrl.Top <= 10 And triangle51_5.Top - ctrl.Top >= -10 And triangle51_5.Left - (ctrl.Left + 30) <= 10 And triangle51_5.Left - (ctrl.Left + 30) >= -10 Then

                                ' On this side only couleur 3 or 4 is accepted. Any other value
                                ' within tolerance sends the piece home and ends the handler, so
                                ' no later candidate is checked. A drop that is not within
                                ' tolerance of any anchor falls through to the home reset at the
                                ' end.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage reads the same "coul…d" name through chiffre, and
                                    ' chiffred is taken right after, in the same way couleur is
                                    ' used after couleur_triangle.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping to exact coordinates matters: the neighbour and
                                    ' overlap scans that follow compare with "=", not within a
                                    ' tolerance.
                                    triangle51_5.Top = ctrl.Top
                                    triangle51_5.Left = ctrl.Left + 30

                                    ' Disabling marks the piece as placed, so scans treat it as an
                                    ' anchor or neighbour. The loops keep going, so a later anchor
                                    ' also within tolerance re-snaps the piece and overwrites
                                    ' chiffre2d.
                                    triangle51_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The home position is taken from triangle51_2's current
                                    ' Top/Left rather than from stored coordinates.
                                    triangle51_5.Top = triangle51_2.Top
                                    triangle51_5.Left = triangle51_2.Left
                                    Exit Sub
                                End If

                            End If


                        End If
                    End If
                Next
            Next
        Next

        '***** triangle du bas gauche 

        If trg1 = 1 Then
            ' With the piece now at an exact position, this scan looks for a placed piece directly
            ' 30 px to its right. Its g edge is then the second pair.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' Uses the g suffix this time, because this neighbour touches the
                                ' piece with its g edge.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: the piece was snapped to Left 130, Top 200, so only a
                                ' disabled control at exactly Left 160, Top 200 qualifies.
                                If triangle51_5.Left + 30 = ctrl2.Left And triangle51_5.Top = ctrl2.Top Then
                                    ' This edge accepts couleur 1 or 4; any other value cancels
                                    ' the whole placement.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The piece was disabled when it snapped, so a rejection
                                        ' here has to re-enable it as well as send it home.
                                        triangle51_5.Top = triangle51_2.Top
                                        triangle51_5.Left = triangle51_2.Left
                                        triangle51_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If


                        End If
                    Next
                Next
            Next
        End If

        '***** triangle haut 

        If trg1 = 1 Then
            ' Looks for a placed piece with the same Left whose Top is exactly 53 px greater. Its
            ' h edge is then paired with this piece's b number.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' Example: the piece at Left 130, Top 200 matches only a disabled
                                ' control at Left 130, Top 253.
                                If triangle51_5.Top + 53 = ctrl3.Top And triangle51_5.Left = ctrl3.Left Then
                                    ' On this edge couleur 1 to 4 are accepted. Any other value,
                                    ' such as 0, rejects the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle51_5.Top = triangle51_2.Top
                                        triangle51_5.Left = triangle51_2.Left
                                        triangle51_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If


                        End If
                    Next
                Next
            Next
        End If

        ' The odd suffixes 1, 3 and 5 are the names this scan covers. If any disabled one already
        ' sits at exactly the piece's position, the drop is cancelled. This runs even when trg1 is
        ' 0, so the piece's release spot itself is tested.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the piece from counting itself as a blocker,
                            ' since it is disabled after snapping.
                            If triangle51_5.Top = ctrl4.Top And triangle51_5.Left = ctrl4.Left And ctrl4.Name <> "triangle51_5" Then
                                triangle51_5.Enabled = True
                                triangle51_5.Top = triangle51_2.Top
                                triangle51_5.Left = triangle51_2.Left
                                triangle51_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Row 1 is always filled. Rows 2 and 3 are filled only when their neighbour flags are set;
        ' otherwise they get placeholders further down.
        If trg1 = 1 Then
            Dim calcul1g As New calculseul
            ' Show is modeless and returns at once. The labels filled after it are set on a window
            ' that is already visible.
            calcul1g.Show()
            ' For addition the neighbour's number goes first and this piece's number second, with
            ' no reordering.
            If operation = 1 Then
                calcul1g.chiffre1.Text = chiffre2d
                calcul1g.chiffre2.Text = chiffre1g
                calcul1g.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first, so the difference is never negative.
                ' Example: chiffre2d = 3, chiffre1g = 5 gives "5 - 3". When the two are equal, the
                ' piece's own number goes first.
                If chiffre2d > chiffre1g Then
                    calcul1g.chiffre1.Text = chiffre2d
                    calcul1g.chiffre2.Text = chiffre1g
                Else
                    calcul1g.chiffre1.Text = chiffre1g
                    calcul1g.chiffre2.Text = chiffre2d
                End If

                calcul1g.signe1.Text = "-"

            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. That picks
                ' either operand order with equal odds. Randomize reseeds from the system timer
                ' before each draw.
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then
                    calcul1g.chiffre1.Text = chiffre2d
                    calcul1g.chiffre2.Text = chiffre1g
                Else
                    calcul1g.chiffre1.Text = chiffre1g
                    calcul1g.chiffre2.Text = chiffre2d
                End If

                calcul1g.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction. Example: 8 and 2
                ' give "8 : 2".
                If chiffre2d > chiffre1g Then
                    calcul1g.chiffre1.Text = chiffre2d
                    calcul1g.chiffre2.Text = chiffre1g
                Else
                    calcul1g.chiffre1.Text = chiffre1g
                    calcul1g.chiffre2.Text = chiffre2d
                End If
                calcul1g.signe1.Text = ":"

            End If

            '********************************************************
            If trd1 = 1 Then
                ' Row 2 pairs the right-hand neighbour's g number with this piece's d number (4).
                ' It uses the same four operation rules as row 1.
                If operation = 1 Then
                    calcul1g.chiffre3.Text = chiffre3g
                    calcul1g.chiffre4.Text = chiffre1d
                    calcul1g.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul1g.chiffre3.Text = chiffre3g
                        calcul1g.chiffre4.Text = chiffre1d
                    Else
                        calcul1g.chiffre3.Text = chiffre1d
                        calcul1g.chiffre4.Text = chiffre3g
                    End If
                    calcul1g.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul1g.chiffre3.Text = chiffre3g
                        calcul1g.chiffre4.Text = chiffre1d
                    Else
                        calcul1g.chiffre3.Text = chiffre1d
                        calcul1g.chiffre4.Text = chiffre3g
                    End If
                    calcul1g.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1g.chiffre3.Text = chiffre3g
                        calcul1g.chiffre4.Text = chiffre1d
                    Else
                        calcul1g.chiffre3.Text = chiffre1d
                        calcul1g.chiffre4.Text = chiffre3g
                    End If
                    calcul1g.signe2.Text = ":"
                End If

            End If
            '********************************************************
            If trh1 = 1 Then
                ' Row 3 pairs the h number of the piece below with this piece's b number (1),
                ' again following the operation rules.
                If operation = 1 Then
                    calcul1g.chiffre5.Text = chiffre4h
                    calcul1g.chiffre6.Text = chiffre1b
                    calcul1g.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul1g.chiffre5.Text = chiffre4h
                        calcul1g.chiffre6.Text = chiffre1b
                    Else
                        calcul1g.chiffre5.Text = chiffre1b
                        calcul1g.chiffre6.Text = chiffre4h
                    End If
                    calcul1g.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul1g.chiffre5.Text = chiffre4h
                        calcul1g.chiffre6.Text = chiffre1b
                    Else
                        calcul1g.chiffre5.Text = chiffre1b
                        calcul1g.chiffre6.Text = chiffre4h
                    End If
                    calcul1g.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul1g.chiffre5.Text = chiffre4h
                        calcul1g.chiffre6.Text = chiffre1b
                    Else
                        calcul1g.chiffre5.Text = chiffre1b
                        calcul1g.chiffre6.Text = chiffre4h
                    End If
                    calcul1g.signe3.Text = ":"
                End If
            End If

            '***********************************************************************************
            If trd1 = 0 Then
                ' With no right-hand neighbour, row 2 shows "/" and its answer field is disabled,
                ' leaving it unusable.
                calcul1g.chiffre3.Text = "/"
                calcul1g.chiffre4.Text = "/"
                calcul1g.resultat2.Text = "/"
                calcul1g.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul1g.chiffre5.Text = "/"
                calcul1g.chiffre6.Text = "/"
                calcul1g.resultat3.Text = "/"
                calcul1g.resultat3.Enabled = False
            End If

            ' With only row 1 in use, the total field is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul1g.total.Text = "/"
                calcul1g.total.Enabled = False
            End If
            '*************************************************************************************


            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, each filled row gets the nombrechiffre & " x" prefix,
                ' for example "3 x" when nombrechiffre is 3. Rows without a neighbour keep their m
                ' labels untouched.
                calcul1g.m1.Text = nombrechiffre & " x"
                calcul1g.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1g.m3.Text = nombrechiffre & " x"
                    calcul1g.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1g.m5.Text = nombrechiffre & " x"
                    calcul1g.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' The left-side attempt runs only when the right-side one found no anchor, which gives the
        ' right side priority.
        If trg1 = 0 Then


            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then


                                ' Here the anchor's g edge is the one touching the piece, so the g
                                ' suffix is used.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The target point is 30 px left of the anchor. Example: anchor at
                                ' Left 100, Top 200, piece released at Left 65, Top 208. Then 65 −
                                ' 70 = −5 and 208 − 200 = 8, so the piece snaps to Left 70, Top
                                ' 200.
                                If triangle51_5.Top - ctrl.Top <= 10 And triangle51_5.Top - ctrl.Top >= -10 And triangle51_5.Left - (ctrl.Left - 30) <= 10 And triangle51_5.Left - (ctrl.Left - 30) >= -10 Then

                                    ' The anchor's g edge accepts couleur 1 or 4; other values
                                    ' within tolerance send the piece home.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle51_5.Top = ctrl.Top
                                        triangle51_5.Left = ctrl.Left - 30

                                        triangle51_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only here and never cleared in this
                                        ' handler, so it stays 1 after any later drop.
                                        gauche = 1
                                    Else
                                        triangle51_5.Top = triangle51_2.Top
                                        triangle51_5.Left = triangle51_2.Left
                                        Exit Sub
                                    End If

                                End If


                            End If
                        End If
                    Next
                Next
            Next

            ' The second neighbour for this attempt is a placed piece exactly 30 px left of the
            ' snapped piece. It is read on its d edge.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Example: the piece at Left 70, Top 200 matches only a
                                    ' disabled control at Left 40, Top 200.
                                    If triangle51_5.Left - 30 = ctrl2.Left And triangle51_5.Top = ctrl2.Top Then
                                        ' The d edge accepts couleur 3 or 4, the same rule as the
                                        ' first attempt's anchor.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle51_5.Top = triangle51_2.Top
                                            triangle51_5.Left = triangle51_2.Left
                                            triangle51_5.Enabled = True


                                            Exit Sub
                                        End If
                                    End If

                                End If


                            End If
                        Next
                    Next
                Next
            End If

            '***** triangle haut 

            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    ' Example: the piece at Left 70, Top 200 matches a disabled
                                    ' control at Left 70, Top 253.
                                    If triangle51_5.Top + 53 = ctrl3.Top And triangle51_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle51_5.Top = triangle51_2.Top
                                            triangle51_5.Left = triangle51_2.Left
                                            triangle51_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If


                            End If
                        Next
                    Next
                Next
            End If

            ' The same exact-overlap check as before, run after every left-side scan so that a
            ' conflicting placement is cancelled.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle51_5.Top = ctrl4.Top And triangle51_5.Left = ctrl4.Left And ctrl4.Name <> "triangle51_5" Then
                                    triangle51_5.Enabled = True
                                    triangle51_5.Top = triangle51_2.Top
                                    triangle51_5.Left = triangle51_2.Left
                                    triangle51_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the anchor's g number (chiffre2g) with this piece's d number (4). This
            ' is the reverse of the first attempt, because the touching edges are swapped.
            If trg2 = 1 Then
                Dim calcul2g As New calculseul
                calcul2g.Show()
                If operation = 1 Then
                    calcul2g.chiffre1.Text = chiffre2g
                    calcul2g.chiffre2.Text = chiffre1d
                    calcul2g.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul2g.chiffre1.Text = chiffre2g
                        calcul2g.chiffre2.Text = chiffre1d
                    Else
                        calcul2g.chiffre1.Text = chiffre1d
                        calcul2g.chiffre2.Text = chiffre2g
                    End If

                    calcul2g.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calcul2g.chiffre1.Text = chiffre2g
                        calcul2g.chiffre2.Text = chiffre1d
                    Else
                        calcul2g.chiffre1.Text = chiffre1d
                        calcul2g.chiffre2.Text = chiffre2g
                    End If

                    calcul2g.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2g.chiffre1.Text = chiffre2g
                        calcul2g.chiffre2.Text = chiffre1d
                    Else
                        calcul2g.chiffre1.Text = chiffre1d
                        calcul2g.chiffre2.Text = chiffre2g
                    End If
                    calcul2g.signe1.Text = ":"

                End If

                '********************************************************
                If trd2 = 1 Then
                    ' Row 2 pairs the left neighbour's d number with this piece's g number (5).
                    If operation = 1 Then
                        calcul2g.chiffre3.Text = chiffre3d
                        calcul2g.chiffre4.Text = chiffre1g
                        calcul2g.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2g.chiffre3.Text = chiffre3d
                            calcul2g.chiffre4.Text = chiffre1g
                        Else
                            calcul2g.chiffre3.Text = chiffre1g
                            calcul2g.chiffre4.Text = chiffre3d
                        End If
                        calcul2g.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2g.chiffre3.Text = chiffre3d
                            calcul2g.chiffre4.Text = chiffre1g
                        Else
                            calcul2g.chiffre3.Text = chiffre1g
                            calcul2g.chiffre4.Text = chiffre3d
                        End If
                        calcul2g.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2g.chiffre3.Text = chiffre3d
                            calcul2g.chiffre4.Text = chiffre1g
                        Else
                            calcul2g.chiffre3.Text = chiffre1g
                            calcul2g.chiffre4.Text = chiffre3d
                        End If
                        calcul2g.signe2.Text = ":"
                    End If

                End If
                '********************************************************
                If trh2 = 1 Then
                    ' Row 3 reuses chiffre4h, which is shared with the first attempt and was set
                    ' by the below scan above when trh2 is 1.
                    If operation = 1 Then
                        calcul2g.chiffre5.Text = chiffre4h
                        calcul2g.chiffre6.Text = chiffre1b
                        calcul2g.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2g.chiffre5.Text = chiffre4h
                            calcul2g.chiffre6.Text = chiffre1b
                        Else
                            calcul2g.chiffre5.Text = chiffre1b
                            calcul2g.chiffre6.Text = chiffre4h
                        End If
                        calcul2g.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2g.chiffre5.Text = chiffre4h
                            calcul2g.chiffre6.Text = chiffre1b
                        Else
                            calcul2g.chiffre5.Text = chiffre1b
                            calcul2g.chiffre6.Text = chiffre4h
                        End If
                        calcul2g.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2g.chiffre5.Text = chiffre4h
                            calcul2g.chiffre6.Text = chiffre1b
                        Else
                            calcul2g.chiffre5.Text = chiffre1b
                            calcul2g.chiffre6.Text = chiffre4h
                        End If
                        calcul2g.signe3.Text = ":"
                    End If
                End If

                '***********************************************************************************
                If trd2 = 0 Then
                    ' Placeholders for the missing rows follow the same rules as in the first
                    ' form.
                    calcul2g.chiffre3.Text = "/"
                    calcul2g.chiffre4.Text = "/"
                    calcul2g.resultat2.Text = "/"
                    calcul2g.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul2g.chiffre5.Text = "/"
                    calcul2g.chiffre6.Text = "/"
                    calcul2g.resultat3.Text = "/"
                    calcul2g.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul2g.total.Text = "/"
                    calcul2g.total.Enabled = False
                End If
                '*************************************************************************************


                If chiffremultiple = 1 Then
                    calcul2g.m1.Text = nombrechiffre & " x"
                    calcul2g.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2g.m3.Text = nombrechiffre & " x"
                        calcul2g.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2g.m5.Text = nombrechiffre & " x"
                        calcul2g.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If


        End If

        ' The third attempt, placing the piece above an anchor, is tried only when neither side
        ' attempt matched.
        If trg1 = 0 And trg2 = 0 Then


            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' The anchor is read on its h edge, which touches this piece's b
                                ' edge.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Adding 53 makes the test centre on a point 53 px above the
                                ' anchor. Example: anchor Top 300, Left 100; piece released at Top
                                ' 250, Left 104. Then 250 − 300 + 53 = 3 and 104 − 100 = 4, both
                                ' within ±10, so the piece snaps to Top 247, Left 100.
                                If triangle51_5.Top - ctrl.Top + 53 <= 10 And triangle51_5.Top - ctrl.Top + 53 >= -10 And triangle51_5.Left - ctrl.Left <= 10 And triangle51_5.Left - ctrl.Left >= -10 Then

                                    ' Any couleur from 1 to 4 is accepted for this edge.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        ' Snapping uses the same −53 offset as the tolerance test,
                                        ' so the later exact-equality scans line up.
                                        triangle51_5.Top = ctrl.Top - 53
                                        triangle51_5.Left = ctrl.Left

                                        triangle51_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle51_5.Top = triangle51_2.Top
                                        triangle51_5.Left = triangle51_2.Left
                                        Exit Sub
                                    End If

                                End If


                            End If
                        End If
                    Next
                Next
            Next

            ' Looks for a placed piece exactly 30 px to the left on the same row, read on its d
            ' edge.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Example: the piece at Left 100, Top 247 matches a disabled
                                    ' control at Left 70, Top 247.
                                    If triangle51_5.Left - 30 = ctrl2.Left And triangle51_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle51_5.Top = triangle51_2.Top
                                            triangle51_5.Left = triangle51_2.Left
                                            triangle51_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If


                            End If
                        Next
                    Next
                Next
            End If

            ' Looks for a placed piece exactly 30 px to the right on the same row, read on its g
            ' edge.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    ' Example: the piece at Left 100, Top 247 matches a disabled
                                    ' control at Left 130, Top 247. A match here also sets trd3,
                                    ' the same flag as the left-hand scan.
                                    If triangle51_5.Left + 30 = ctrl3.Left And triangle51_5.Top = ctrl3.Top Then
                                        ' The g edge accepts couleur 1 or 4; any other value
                                        ' cancels the placement.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle51_5.Top = triangle51_2.Top
                                            triangle51_5.Left = triangle51_2.Left
                                            triangle51_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If


                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap check, run after the third attempt's neighbour scans.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle51_5.Top = ctrl4.Top And triangle51_5.Left = ctrl4.Left And ctrl4.Name <> "triangle51_5" Then
                                    triangle51_5.Enabled = True
                                    triangle51_5.Top = triangle51_2.Top
                                    triangle51_5.Left = triangle51_2.Left
                                    triangle51_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the anchor's h number (chiffre2h) with this piece's b number (1).
            ' Ordering follows the same per-operation rules as the other forms.
            If trg3 = 1 Then
                Dim calcul3d As New calculseul
                calcul3d.Show()
                If operation = 1 Then
                    calcul3d.chiffre1.Text = chiffre2h
                    calcul3d.chiffre2.Text = chiffre1b
                    calcul3d.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul3d.chiffre1.Text = chiffre2h
                        calcul3d.chiffre2.Text = chiffre1b
                    Else
                        calcul3d.chiffre1.Text = chiffre1b
                        calcul3d.chiffre2.Text = chiffre2h
                    End If

                    calcul3d.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calcul3d.chiffre1.Text = chiffre2h
                        calcul3d.chiffre2.Text = chiffre1b
                    Else
                        calcul3d.chiffre1.Text = chiffre1b
                        calcul3d.chiffre2.Text = chiffre2h
                    End If

                    calcul3d.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3d.chiffre1.Text = chiffre2h
                        calcul3d.chiffre2.Text = chiffre1b
                    Else
                        calcul3d.chiffre1.Text = chiffre1b
                        calcul3d.chiffre2.Text = chiffre2h
                    End If
                    calcul3d.signe1.Text = ":"

                End If

                '********************************************************
                If trd3 = 1 Then
                    ' Row 2 pairs chiffre3d with this piece's g number (5) whenever trd3 is 1.
                    If operation = 1 Then
                        calcul3d.chiffre3.Text = chiffre3d
                        calcul3d.chiffre4.Text = chiffre1g
                        calcul3d.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3d.chiffre3.Text = chiffre3d
                            calcul3d.chiffre4.Text = chiffre1g
                        Else
                            calcul3d.chiffre3.Text = chiffre1g
                            calcul3d.chiffre4.Text = chiffre3d
                        End If
                        calcul3d.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3d.chiffre3.Text = chiffre3d
                            calcul3d.chiffre4.Text = chiffre1g
                        Else
                            calcul3d.chiffre3.Text = chiffre1g
                            calcul3d.chiffre4.Text = chiffre3d
                        End If
                        calcul3d.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3d.chiffre3.Text = chiffre3d
                            calcul3d.chiffre4.Text = chiffre1g
                        Else
                            calcul3d.chiffre3.Text = chiffre1g
                            calcul3d.chiffre4.Text = chiffre3d
                        End If
                        calcul3d.signe2.Text = ":"
                    End If

                End If
                '********************************************************
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3d.chiffre5.Text = chiffre4h
                        calcul3d.chiffre6.Text = chiffre1b
                        calcul3d.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3d.chiffre5.Text = chiffre4h
                            calcul3d.chiffre6.Text = chiffre1b
                        Else
                            calcul3d.chiffre5.Text = chiffre1b
                            calcul3d.chiffre6.Text = chiffre4h
                        End If
                        calcul3d.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3d.chiffre5.Text = chiffre4h
                            calcul3d.chiffre6.Text = chiffre1b
                        Else
                            calcul3d.chiffre5.Text = chiffre1b
                            calcul3d.chiffre6.Text = chiffre4h
                        End If
                        calcul3d.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3d.chiffre5.Text = chiffre4h
                            calcul3d.chiffre6.Text = chiffre1b
                        Else
                            calcul3d.chiffre5.Text = chiffre1b
                            calcul3d.chiffre6.Text = chiffre4h
                        End If
                        calcul3d.signe3.Text = ":"
                    End If
                End If

                '***********************************************************************************
                If trd3 = 0 Then
                    ' Placeholders for unused rows, as in the other two forms.
                    calcul3d.chiffre3.Text = "/"
                    calcul3d.chiffre4.Text = "/"
                    calcul3d.resultat2.Text = "/"
                    calcul3d.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul3d.chiffre5.Text = "/"
                    calcul3d.chiffre6.Text = "/"
                    calcul3d.resultat3.Text = "/"
                    calcul3d.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul3d.total.Text = "/"
                    calcul3d.total.Enabled = False
                End If
                '*************************************************************************************


                If chiffremultiple = 1 Then
                    calcul3d.m1.Text = nombrechiffre & " x"
                    calcul3d.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3d.m3.Text = nombrechiffre & " x"
                        calcul3d.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3d.m5.Text = nombrechiffre & " x"
                        calcul3d.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If


        End If
        ' The counter advances only for a placement that reached this point, one per release.
        ' compteurtriangle is shared state and is shown through compteur.Text.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


        ' A drop that matched no anchor sends the piece back to triangle51_2's position. Its
        ' Enabled state stays as it was, because no snap disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle51_5.Top = triangle51_2.Top
            triangle51_5.Left = triangle51_2.Left
        End If


    End Sub

End Class
