' Handles releasing the draggable piece triangle47_6 on Panel1. It tries to snap the piece next to
' a piece already placed, checks the colour code on each touching side, and then either locks the
' piece in place or sends it back to triangle47_1's position. Three placements are tried in a
' fixed order: beside a placed piece on its left, beside one on its right, then under one. Only
' the first that works is used, and it sets a trg flag that gates the later checks. Each matched
' side yields a number that is paired with one of this piece's own three values. These pairs then
' fill a new calculseul form using the shared operation code.
Imports System.Math
Imports System.Resources
Imports System.Runtime.InteropServices
Imports System.Media
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs when the mouse is released over triangle47_6, and its Top and Left at that moment are
    ''' the drop point tested below. The shared fields couleur1/couleur and
    ''' chiffre/chiffred/chiffreg/chiffreb pass inputs to couleur_triangle and chiffrage and read
    ''' their results, so each call is preceded by setting the side name it works on.
    ''' </summary>
    Private Sub triangle47_6_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle47_6.MouseUpEvent
        ' The right button swaps this control for triangle47_1 and brings that one to the front.
        ' The drop checks below do not run afterwards.
        If e.button = 2 Then 'clique droit
            triangle47_6.Visible = False
            triangle47_1.Visible = True

            triangle47_1.BringToFront()
            ' Leaving here also skips the flag resets, so the trg, trd and trh flags keep whatever
            ' the previous release left in them.
            Exit Sub

        End If

        If e.button = 1 Then 'clique gauche
            ' A release with any button other than the left or right one leaves _mouseDown
            ' unchanged but still runs every drop check below.
            _mouseDown = False

        End If


        ' All nine flags are reset on each non-right release. trg1, trg2 and trg3 record which
        ' placement succeeded, and the trd and trh flags with the same digit record whether a
        ' second and a third neighbour matched for that placement. Together they decide which rows
        ' of the result form are filled and whether the counter moves.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the numbers this piece carries on its g, d and h sides, and each is paired
        ' with the number read from the neighbour side it touches. For example, a left neighbour's
        ' d side meets this piece's g side, so chiffre2d is paired with chiffre1g = 2.
        chiffre1g = 2
        chiffre1d = 7
        chiffre1h = 3

        ' First placement: the piece sits to the right of a placed piece. The loops build the 183
        ' names triangle1_1 to triangle61_5 with odd suffixes 1, 3 and 5, and scan every Panel1
        ' control for each name. triangle47_6 itself has an even suffix, so it never shows up in
        ' these neighbour scans.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' Only disabled controls count as placed pieces. A drop is considered only
                        ' while the piece's Top lies above socle1's top by more than
                        ' triangle1_1.Height; a lower drop matches nothing and ends in the return
                        ' home near the end.
                        If ctrl.Enabled = False And triangle47_6.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_3" gives "coul12_3d". couleur_triangle is then called,
                            ' and couleur is read as that neighbour's d-side colour code.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()


                            ' The drop must lie within 10 pixels of the spot 30 pixels right of
                            ' the neighbour, at the same height. For example, with a neighbour at
                            ' Left 100 and Top 200, a drop at Left 137, Top 195 gives |137 - 130|
                            ' = 7 and |195 - 200| = 5, so it qualifies.
                            If (Abs(triangle47_6.Top - ctrl.Top) <= 10) And (Abs(triangle47_6.Left - (ctrl.Left + 30)) <= 10) Then

                                ' Every code from 1 to 4 is accepted on a neighbour's d side.
                                ' chiffrage is fed the same side name, and its chiffred result
                                ' becomes chiffre2d, the first number of row 1.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is snapped to exactly Left + 30 at the neighbour's
                                    ' Top, so the follow-up checks below can test exact equality.
                                    ' The scan still runs to the end, so a later qualifying
                                    ' neighbour is also tested against the piece.
                                    triangle47_6.Top = ctrl.Top
                                    triangle47_6.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, the same mark the
                                    ' scans look for on other pieces.
                                    triangle47_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Any other code on a neighbour within the window rejects the
                                    ' drop at once. The piece goes back to triangle47_1's position
                                    ' and nothing further is checked, even if another neighbour
                                    ' would have matched.
                                    triangle47_6.Top = triangle47_1.Top
                                    triangle47_6.Left = triangle47_1.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With the piece snapped, a placed piece whose Left equals this piece's Left + 30 at the
        ' same Top is its right neighbour. It touches this piece's d side with its own g side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact pixel equality is required here, unlike the 10-pixel
                                ' window used for the first snap.
                                If (triangle47_6.Left + 30) = ctrl2.Left And triangle47_6.Top = ctrl2.Top Then

                                    ' Only codes 1 or 4 are accepted on a g side, and the
                                    ' neighbour's chiffreg number is kept as chiffre3g for row 2.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg


                                        trd1 = 1

                                    Else
                                        ' A mismatch undoes the placement: the piece returns home
                                        ' and is re-enabled so it can be dragged again. trg1 stays
                                        ' 1, but Exit Sub skips the form and the counter.
                                        triangle47_6.Top = triangle47_1.Top
                                        triangle47_6.Left = triangle47_1.Left
                                        triangle47_6.Enabled = True

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third side: a placed piece exactly 53 pixels higher at the same Left touches this
        ' piece's h side with its b side. Only codes 2 or 4 are accepted, and its number becomes
        ' chiffre4b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' The 53-pixel vertical step used here matches the offset used by
                                ' the third placement's snap further down.
                                If (triangle47_6.Top - 53) = ctrl3.Top And triangle47_6.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb


                                        trh1 = 1

                                    Else
                                        ' As with the right neighbour, a rejected b side sends the
                                        ' piece home re-enabled and skips the form and the
                                        ' counter.
                                        triangle47_6.Top = triangle47_1.Top
                                        triangle47_6.Left = triangle47_1.Left
                                        triangle47_6.Enabled = True

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This overlap guard runs whether or not the piece snapped. A placed control with an even
        ' suffix (2, 4 or 6), which the neighbour scans skip, at exactly the same Top and Left
        ' means the spot is taken. In that case the piece goes home re-enabled, and the name test
        ' keeps the piece from matching itself.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle47_6.Top = ctrl4.Top And triangle47_6.Left = ctrl4.Left And ctrl4.Name <> "triangle47_6" Then

                                triangle47_6.Enabled = True

                                triangle47_6.Top = triangle47_1.Top
                                triangle47_6.Left = triangle47_1.Left
                                triangle47_6.Enabled = True
                                Exit Sub

                            End If

                        End If
                    End If

                Next
            Next
        Next

        ' A new calculseul form is opened for the first placement. Row 1 shows the left
        ' neighbour's number against this piece's g value, with the sign chosen by the shared
        ' operation code 1 to 4. Any other code leaves row 1's numbers and sign untouched.
        If trg1 = 1 Then
            Dim simulation As New calculseul()
            simulation.Show()
            ' Addition keeps a fixed order: the neighbour's number first, this piece's value
            ' second.
            If operation = 1 Then
                simulation.chiffre1.Text = chiffre2d
                simulation.chiffre2.Text = chiffre1g
                simulation.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the greater value goes first, so the row reads larger minus
                ' smaller. For example, chiffre2d = 5 against chiffre1g = 2 shows 5 - 2, while
                ' chiffre2d = 1 shows 2 - 1.
                If chiffre2d > chiffre1g Then
                    simulation.chiffre1.Text = chiffre2d
                    simulation.chiffre2.Text = chiffre1g
                Else : simulation.chiffre1.Text = chiffre1g
                    simulation.chiffre2.Text = chiffre2d
                End If
                simulation.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. For example, Rnd = 0.7 gives Int(2.4) = 2, and the two factors are shown
                ' in swapped order.
                mul = Int(2 * Rnd() + 1) 'random entre 1 et 2
                If mul = 1 Then
                    simulation.chiffre1.Text = chiffre2d
                    simulation.chiffre2.Text = chiffre1g
                Else
                    simulation.chiffre1.Text = chiffre1g
                    simulation.chiffre2.Text = chiffre2d
                End If
                simulation.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same greater-first order as subtraction, so the first number
                ' is never smaller than the second.
                If chiffre2d > chiffre1g Then
                    simulation.chiffre1.Text = chiffre2d
                    simulation.chiffre2.Text = chiffre1g
                Else : simulation.chiffre1.Text = chiffre1g
                    simulation.chiffre2.Text = chiffre2d
                End If
                simulation.signe1.Text = ":"
            End If


            ' Row 2 pairs the right neighbour's g-side number, chiffre3g, with this piece's d
            ' value 7, under the same four operation rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    simulation.chiffre3.Text = chiffre3g
                    simulation.chiffre4.Text = chiffre1d
                    simulation.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        simulation.chiffre3.Text = chiffre3g
                        simulation.chiffre4.Text = chiffre1d
                    Else : simulation.chiffre3.Text = chiffre1d
                        simulation.chiffre4.Text = chiffre3g
                    End If
                    simulation.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1) 'random entre 1 et 2
                    If mul = 1 Then
                        simulation.chiffre3.Text = chiffre3g
                        simulation.chiffre4.Text = chiffre1d
                    Else
                        simulation.chiffre3.Text = chiffre1d
                        simulation.chiffre4.Text = chiffre3g
                    End If
                    simulation.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        simulation.chiffre3.Text = chiffre3g
                        simulation.chiffre4.Text = chiffre1d
                    Else : simulation.chiffre3.Text = chiffre1d
                        simulation.chiffre4.Text = chiffre3g
                    End If
                    simulation.signe2.Text = ":"
                End If

            End If


            ' Row 3 pairs the upper neighbour's b-side number, chiffre4b, with this piece's h
            ' value 3.
            If trh1 = 1 Then
                If operation = 1 Then
                    simulation.chiffre5.Text = chiffre4b
                    simulation.chiffre6.Text = chiffre1h
                    simulation.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        simulation.chiffre5.Text = chiffre4b
                        simulation.chiffre6.Text = chiffre1h
                    Else : simulation.chiffre5.Text = chiffre1h
                        simulation.chiffre6.Text = chiffre4b
                    End If
                    simulation.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1) 'random entre 1 et 2
                    If mul = 1 Then
                        simulation.chiffre5.Text = chiffre4b
                        simulation.chiffre6.Text = chiffre1h
                    Else
                        simulation.chiffre5.Text = chiffre1h
                        simulation.chiffre6.Text = chiffre4b
                    End If
                    simulation.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        simulation.chiffre5.Text = chiffre4b
                        simulation.chiffre6.Text = chiffre1h
                    Else : simulation.chiffre5.Text = chiffre1h
                        simulation.chiffre6.Text = chiffre4b
                    End If
                    simulation.signe3.Text = ":"
                End If
            End If

            ' A row with no matched neighbour shows "/" in both number boxes and in its result
            ' box, and that result box is disabled.
            If trd1 = 0 Then
                simulation.chiffre3.Text = "/"
                simulation.chiffre4.Text = "/"
                simulation.resultat2.Text = "/"
                simulation.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                simulation.chiffre5.Text = "/"
                simulation.chiffre6.Text = "/"
                simulation.resultat3.Text = "/"
                simulation.resultat3.Enabled = False
            End If
            ' The total box is disabled only when row 1 is the sole filled row; a single extra
            ' matched side keeps it enabled.
            If trd1 = 0 And trh1 = 0 Then
                simulation.total.Text = "/"
                simulation.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each filled row's labels get nombrechiffre followed by "
            ' x". For example, nombrechiffre 3 shows "3 x", while rows showing "/" keep their
            ' labels as they were.
            If chiffremultiple = 1 Then
                simulation.m1.Text = CStr(nombrechiffre) + " x"
                simulation.m2.Text = CStr(nombrechiffre) + " x"
                If trd1 = 1 Then
                    simulation.m3.Text = CStr(nombrechiffre) + " x"
                    simulation.m4.Text = CStr(nombrechiffre) + " x"
                End If
                If trh1 = 1 Then

                    simulation.m5.Text = CStr(nombrechiffre) + " x"
                    simulation.m6.Text = CStr(nombrechiffre) + " x"
                End If
            End If


        End If

        ' Second placement, tried only when the first failed: the piece sits 30 pixels left of a
        ' placed piece and touches that piece's g side, which must carry code 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle47_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The window mirrors the first placement: within 10 pixels of
                                ' ctrl.Left - 30 and of the same Top.
                                If (Abs(triangle47_6.Top - ctrl.Top) <= 10) And (Abs(triangle47_6.Left - (ctrl.Left - 30)) <= 10) Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's number is kept as chiffre2g, and gauche
                                        ' is set to 1 as well as trg2.
                                        chiffre2g = chiffreg
                                        triangle47_6.Top = ctrl.Top
                                        triangle47_6.Left = ctrl.Left - 30
                                        triangle47_6.Enabled = False
                                        trg2 = 1
                                        gauche = 1

                                    Else
                                        ' A rejected code here sends the piece home and ends the
                                        ' handler at once, just as in the first placement.
                                        triangle47_6.Top = triangle47_1.Top
                                        triangle47_6.Left = triangle47_1.Left

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' A placed piece exactly 30 pixels further left touches this piece's g side with its d
            ' side. Codes 1 to 4 are accepted, and its number becomes chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If (triangle47_6.Left - 30) = ctrl2.Left And triangle47_6.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred


                                            trd2 = 1

                                        Else
                                            triangle47_6.Top = triangle47_1.Top
                                            triangle47_6.Left = triangle47_1.Left
                                            triangle47_6.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The upper neighbour is checked exactly as in the first placement, reusing chiffre4b
            ' and setting trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If (triangle47_6.Top - 53) = ctrl3.Top And triangle47_6.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb


                                            trh2 = 1

                                        Else
                                            triangle47_6.Top = triangle47_1.Top
                                            triangle47_6.Left = triangle47_1.Left
                                            triangle47_6.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap guard as above is applied to the spot just snapped.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_6.Top = ctrl4.Top And triangle47_6.Left = ctrl4.Left And ctrl4.Name <> "triangle47_6" Then

                                    triangle47_6.Enabled = True

                                    triangle47_6.Top = triangle47_1.Top
                                    triangle47_6.Left = triangle47_1.Left
                                    triangle47_6.Enabled = True
                                    Exit Sub

                                End If

                            End If
                        End If

                    Next
                Next
            Next

            ' Here row 1 pairs chiffre2g with this piece's d value, row 2 pairs chiffre3d with its
            ' g value, and row 3 pairs chiffre4b with its h value, each under the same operation
            ' rules.
            If trg2 = 1 Then
                Dim simulation As New calculseul()
                simulation.Show()
                If operation = 1 Then
                    simulation.chiffre1.Text = chiffre2g
                    simulation.chiffre2.Text = chiffre1d
                    simulation.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        simulation.chiffre1.Text = chiffre2g
                        simulation.chiffre2.Text = chiffre1d
                    Else : simulation.chiffre1.Text = chiffre1d
                        simulation.chiffre2.Text = chiffre2g
                    End If
                    simulation.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1) 'random entre 1 et 2
                    If mul = 1 Then
                        simulation.chiffre1.Text = chiffre2g
                        simulation.chiffre2.Text = chiffre1d
                    Else
                        simulation.chiffre1.Text = chiffre1d
                        simulation.chiffre2.Text = chiffre2g
                    End If
                    simulation.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        simulation.chiffre1.Text = chiffre2g
                        simulation.chiffre2.Text = chiffre1d
                    Else : simulation.chiffre1.Text = chiffre1d
                        simulation.chiffre2.Text = chiffre2g
                    End If
                    simulation.signe1.Text = ":"
                End If


                If trd2 = 1 Then
                    If operation = 1 Then
                        simulation.chiffre3.Text = chiffre3d
                        simulation.chiffre4.Text = chiffre1g
                        simulation.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            simulation.chiffre3.Text = chiffre3d
                            simulation.chiffre4.Text = chiffre1g
                        Else : simulation.chiffre3.Text = chiffre1g
                            simulation.chiffre4.Text = chiffre3d
                        End If
                        simulation.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1) 'random entre 1 et 2
                        If mul = 1 Then
                            simulation.chiffre3.Text = chiffre3d
                            simulation.chiffre4.Text = chiffre1g
                        Else
                            simulation.chiffre3.Text = chiffre1g
                            simulation.chiffre4.Text = chiffre3d
                        End If
                        simulation.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            simulation.chiffre3.Text = chiffre3d
                            simulation.chiffre4.Text = chiffre1g
                        Else : simulation.chiffre3.Text = chiffre1g
                            simulation.chiffre4.Text = chiffre3d
                        End If
                        simulation.signe2.Text = ":"
                    End If

                End If


                If trh2 = 1 Then
                    If operation = 1 Then
                        simulation.chiffre5.Text = chiffre4b
                        simulation.chiffre6.Text = chiffre1h
                        simulation.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            simulation.chiffre5.Text = chiffre4b
                            simulation.chiffre6.Text = chiffre1h
                        Else : simulation.chiffre5.Text = chiffre1h
                            simulation.chiffre6.Text = chiffre4b
                        End If
                        simulation.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1) 'random entre 1 et 2
                        If mul = 1 Then
                            simulation.chiffre5.Text = chiffre4b
                            simulation.chiffre6.Text = chiffre1h
                        Else
                            simulation.chiffre5.Text = chiffre1h
                            simulation.chiffre6.Text = chiffre4b
                        End If
                        simulation.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            simulation.chiffre5.Text = chiffre4b
                            simulation.chiffre6.Text = chiffre1h
                        Else : simulation.chiffre5.Text = chiffre1h
                            simulation.chiffre6.Text = chiffre4b
                        End If
                        simulation.signe3.Text = ":"
                    End If
                End If

                ' Unmatched rows are blanked with "/" and the total is disabled under the same
                ' rules as the first placement.
                If trd2 = 0 Then
                    simulation.chiffre3.Text = "/"
                    simulation.chiffre4.Text = "/"
                    simulation.resultat2.Text = "/"
                    simulation.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    simulation.chiffre5.Text = "/"
                    simulation.chiffre6.Text = "/"
                    simulation.resultat3.Text = "/"
                    simulation.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    simulation.total.Text = "/"
                    simulation.total.Enabled = False
                End If


                If chiffremultiple = 1 Then
                    simulation.m1.Text = CStr(nombrechiffre) + " x"
                    simulation.m2.Text = CStr(nombrechiffre) + " x"
                    If trd2 = 1 Then
                        simulation.m3.Text = CStr(nombrechiffre) + " x"
                        simulation.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh2 = 1 Then

                        simulation.m5.Text = CStr(nombrechiffre) + " x"
                        simulation.m6.Text = CStr(nombrechiffre) + " x"
                    End If

                End If


            End If
        End If

        ' Third placement, tried only when neither side placement worked: the piece sits directly
        ' under a placed piece and touches its b side, which must carry code 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle47_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' For example, a neighbour at Top 200 and Left 100 accepts a drop
                                ' at Top 260, Left 95, since |260 - 200 - 53| = 7 and |95 - 100| =
                                ' 5. The piece is then set to Top 253 and Left 100.
                                If (Abs(triangle47_6.Top - ctrl.Top - 53) <= 10) And (Abs(triangle47_6.Left - ctrl.Left) <= 10) Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle47_6.Top = ctrl.Top + 53
                                        triangle47_6.Left = ctrl.Left
                                        triangle47_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle47_6.Top = triangle47_1.Top
                                        triangle47_6.Left = triangle47_1.Left

                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' From the snapped spot, a placed piece 30 pixels to the left is checked on its d
            ' side, accepting codes 1 to 4 and storing its number in chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If (triangle47_6.Left - 30) = ctrl2.Left And triangle47_6.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred


                                            trd3 = 1

                                        Else
                                            triangle47_6.Top = triangle47_1.Top
                                            triangle47_6.Left = triangle47_1.Left
                                            triangle47_6.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' A placed piece 30 pixels to the right is checked on its g side, accepting codes 1 or
            ' 4 and storing its number in chiffre4g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If (triangle47_6.Left + 30) = ctrl3.Left And triangle47_6.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg


                                            trh3 = 1

                                        Else
                                            triangle47_6.Top = triangle47_1.Top
                                            triangle47_6.Left = triangle47_1.Left
                                            triangle47_6.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap guard is repeated for the spot under the upper neighbour.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle47_6.Top = ctrl4.Top And triangle47_6.Left = ctrl4.Left And ctrl4.Name <> "triangle47_6" Then

                                    triangle47_6.Enabled = True

                                    triangle47_6.Top = triangle47_1.Top
                                    triangle47_6.Left = triangle47_1.Left
                                    triangle47_6.Enabled = True
                                    Exit Sub

                                End If

                            End If
                        End If

                    Next
                Next
            Next

            ' Row 1 pairs the upper neighbour's chiffre2b with this piece's h value, row 2 pairs
            ' chiffre3d with its g value, and row 3 pairs chiffre4g with its d value.
            If trg3 = 1 Then
                Dim simulation As New calculseul()
                simulation.Show()
                If operation = 1 Then
                    simulation.chiffre1.Text = chiffre2b
                    simulation.chiffre2.Text = chiffre1h
                    simulation.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        simulation.chiffre1.Text = chiffre2b
                        simulation.chiffre2.Text = chiffre1h
                    Else : simulation.chiffre1.Text = chiffre1h
                        simulation.chiffre2.Text = chiffre2b
                    End If
                    simulation.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1) 'random entre 1 et 2
                    If mul = 1 Then
                        simulation.chiffre1.Text = chiffre2b
                        simulation.chiffre2.Text = chiffre1h
                    Else
                        simulation.chiffre1.Text = chiffre1h
                        simulation.chiffre2.Text = chiffre2b
                    End If
                    simulation.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        simulation.chiffre1.Text = chiffre2b
                        simulation.chiffre2.Text = chiffre1h
                    Else : simulation.chiffre1.Text = chiffre1h
                        simulation.chiffre2.Text = chiffre2b
                    End If
                    simulation.signe1.Text = ":"
                End If


                If trd3 = 1 Then
                    If operation = 1 Then
                        simulation.chiffre3.Text = chiffre3d
                        simulation.chiffre4.Text = chiffre1g
                        simulation.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            simulation.chiffre3.Text = chiffre3d
                            simulation.chiffre4.Text = chiffre1g
                        Else : simulation.chiffre3.Text = chiffre1g
                            simulation.chiffre4.Text = chiffre3d
                        End If
                        simulation.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1) 'random entre 1 et 2
                        If mul = 1 Then
                            simulation.chiffre3.Text = chiffre3d
                            simulation.chiffre4.Text = chiffre1g
                        Else
                            simulation.chiffre3.Text = chiffre1g
                            simulation.chiffre4.Text = chiffre3d
                        End If
                        simulation.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            simulation.chiffre3.Text = chiffre3d
                            simulation.chiffre4.Text = chiffre1g
                        Else : simulation.chiffre3.Text = chiffre1g
                            simulation.chiffre4.Text = chiffre3d
                        End If
                        simulation.signe2.Text = ":"
                    End If

                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        simulation.chiffre5.Text = chiffre4g
                        simulation.chiffre6.Text = chiffre1d
                        simulation.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            simulation.chiffre5.Text = chiffre4g
                            simulation.chiffre6.Text = chiffre1d
                        Else : simulation.chiffre5.Text = chiffre1d
                            simulation.chiffre6.Text = chiffre4g
                        End If
                        simulation.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1) 'random entre 1 et 2
                        If mul = 1 Then
                            simulation.chiffre5.Text = chiffre4g
                            simulation.chiffre6.Text = chiffre1d
                        Else
                            simulation.chiffre5.Text = chiffre1d
                            simulation.chiffre6.Text = chiffre4g
                        End If
                        simulation.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            simulation.chiffre5.Text = chiffre4g
                            simulation.chiffre6.Text = chiffre1d
                        Else : simulation.chiffre5.Text = chiffre1d
                            simulation.chiffre6.Text = chiffre4g
                        End If
                        simulation.signe3.Text = ":"
                    End If
                End If

                ' Unmatched rows are blanked with "/" and the total is disabled under the same
                ' rules as the other placements.
                If trd3 = 0 Then
                    simulation.chiffre3.Text = "/"
                    simulation.chiffre4.Text = "/"
                    simulation.resultat2.Text = "/"
                    simulation.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    simulation.chiffre5.Text = "/"
                    simulation.chiffre6.Text = "/"
                    simulation.resultat3.Text = "/"
                    simulation.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    simulation.total.Text = "/"
                    simulation.total.Enabled = False
                End If


                If chiffremultiple = 1 Then
                    simulation.m1.Text = CStr(nombrechiffre) + " x"
                    simulation.m2.Text = CStr(nombrechiffre) + " x"
                    If trd3 = 1 Then
                        simulation.m3.Text = CStr(nombrechiffre) + " x"
                        simulation.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh3 = 1 Then

                        simulation.m5.Text = CStr(nombrechiffre) + " x"
                        simulation.m6.Text = CStr(nombrechiffre) + " x"
                    End If

                End If


            End If
        End If

        ' No placement succeeded, for example because the drop was too low or not within 10 pixels
        ' of any suitable placed piece, so the piece goes back to triangle47_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle47_6.Top = triangle47_1.Top
            triangle47_6.Left = triangle47_1.Left
        End If

        ' Each successful placement adds one to compteurtriangle and shows it in compteur. Every
        ' rejection above leaves through Exit Sub before reaching this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
