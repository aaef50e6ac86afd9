' Handles the release of the draggable piece triangle11_5 on Panel1. A right release swaps it for
' its alternate piece, and a left release tries to lock it beside a piece that is already placed.
' Up to three anchoring attempts run in a fixed order: a placed even-suffixed triangle to the
' left, then one to the right, then one below, and each later attempt runs only if the earlier
' ones found no anchor. After an anchor is found, exact-position scans look for more neighbours,
' and a colour mismatch or an overlap with another odd-suffixed piece sends the piece back to
' triangle11_2's position and ends the handler. A successful placement opens a calculseul form
' with one arithmetic row per matched edge, using the shared operation, chiffremultiple and
' nombrechiffre settings, and increments the placed-piece counter.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Every check works through shared fields of the class. Each call to couleur_triangle() and
    ''' chiffrage() overwrites couleur and chiffred, chiffreg or chiffreh, so each result is stored
    ''' in its own field (chiffre2d, chiffre3g and so on) immediately after the call that produces
    ''' it, before the next call overwrites it.
    ''' </summary>
    Private Sub triangle11_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle11_5.MouseUpEvent
        ' Button 2 is the right button here. It swaps the visible piece for triangle11_6, and the
        ' placement checks below do not run for triangle11_5 after a right release.
        If e.button = 2 Then
            triangle11_5.Visible = False
            triangle11_6.Visible = True
            triangle11_6.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown. The placement logic below runs for any button
        ' value other than 2, including a release that is neither 1 nor 2.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are reset on every release. trg1, trg2 and trg3 record which anchoring
        ' attempt succeeded. The matching trd and trh flags record which extra neighbours were
        ' found, and they decide which rows of the result form are filled and which are replaced
        ' by placeholders.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the fixed values carried by this piece's edges. The code pairs chiffre1g (8)
        ' with the value of a neighbour 30 px to the left, chiffre1d (5) with a neighbour 30 px to
        ' the right, and chiffre1b (1) with a neighbour 53 px below.
        chiffre1g = 8
        chiffre1d = 5
        chiffre1b = 1

        ' First attempt: anchor on a placed piece to the left. Because b steps by 2, only names
        ' ending in _2, _4 or _6 are built. That gives 61 × 3 = 183 names, and each one is
        ' compared against every control in Panel1.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' Here a disabled control counts as a placed piece. The Top test skips
                        ' pieces whose top is not more than one triangle1_1 height above socle1.
                        ' Mid(triangle, 9, 12) drops the eight letters of "triangle", so
                        ' "triangle7_4" gives the key "coul7_4d". couleur1 has to be set before
                        ' couleur_triangle() runs, because couleur is read right after the call.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' This snap test is tolerant: the drop must lie within 10 px on each
                            ' axis of the point (ctrl.Left + 30, ctrl.Top). Example: with an
                            ' anchor at Left 200, Top 100 and a drop at Left 235, Top 95, the
                            ' differences are 5 and -5, both in range, so the piece snaps to Left
                            ' 230, Top 100.
                            If (triangle11_5.Top - ctrl.Top <= 10 And triangle11_5.Top - ctrl.Top >= -10) And (triangle11_5.Left - (ctrl.Left + 30) <= 10 And triangle11_5.Left - (ctrl.Left + 30) >= -10) Then

                                ' Only couleur 3 or 4 accepts this edge. Any other value rejects
                                ' the drop here.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre must hold the same key before chiffrage() runs,
                                    ' because chiffred is read immediately afterwards. chiffre2d
                                    ' keeps the anchor's value for the first row of the result
                                    ' form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is what lets the neighbour
                                    ' scans below use strict equality instead of the 10 px window.
                                    Me.triangle11_5.Top = ctrl.Top
                                    Me.triangle11_5.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed in the scans of this
                                    ' handler. Each neighbour rejection further down sets Enabled
                                    ' back to True before returning the piece home.
                                    triangle11_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch on the anchor ends the whole handler. The
                                    ' second and third attempts are not tried, even if another
                                    ' anchor would have fit.
                                    triangle11_5.Top = triangle11_2.Top
                                    triangle11_5.Left = triangle11_2.Left
                                    Exit Sub
                                End If

                            End If

                        End If
                    End If
                Next
            Next
        Next

        'Verify if my triangle's been correctly recognized and placed. 
        'If not stop the process and make my triangle returns to its home.

        If trg1 = 1 Then
            ' Right-neighbour check: a placed even-suffixed piece exactly 30 px to the right, on
            ' the same Top, must have couleur 2 or 4 under its "g" key. A wrong colour at that
            ' position undoes the placement. If no piece is at that position, trd1 simply stays 0.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                ' The key is built the same way as for the anchor, but with the
                                ' suffix "g", so this reads the colour of the neighbour's edge
                                ' that faces this piece.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle11_5.Left + 30 = ctrl2.Left And triangle11_5.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g goes into the second row of the form, paired
                                        ' with chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        triangle11_5.Top = triangle11_2.Top
                                        triangle11_5.Left = triangle11_2.Left
                                        triangle11_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'Verify if my triangle's been correctly recognized and placed. 
        'If not stop the process and make my triangle returns to its home.

        If trg1 = 1 Then
            ' Below-neighbour check: a placed even-suffixed piece with the same Left and a Top
            ' exactly 53 px lower must have couleur 1 or 4 under its "h" key. On a match,
            ' chiffre4h is paired with chiffre1b in the third row.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' 53 is the vertical step used for every above/below relation in
                                ' this handler. It is the same offset the third attempt subtracts
                                ' when it snaps the piece above an anchor.
                                If triangle11_5.Top + 53 = ctrl3.Top And triangle11_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' The piece's home position and Enabled state are restored
                                        ' before leaving. trg1 stays 1, but no form is shown and
                                        ' the counter is not changed.
                                        triangle11_5.Top = triangle11_2.Top
                                        triangle11_5.Left = triangle11_2.Left
                                        triangle11_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If

        'Verify if my triangle's been correctly recognized and placed. 
        'If not stop the process and make my triangle returns to its home.

        For h = 1 To 61
            ' Overlap check, run whether or not an anchor was found. If any placed odd-suffixed
            ' piece sits at exactly the same Top and Left, the drop is undone. The piece itself is
            ' in this scan (a = 11, i = 5) and is disabled after a snap, so the name test is what
            ' stops it from matching itself.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then


                        If ctrl4.Enabled = False Then
                            ' The comparison uses exact equality, so it only catches a piece that
                            ' snapped onto the very same coordinates. An odd piece offset by even
                            ' 1 px does not count as an overlap.
                            If triangle11_5.Top = ctrl4.Top And triangle11_5.Left = ctrl4.Left And ctrl4.Name <> "triangle11_5" Then
                                triangle11_5.Enabled = True
                                triangle11_5.Top = triangle11_2.Top
                                triangle11_5.Left = triangle11_2.Left
                                triangle11_5.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If
                Next
            Next
        Next

        'Vérification si bien déposé

        If trg1 = 1 Then
            ' Each successful placement creates and shows a new calculseul form. Its three rows
            ' hold the anchor pair, the right-neighbour pair and the below-neighbour pair, in that
            ' order.
            Dim ecran1 As New calculseul
            ecran1.Show()
            ' operation selects the sign. 1 gives +, 2 puts the larger value first for -, 3 orders
            ' the pair at random for x, and 4 puts the larger value first for :. Example with
            ' operation 2: if chiffre2d is 3, then 3 > 8 is false, so the row reads 8 - 3.
            If operation = 1 Then
                ' For addition the anchor's value always comes first and this piece's edge value
                ' second, with no reordering.
                ecran1.chiffre1.Text = chiffre2d
                ecran1.chiffre2.Text = chiffre1g
                ecran1.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    ecran1.chiffre1.Text = chiffre2d
                    ecran1.chiffre2.Text = chiffre1g
                Else
                    ecran1.chiffre1.Text = chiffre1g
                    ecran1.chiffre2.Text = chiffre2d
                End If
                ecran1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd() returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3), and Int gives
                ' 1 or 2 with equal chance. Randomize with no argument reseeds from the system
                ' timer first. Each row draws its own order.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    ecran1.chiffre1.Text = chiffre2d
                    ecran1.chiffre2.Text = chiffre1g
                Else
                    ecran1.chiffre1.Text = chiffre1g
                    ecran1.chiffre2.Text = chiffre2d
                End If
                ecran1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    ecran1.chiffre1.Text = chiffre2d
                    ecran1.chiffre2.Text = chiffre1g
                Else
                    ecran1.chiffre1.Text = chiffre1g
                    ecran1.chiffre2.Text = chiffre2d
                End If
                ecran1.signe1.Text = ":"
            End If

            ' The second row is filled only when the right neighbour matched. The case trd1 = 0 is
            ' handled after all three rows, where placeholders are written.
            If trd1 = 1 Then
                If operation = 1 Then
                    ' The right neighbour's value comes first and chiffre1d (5) second, mirroring
                    ' the anchor row.
                    ecran1.chiffre3.Text = chiffre3g
                    ecran1.chiffre4.Text = chiffre1d
                    ecran1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        ecran1.chiffre3.Text = chiffre3g
                        ecran1.chiffre4.Text = chiffre1d
                    Else
                        ecran1.chiffre3.Text = chiffre1d
                        ecran1.chiffre4.Text = chiffre3g
                    End If
                    ecran1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        ecran1.chiffre3.Text = chiffre3g
                        ecran1.chiffre4.Text = chiffre1d
                    Else
                        ecran1.chiffre3.Text = chiffre1d
                        ecran1.chiffre4.Text = chiffre3g
                    End If
                    ecran1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        ecran1.chiffre3.Text = chiffre3g
                        ecran1.chiffre4.Text = chiffre1d
                    Else
                        ecran1.chiffre3.Text = chiffre1d
                        ecran1.chiffre4.Text = chiffre3g
                    End If
                    ecran1.signe2.Text = ":"
                End If

            End If

            ' The third row comes from the below neighbour. Its value chiffre4h is always paired
            ' with chiffre1b (1).
            If trh1 = 1 Then
                If operation = 1 Then
                    ecran1.chiffre5.Text = chiffre4h
                    ecran1.chiffre6.Text = chiffre1b
                    ecran1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        ecran1.chiffre5.Text = chiffre4h
                        ecran1.chiffre6.Text = chiffre1b
                    Else
                        ecran1.chiffre5.Text = chiffre1b
                        ecran1.chiffre6.Text = chiffre4h
                    End If
                    ecran1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        ecran1.chiffre5.Text = chiffre4h
                        ecran1.chiffre6.Text = chiffre1b
                    Else
                        ecran1.chiffre5.Text = chiffre1b
                        ecran1.chiffre6.Text = chiffre4h
                    End If
                    ecran1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        ecran1.chiffre5.Text = chiffre4h
                        ecran1.chiffre6.Text = chiffre1b
                    Else
                        ecran1.chiffre5.Text = chiffre1b
                        ecran1.chiffre6.Text = chiffre4h
                    End If
                    ecran1.signe3.Text = ":"
                End If
            End If
            ' For a missing right neighbour, both operand boxes get "/" and the row's result box
            ' is disabled.
            If trd1 = 0 Then
                ecran1.chiffre3.Text = "/"
                ecran1.chiffre4.Text = "/"
                ecran1.resultat2.Text = "/"
                ecran1.resultat2.Enabled = False
            End If
            ' The same treatment applies to the row of a missing below neighbour.
            If trh1 = 0 Then
                ecran1.chiffre5.Text = "/"
                ecran1.chiffre6.Text = "/"
                ecran1.resultat3.Text = "/"
                ecran1.resultat3.Enabled = False
            End If
            ' When neither extra neighbour matched, the total box is disabled as well and shows
            ' "/".
            If trd1 = 0 And trh1 = 0 Then
                ecran1.total.Text = "/"
                ecran1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, every filled row gets the text nombrechiffre & " x" in
            ' its two m labels. Rows for missing neighbours keep their m labels unchanged.
            If chiffremultiple = 1 Then
                ecran1.m1.Text = nombrechiffre & " x"
                ecran1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    ecran1.m3.Text = nombrechiffre & " x"
                    ecran1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    ecran1.m5.Text = nombrechiffre & " x"
                    ecran1.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If

        ' Second attempt, run only when no left anchor was found: anchor on a placed piece to the
        ' right, reading that piece's "g" colour, which must be 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The suffix is "g" here because the anchor lies to the right, so
                                ' its facing edge is the one this code reads with "g".
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()


                                ' The target point is (ctrl.Left - 30, ctrl.Top), with the same 10
                                ' px tolerance. Example: with an anchor at Left 200, Top 100 and a
                                ' drop at Left 165, Top 108, the differences are -5 and 8, so the
                                ' piece snaps to Left 170, Top 100.
                                If (triangle11_5.Top - ctrl.Top <= 10 And triangle11_5.Top - ctrl.Top >= -10) And (triangle11_5.Left - (ctrl.Left - 30) <= 10 And triangle11_5.Left - (ctrl.Left - 30) >= -10) Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g holds the anchor's value for the first row of
                                        ' the second form, paired with chiffre1d.
                                        chiffre2g = chiffreg
                                        Me.triangle11_5.Top = ctrl.Top
                                        Me.triangle11_5.Left = ctrl.Left - 30
                                        triangle11_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path in this handler, and it
                                        ' is not part of the reset block at the start.
                                        gauche = 1
                                    Else
                                        triangle11_5.Top = triangle11_2.Top
                                        triangle11_5.Left = triangle11_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'Verify if my triangle's been correctly recognized and placed. 
            'If not stop the process and make my triangle returns to its home.


            If trg2 = 1 Then
                ' Left-neighbour check for the second attempt: a placed piece exactly 30 px to the
                ' left, on the same Top, must have couleur 3 or 4 under its "d" key. Its value is
                ' stored in chiffre3d for the second row, paired with chiffre1g.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    ' The "d" suffix selects the right-hand edge of the piece on
                                    ' the left, which is the edge that touches this piece.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle11_5.Left - 30 = ctrl2.Left And triangle11_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle11_5.Top = triangle11_2.Top
                                            triangle11_5.Left = triangle11_2.Left
                                            triangle11_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'Verify if my triangle's been correctly recognized and placed. 
            'If not stop the process and make my triangle returns to its home.

            If trg2 = 1 Then
                ' Below-neighbour check with the same geometry and colour rule as in the first
                ' attempt. It sets trh2 instead of trh1 and reuses chiffre4h.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle11_5.Top + 53 = ctrl3.Top And triangle11_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else
                                            triangle11_5.Top = triangle11_2.Top
                                            triangle11_5.Left = triangle11_2.Left
                                            triangle11_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'Verify if my triangle's been correctly recognized and placed. 
            'If not stop the process and make my triangle returns to its home.

            For h = 1 To 61
                ' Same overlap check as after the first attempt. It runs even when trg2 is 0. In
                ' that case nothing was snapped, and only an exact match with a placed odd piece
                ' triggers it.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle11_5.Top = ctrl4.Top And triangle11_5.Left = ctrl4.Left And ctrl4.Name <> "triangle11_5" Then
                                    triangle11_5.Enabled = True
                                    triangle11_5.Top = triangle11_2.Top
                                    triangle11_5.Left = triangle11_2.Left
                                    triangle11_5.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next


            ' Result form for the second attempt: the anchor's chiffre2g is paired with chiffre1d
            ' (5), the left neighbour's chiffre3d with chiffre1g (8), and the below neighbour's
            ' chiffre4h with chiffre1b (1). The sign and ordering rules are the same as in the
            ' first form.
            If trg2 = 1 Then
                Dim ecran2 As New calculseul
                ecran2.Show()
                If operation = 1 Then
                    ecran2.chiffre1.Text = chiffre2g
                    ecran2.chiffre2.Text = chiffre1d
                    ecran2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example with operation 2: if chiffre2g is 7, then 7 > 5 holds and the row
                    ' reads 7 - 5.
                    If chiffre2g > chiffre1d Then
                        ecran2.chiffre1.Text = chiffre2g
                        ecran2.chiffre2.Text = chiffre1d
                    Else
                        ecran2.chiffre1.Text = chiffre1d
                        ecran2.chiffre2.Text = chiffre2g
                    End If
                    ecran2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        ecran2.chiffre1.Text = chiffre2g
                        ecran2.chiffre2.Text = chiffre1d
                    Else
                        ecran2.chiffre1.Text = chiffre1d
                        ecran2.chiffre2.Text = chiffre2g
                    End If
                    ecran2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        ecran2.chiffre1.Text = chiffre2g
                        ecran2.chiffre2.Text = chiffre1d
                    Else
                        ecran2.chiffre1.Text = chiffre1d
                        ecran2.chiffre2.Text = chiffre2g
                    End If
                    ecran2.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        ' For addition the left neighbour's value comes first and chiffre1g
                        ' second.
                        ecran2.chiffre3.Text = chiffre3d
                        ecran2.chiffre4.Text = chiffre1g
                        ecran2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            ecran2.chiffre3.Text = chiffre3d
                            ecran2.chiffre4.Text = chiffre1g
                        Else
                            ecran2.chiffre3.Text = chiffre1g
                            ecran2.chiffre4.Text = chiffre3d
                        End If
                        ecran2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            ecran2.chiffre3.Text = chiffre3d
                            ecran2.chiffre4.Text = chiffre1g
                        Else
                            ecran2.chiffre3.Text = chiffre1g
                            ecran2.chiffre4.Text = chiffre3d
                        End If
                        ecran2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            ecran2.chiffre3.Text = chiffre3d
                            ecran2.chiffre4.Text = chiffre1g
                        Else
                            ecran2.chiffre3.Text = chiffre1g
                            ecran2.chiffre4.Text = chiffre3d
                        End If
                        ecran2.signe2.Text = ":"
                    End If
                End If
                ' The third row uses the same values and rules as the first form's third row,
                ' gated by trh2.
                If trh2 = 1 Then
                    If operation = 1 Then
                        ecran2.chiffre5.Text = chiffre4h
                        ecran2.chiffre6.Text = chiffre1b
                        ecran2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            ecran2.chiffre5.Text = chiffre4h
                            ecran2.chiffre6.Text = chiffre1b
                        Else
                            ecran2.chiffre5.Text = chiffre1b
                            ecran2.chiffre6.Text = chiffre4h
                        End If
                        ecran2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            ecran2.chiffre5.Text = chiffre4h
                            ecran2.chiffre6.Text = chiffre1b
                        Else
                            ecran2.chiffre5.Text = chiffre1b
                            ecran2.chiffre6.Text = chiffre4h
                        End If
                        ecran2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            ecran2.chiffre5.Text = chiffre4h
                            ecran2.chiffre6.Text = chiffre1b
                        Else
                            ecran2.chiffre5.Text = chiffre1b
                            ecran2.chiffre6.Text = chiffre4h
                        End If
                        ecran2.signe3.Text = ":"
                    End If
                End If
                ' Placeholders and disabled boxes for missing neighbours follow the same pattern
                ' as the first form.
                If trd2 = 0 Then
                    ecran2.chiffre3.Text = "/"
                    ecran2.chiffre4.Text = "/"
                    ecran2.resultat2.Text = "/"
                    ecran2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    ecran2.chiffre5.Text = "/"
                    ecran2.chiffre6.Text = "/"
                    ecran2.resultat3.Text = "/"
                    ecran2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    ecran2.total.Text = "/"
                    ecran2.total.Enabled = False
                End If
                ' The multiplier labels follow the same rule as the first form, limited to the
                ' rows that were filled.
                If chiffremultiple = 1 Then
                    ecran2.m1.Text = nombrechiffre & " x"
                    ecran2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        ecran2.m3.Text = nombrechiffre & " x"
                        ecran2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        ecran2.m5.Text = nombrechiffre & " x"
                        ecran2.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If

        ' Third attempt, run only when neither horizontal anchor was found: anchor on a placed
        ' piece below this one, reading its "h" colour, which must be 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' The drop is compared against the point (ctrl.Left, ctrl.Top -
                                ' 53) with 10 px tolerance. Example: with an anchor at Left 200,
                                ' Top 300 and a drop at Left 204, Top 240, the checks give 240 -
                                ' 300 + 53 = -7 and 4, so the piece snaps to Left 200, Top 247.
                                If (triangle11_5.Top - ctrl.Top + 53 <= 10 And triangle11_5.Top - ctrl.Top + 53 >= -10) And (triangle11_5.Left - ctrl.Left <= 10 And triangle11_5.Left - ctrl.Left >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Placing the piece 53 px above its anchor is the inverse
                                        ' of the +53 offset that the below-neighbour checks use.
                                        Me.triangle11_5.Top = ctrl.Top - 53
                                        Me.triangle11_5.Left = ctrl.Left
                                        triangle11_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle11_5.Top = triangle11_2.Top
                                        triangle11_5.Left = triangle11_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            'Verify if my triangle's been correctly recognized and placed. 
            'If not stop the process and make my triangle returns to its home.

            If trg3 = 1 Then
                ' Left-neighbour check for the third attempt. A match stores chiffre3d and sets
                ' trd3.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    ' The "d" key of the piece on the left is read, as in the
                                    ' second attempt's left-neighbour check.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle11_5.Left - 30 = ctrl2.Left And triangle11_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle11_5.Top = triangle11_2.Top
                                            triangle11_5.Left = triangle11_2.Left
                                            triangle11_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'Verify if my triangle's been correctly recognized and placed. 
            'If not stop the process and make my triangle returns to its home.

            If trg3 = 1 Then
                ' Right-neighbour check for the third attempt. A match stores chiffre3g and sets
                ' the same trd3 flag as the left-neighbour check.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle11_5.Left + 30 = ctrl3.Left And triangle11_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1
                                        Else
                                            triangle11_5.Top = triangle11_2.Top
                                            triangle11_5.Left = triangle11_2.Left
                                            triangle11_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'Verify if my triangle's been correctly recognized and placed. 
            'If not stop the process and make my triangle returns to its home.

            For h = 1 To 61
                ' Overlap check for the third attempt, with the same exact-position rule as the
                ' two before it.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle11_5.Top = ctrl4.Top And triangle11_5.Left = ctrl4.Left And ctrl4.Name <> "triangle11_5" Then
                                    triangle11_5.Enabled = True
                                    triangle11_5.Top = triangle11_2.Top
                                    triangle11_5.Left = triangle11_2.Left
                                    triangle11_5.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' Here the anchor lies below the piece, so its value chiffre2h is paired with
            ' chiffre1b (1) in the first row. The second row pairs chiffre3d with chiffre1g (8).
            If trg3 = 1 Then
                Dim ecran3 As New calculseul
                ecran3.Show()
                If operation = 1 Then
                    ecran3.chiffre1.Text = chiffre2h
                    ecran3.chiffre2.Text = chiffre1b
                    ecran3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example with operation 4: if chiffre2h is 6, then 6 > 1 holds and the row
                    ' reads 6 : 1.
                    If chiffre2h > chiffre1b Then
                        ecran3.chiffre1.Text = chiffre2h
                        ecran3.chiffre2.Text = chiffre1b
                    Else
                        ecran3.chiffre1.Text = chiffre1b
                        ecran3.chiffre2.Text = chiffre2h
                    End If
                    ecran3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        ecran3.chiffre1.Text = chiffre2h
                        ecran3.chiffre2.Text = chiffre1b
                    Else
                        ecran3.chiffre1.Text = chiffre1b
                        ecran3.chiffre2.Text = chiffre2h
                    End If
                    ecran3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        ecran3.chiffre1.Text = chiffre2h
                        ecran3.chiffre2.Text = chiffre1b
                    Else
                        ecran3.chiffre1.Text = chiffre1b
                        ecran3.chiffre2.Text = chiffre2h
                    End If
                    ecran3.signe1.Text = ":"
                End If

                ' The second row is written from chiffre3d and chiffre1g whenever trd3 is 1, using
                ' the same sign rules as the other forms.
                If trd3 = 1 Then
                    If operation = 1 Then
                        ecran3.chiffre3.Text = chiffre3d
                        ecran3.chiffre4.Text = chiffre1g
                        ecran3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            ecran3.chiffre3.Text = chiffre3d
                            ecran3.chiffre4.Text = chiffre1g
                        Else
                            ecran3.chiffre3.Text = chiffre1g
                            ecran3.chiffre4.Text = chiffre3d
                        End If
                        ecran3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            ecran3.chiffre3.Text = chiffre3d
                            ecran3.chiffre4.Text = chiffre1g
                        Else
                            ecran3.chiffre3.Text = chiffre1g
                            ecran3.chiffre4.Text = chiffre3d
                        End If
                        ecran3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            ecran3.chiffre3.Text = chiffre3d
                            ecran3.chiffre4.Text = chiffre1g
                        Else
                            ecran3.chiffre3.Text = chiffre1g
                            ecran3.chiffre4.Text = chiffre3d
                        End If
                        ecran3.signe2.Text = ":"
                    End If

                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        ecran3.chiffre5.Text = chiffre4h
                        ecran3.chiffre6.Text = chiffre1b
                        ecran3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            ecran3.chiffre5.Text = chiffre4h
                            ecran3.chiffre6.Text = chiffre1b
                        Else
                            ecran3.chiffre5.Text = chiffre1b
                            ecran3.chiffre6.Text = chiffre4h
                        End If
                        ecran3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            ecran3.chiffre5.Text = chiffre4h
                            ecran3.chiffre6.Text = chiffre1b
                        Else
                            ecran3.chiffre5.Text = chiffre1b
                            ecran3.chiffre6.Text = chiffre4h
                        End If
                        ecran3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            ecran3.chiffre5.Text = chiffre4h
                            ecran3.chiffre6.Text = chiffre1b
                        Else
                            ecran3.chiffre5.Text = chiffre1b
                            ecran3.chiffre6.Text = chiffre4h
                        End If
                        ecran3.signe3.Text = ":"
                    End If

                End If
                ' Rows with no matched neighbour are replaced by "/" and their result boxes are
                ' disabled, exactly as in the other two forms.
                If trd3 = 0 Then
                    ecran3.chiffre3.Text = "/"
                    ecran3.chiffre4.Text = "/"
                    ecran3.resultat2.Text = "/"
                    ecran3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    ecran3.chiffre5.Text = "/"
                    ecran3.chiffre6.Text = "/"
                    ecran3.resultat3.Text = "/"
                    ecran3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    ecran3.total.Text = "/"
                    ecran3.total.Enabled = False
                End If


                ' The multiplier labels follow the same rule as the other forms, covering only the
                ' rows whose flags are set.
                If chiffremultiple = 1 Then
                    ecran3.m1.Text = nombrechiffre & " x"
                    ecran3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        ecran3.m3.Text = nombrechiffre & " x"
                        ecran3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        ecran3.m5.Text = nombrechiffre & " x"
                        ecran3.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If

        ' A trg flag can still be set here only after a completed placement, because every
        ' rejection path leaves with Exit Sub. The counter then goes up by one and compteur shows
        ' the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' If none of the three attempts found an anchor, the piece returns to triangle11_2's
        ' position. Its Enabled state is not changed on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle11_5.Top = triangle11_2.Top
            triangle11_5.Left = triangle11_2.Left

        End If

    End Sub

End Class
