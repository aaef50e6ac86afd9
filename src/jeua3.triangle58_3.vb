' Handles the mouse release on the draggable piece triangle58_3 in Panel1. A right click swaps the
' piece for triangle58_4. Any other release tries to snap the piece beside a placed (disabled)
' even-numbered triangle, then builds an arithmetic exercise from the numbers on the edges that
' touch. Three placements are tried in order: with the anchor 30 px to the left, with the anchor
' 30 px to the right, then with the anchor 53 px below. Each later one runs only if the earlier
' ones placed nothing. Every edge lookup passes a "coul..." name through the fields couleur1 and
' chiffre to couleur_triangle and chiffrage, then reads back couleur and chiffred, chiffreg or
' chiffreh. A colour mismatch, or landing on another placed odd-numbered triangle, sends the piece
' back to triangle58_2's position; a successful placement opens a calculseul form and raises the
' counter.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' All flags and loop variables used here are class fields rather than locals, so their values
    ''' carry over between releases; that is why they are reset below before any scan reads them.
    ''' </summary>
    Private Sub triangle58_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle58_3.MouseUpEvent
        ' A right click swaps to triangle58_4. The placement logic below does not run for right
        ' clicks.
        If e.button = 2 Then
            ' Only the visibility changes: triangle58_3 keeps its Top and Left while hidden, and
            ' on this path _mouseDown and the flags are left untouched.
            triangle58_3.Visible = False
            triangle58_4.Visible = True
            triangle58_4.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only a left release clears _mouseDown; a release with any other button except 2
            ' still runs the placement logic, with _mouseDown unchanged.
            _mouseDown = False 'événement que l'on aimerait BLOQUER
        End If
        ' All nine flags start at 0 on every release. trg1, trg2 and trg3 record which placement
        ' succeeded, and the trd and trh flags record whether the second and third exercise rows
        ' have a neighbour.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own edge numbers; each is paired with a neighbour's number when
        ' the form is filled, e.g. chiffre1b = 8 is the operand set against chiffre4h or
        ' chiffre2h.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1b = 8
        ' First placement: find a placed anchor so the piece can sit 30 px to its right. Only
        ' suffixes 2, 4 and 6 are scanned, so the odd-suffixed triangle58_3 can never serve as its
        ' own anchor.
        a = 1
        Do While a <= 61
            b = 2
            Do While b <= 6
                triangle = "triangle" & a & "_" & b
                ' The whole of Panel1.Controls is walked for each generated name. A match does not
                ' stop the scan, so a later anchor that also fits overwrites the snapped position
                ' and chiffre2d, and is judged against the already snapped coordinates.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled marks a triangle that is already placed. An anchor also needs a
                        ' Top below socle1.Top minus triangle1_1.Height; with socle1.Top = 400 and
                        ' a height of 50, only Top values up to 349 qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-character "triangle" prefix, so
                            ' triangle5_2 gives "coul5_2d". couleur_triangle takes no arguments,
                            ' so couleur1 has to be assigned before the call and couleur read
                            ' after it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This is a window of plus or minus 10 px around the spot 30 px right
                            ' of the anchor. With the anchor at Left 200, Top 100 and the piece
                            ' dropped at Left 236, Top 95, the differences are 6 and -5, so the
                            ' piece matches and snaps to Left 230, Top 100.
                            If (triangle58_3.Top - ctrl.Top <= 10 And triangle58_3.Top - ctrl.Top >= -10) And (triangle58_3.Left - (ctrl.Left + 30) <= 10 And triangle58_3.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only couleur 2 or 4 accepts this edge. Any other value ends the
                                ' whole release with the piece moved back to triangle58_2's
                                ' position, before any form opens or the counter changes.
                                If (couleur = 2 Or couleur = 4) Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage, like couleur_triangle, is driven by a shared name
                                    ' field; its result for this edge is read from chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle58_3.Top = ctrl.Top
                                    triangle58_3.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed. Later scans and the
                                    ' overlap check rely on exactly this flag to recognise placed
                                    ' triangles.
                                    triangle58_3.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle58_3.Top = triangle58_2.Top
                                    triangle58_3.Left = triangle58_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
                b = b + 2
            Loop
            a = a + 1
        Loop
        ' Second row: with the piece snapped, look for a placed even triangle exactly 30 px
        ' further right, on the side away from the anchor. Exact equality is used, so only a
        ' control whose Left and Top match the snapped coordinates to the pixel counts.
        If trg1 = 1 Then
            c = 1
            Do While c <= 61
                d = 2
                Do While d <= 6
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the anchor scan, this neighbour scan has no limit tied to
                            ' socle1, so triangles at any height can count.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If (triangle58_3.Left + 30 = ctrl2.Left And triangle58_3.Top = ctrl2.Top) Then
                                    ' Every couleur from 1 to 4 accepts this edge. Any other value
                                    ' aborts and re-enables the piece, undoing the Enabled = False
                                    ' set while snapping.
                                    If (couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle58_3.Top = triangle58_2.Top
                                        triangle58_3.Left = triangle58_2.Left
                                        triangle58_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                    d = d + 2
                Loop
                c = c + 1
            Loop
        End If
        ' Third row: look for a placed even triangle whose Left equals the piece's and whose Top
        ' is exactly 53 px greater. Only couleur 3 or 4 is accepted there; other values abort the
        ' release.
        If trg1 = 1 Then

            f = 1
            Do While f <= 61
                g = 2
                Do While g <= 6
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' With the piece snapped at Top 100, only a control at Top 153 and
                                ' the same Left passes this test.
                                If (triangle58_3.Top + 53 = ctrl3.Top And triangle58_3.Left = ctrl3.Left) Then
                                    If (couleur = 3 Or couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle58_3.Top = triangle58_2.Top
                                        triangle58_3.Left = triangle58_2.Left
                                        triangle58_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                    g = g + 2
                Loop
                f = f + 1
            Loop


        End If

        ' This overlap check runs whether or not an anchor was found. If the piece now shares Top
        ' and Left with a placed odd-numbered triangle (suffix 1, 3 or 5), it is sent back and
        ' re-enabled before any form opens.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test excludes the piece itself, which is disabled once
                            ' snapped and always matches its own position.
                            If triangle58_3.Top = ctrl4.Top And triangle58_3.Left = ctrl4.Left And ctrl4.Name <> "triangle58_3" Then
                                triangle58_3.Enabled = True
                                triangle58_3.Top = triangle58_2.Top
                                triangle58_3.Left = triangle58_2.Left
                                triangle58_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A form opens only when the anchor matched. Its first row always pairs chiffre2d with
        ' chiffre1g; the other two rows depend on trd1 and trh1.
        If trg1 = 1 Then

            Dim calculseul1 As New calculseul
            ' Show opens the form modelessly, so this handler keeps filling the new instance after
            ' it appears, and every successful release opens one more instance.
            calculseul1.Show()
            ' operation selects the sign. A value outside 1 to 4 leaves chiffre1, chiffre2 and
            ' signe1 unassigned by this handler.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For subtraction, the operand that compares greater goes first, e.g. chiffre2d =
                ' 3 and chiffre1g = 1 show 3 - 1. On a tie, the Else branch puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer, and Int(2 * Rnd() + 1) gives 1 or 2.
                ' The two factors are therefore shown in a random order.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then

                ' Division uses the same ordering as subtraction, so 2 and 8 are shown as 8 : 2.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If

            ' The second row uses chiffre3g from the far-side neighbour, paired with the piece's
            ' own chiffre1d, under the same sign and ordering rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the lower neighbour's chiffre4h with the piece's chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4h
                    calculseul1.chiffre6.Text = chiffre1b
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If
            ' A row without a neighbour shows "/" in its operand and answer boxes, and its answer
            ' box is disabled.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            ' When both extra rows are missing, the total box is disabled too, so only the first
            ' row's answer is left to enter.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' With chiffremultiple = 1, each operand slot in use gets nombrechiffre followed by "
            ' x", e.g. nombrechiffre 3 gives "3 x". The m labels of missing rows are not written
            ' here.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " " & "x"
                calculseul1.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " " & "x"
                    calculseul1.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " " & "x"
                    calculseul1.m6.Text = nombrechiffre & " " & "x"
                End If
            End If
        End If
        ' Second placement, tried only when the first placed nothing: the piece goes 30 px left of
        ' an anchor. The anchor's "g" edge is read, and couleur 1 to 4 is accepted.
        If trg1 = 0 Then
            a = 1
            Do While a <= 61
                b = 2
                Do While b <= 6
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same 10 px window is centred 30 px left of the anchor. An
                                ' anchor at Left 200 accepts a piece Left from 160 to 180 and
                                ' snaps the piece to 170.
                                If (triangle58_3.Top - ctrl.Top <= 10 And triangle58_3.Top - ctrl.Top >= -10) And (triangle58_3.Left - (ctrl.Left - 30) <= 10 And triangle58_3.Left - (ctrl.Left - 30) >= -10) Then
                                    If (couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle58_3.Top = ctrl.Top
                                        triangle58_3.Left = ctrl.Left - 30
                                        triangle58_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this placement path; nothing else
                                        ' in this handler reads it.
                                        gauche = 1
                                    Else
                                        triangle58_3.Top = triangle58_2.Top
                                        triangle58_3.Left = triangle58_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    b = b + 2
                Loop
                a = a + 1
            Loop

            ' The far-side neighbour now lies 30 px left of the piece. Its "d" edge is read with
            ' couleur 2 or 4, and a match fills chiffre3d and sets trd2.
            If trg2 = 1 Then
                c = 1
                Do While c <= 61
                    d = 2
                    Do While d <= 6
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' For a piece snapped to Left 170, only a control at exactly
                                    ' Left 140 and the same Top passes.
                                    If (triangle58_3.Left - 30 = ctrl2.Left And triangle58_3.Top = ctrl2.Top) Then
                                        If (couleur = 2 Or couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle58_3.Top = triangle58_2.Top
                                            triangle58_3.Left = triangle58_2.Left
                                            triangle58_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop
                    c = c + 1
                Loop
            End If
            ' The row below uses the same exact +53 px test as the first placement and also writes
            ' chiffre4h, here setting trh2.
            If trg2 = 1 Then

                f = 1
                Do While f <= 61
                    g = 2
                    Do While g <= 6
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If (triangle58_3.Top + 53 = ctrl3.Top And triangle58_3.Left = ctrl3.Left) Then
                                        If (couleur = 3 Or couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle58_3.Top = triangle58_2.Top
                                            triangle58_3.Left = triangle58_2.Left
                                            triangle58_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop
                    f = f + 1
                Loop
            End If

            ' The overlap check repeats for the second placement's position. It runs even when
            ' that placement found no anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle58_3.Top = ctrl4.Top And triangle58_3.Left = ctrl4.Left And ctrl4.Name <> "triangle58_3" Then
                                    triangle58_3.Enabled = True
                                    triangle58_3.Top = triangle58_2.Top
                                    triangle58_3.Left = triangle58_2.Left
                                    triangle58_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' First row pairs chiffre2g with chiffre1d, second row pairs chiffre3d with chiffre1g,
            ' and third row pairs chiffre4h with chiffre1b. The sign and ordering rules match the
            ' first form.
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
                    mul = Int((2 * Rnd()) + 1)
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

                ' On this path the second row uses the left neighbour's chiffre3d against the
                ' piece's chiffre1g, the reverse pairing of the first placement.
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
                        mul = Int((2 * Rnd()) + 1)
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
                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If
                ' The same "/" filling and disabling as in the first form applies, keyed on trd2
                ' and trh2.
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
                    calculseul2.m1.Text = nombrechiffre & " " & "x"
                    calculseul2.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " " & "x"
                        calculseul2.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " " & "x"
                        calculseul2.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If
        End If

        ' Third placement, only when neither side anchor matched: the anchor lies below, so the
        ' piece is snapped 53 px above it. The anchor's "h" edge is read, and couleur 3 or 4 is
        ' accepted.
        If trg1 = 0 And trg2 = 0 Then
            a = 1
            Do While a <= 61
                b = 2
                Do While b <= 6
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Restated, this test is |piece.Top - (anchor.Top - 53)| <= 10 and
                                ' |piece.Left - anchor.Left| <= 10. An anchor at Top 300, Left 120
                                ' accepts a piece at Top 240, Left 125 (differences -7 and 5) and
                                ' snaps the piece to Top 247, Left 120.
                                If (triangle58_3.Top - ctrl.Top + 53 <= 10 And triangle58_3.Top - ctrl.Top + 53 >= -10) And (triangle58_3.Left - ctrl.Left <= 10 And triangle58_3.Left - ctrl.Left >= -10) Then
                                    If (couleur = 3 Or couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle58_3.Top = ctrl.Top - 53
                                        triangle58_3.Left = ctrl.Left
                                        triangle58_3.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle58_3.Top = triangle58_2.Top
                                        triangle58_3.Left = triangle58_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    b = b + 2
                Loop
                a = a + 1
            Loop
            ' A neighbour exactly 30 px to the left is read on its "d" edge with couleur 2 or 4,
            ' filling chiffre3d and setting trd3.
            If trg3 = 1 Then
                c = 1
                Do While c <= 61
                    d = 2
                    Do While d <= 6
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle58_3.Left - 30 = ctrl2.Left And triangle58_3.Top = ctrl2.Top) Then
                                        If (couleur = 2 Or couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle58_3.Top = triangle58_2.Top
                                            triangle58_3.Left = triangle58_2.Left
                                            triangle58_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop
                    c = c + 1
                Loop
            End If
            ' A neighbour exactly 30 px to the right is read on its "g" edge with couleur 1 to 4;
            ' a match writes chiffre3g and also sets trd3.
            If trg3 = 1 Then
                f = 1
                Do While f <= 61
                    g = 2
                    Do While g <= 6
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle58_3.Left + 30 = ctrl3.Left And triangle58_3.Top = ctrl3.Top) Then
                                        If (couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle58_3.Top = triangle58_2.Top
                                            triangle58_3.Left = triangle58_2.Left
                                            triangle58_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop
                    f = f + 1
                Loop
            End If

            ' The overlap check runs again, now for the position 53 px above the anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle58_3.Top = ctrl4.Top And triangle58_3.Left = ctrl4.Left And ctrl4.Name <> "triangle58_3" Then
                                    triangle58_3.Enabled = True
                                    triangle58_3.Top = triangle58_2.Top
                                    triangle58_3.Left = triangle58_2.Left
                                    triangle58_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The first row pairs the lower anchor's chiffre2h with the piece's chiffre1b; when
            ' trd3 is set, the second row reads chiffre3d against chiffre1g.
            If trg3 = 1 Then

                Dim calculseul3 As New calculseul
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2h
                    calculseul3.chiffre2.Text = chiffre1b
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4h
                        calculseul3.chiffre6.Text = chiffre1b
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If
                ' Rows left without a neighbour are marked with "/" and disabled, exactly as in
                ' the other two forms.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " " & "x"
                    calculseul3.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " " & "x"
                        calculseul3.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " " & "x"
                        calculseul3.m6.Text = nombrechiffre & " " & "x"
                    End If

                End If

            End If
        End If

        ' The counter rises by one for each release that snapped the piece through any of the
        ' three placements. Releases that exited early never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No placement matched, so the piece returns to triangle58_2's position. Nothing in this
        ' call disabled it, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle58_3.Top = triangle58_2.Top
            triangle58_3.Left = triangle58_2.Left
        End If
    End Sub

End Class
