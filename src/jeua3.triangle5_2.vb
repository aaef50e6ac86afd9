' Handles a button release on the movable piece triangle5_2 in Panel1. A button value of 2 swaps
' it for triangle5_3; otherwise up to three attachment passes run in order: to the right of a
' disabled piece, then to its left, then below it. Each later pass runs only when the earlier ones
' attached nothing. After a snap, more scans check the pieces touching the new spot, and a colour
' mismatch or an exact overlap sends the piece back to triangle5_1's position. An accepted snap
' opens a calculseul form filled with one to three number pairs and signs chosen by operation, and
' raises compteurtriangle. Data moves through class fields: couleur1 and chiffre are set before
' couleur_triangle and chiffrage are called, and the code reads couleur, chiffred, chiffreg or
' chiffreb right after those calls.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Every early exit (the swap, a colour mismatch or an overlap) leaves before any calculseul
    ''' form is shown and before compteurtriangle changes. Only a placement that passes every check
    ''' is counted.
    ''' </summary>
    Private Sub triangle5_2_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle5_2.MouseUpEvent

        ' A button value of 2 skips all placement logic. BringToFront raises the newly shown
        ' triangle5_3 above the other controls in Panel1, so it is not hidden behind pieces drawn
        ' over the same spot.
        If e.button = 2 Then
            triangle5_2.Visible = False
            triangle5_3.Visible = True
            triangle5_3.BringToFront()
            Exit Sub
        End If
        ' Only a button value of 1 clears _mouseDown. Any other value except 2 still runs the
        ' placement checks below with the flag left as it was.
        If e.button = 1 Then _mouseDown = False
        ' The nine tr flags are class fields, so they are zeroed on every release; otherwise a
        ' result from the previous drop would leak into this one. For each pass, trg records the
        ' attachment and trd and trh record the second and third neighbour matches.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own numbers. chiffre1g is paired with a piece 30 px to its left,
        ' chiffre1d with one 30 px to its right, and chiffre1h with one 53 px above or below, as
        ' the pair blocks further down show.
        chiffre1g = 7
        chiffre1d = 6
        chiffre1h = 8
        ' Pass 1 builds the names triangle1_1 to triangle61_5 using only the odd second indices 1,
        ' 3 and 5. A name with no matching control is simply skipped.
        a = 1
        Do
            b = 1
            Do
                ' The name comes from the two counters; outer 12 with inner 3 gives triangle12_3.
                triangle = "triangle" & a & "_" & b
                ' Panel1.Controls is walked in full for each of the 183 generated names, and only
                ' a Name match is acted on.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces. The piece must also have
                        ' been released higher than socle1's top minus one piece height; a lower
                        ' drop never attaches in this pass.
                        If ctrl.Enabled = False And triangle5_2.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid skips the eight letters of "triangle" and takes the rest. For
                            ' triangle12_3, couleur1 becomes coul12_3d. The d-suffixed code is the
                            ' one tested when triangle5_2 goes 30 px to the right of the placed
                            ' piece.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called for every disabled candidate, before the
                            ' distance test, and the code reads its outcome from couleur.
                            couleur_triangle()
                            ' Snap tolerance is ±10 px on both axes around the slot 30 px right of
                            ' the candidate. Example: a candidate at Left 100, Top 200 and a
                            ' release at Left 125, Top 205 give differences of -5 and 5, so the
                            ' piece snaps to Left 130, Top 200.
                            If (triangle5_2.Top - ctrl.Top) <= 10 And (triangle5_2.Top - ctrl.Top) >= -10 And (triangle5_2.Left - (ctrl.Left + 30)) <= 10 And (triangle5_2.Left - (ctrl.Left + 30)) >= -10 Then
                                ' A d code is accepted when it is 1 or 4. The other passes accept
                                ' 3 or 4 on a g code and 2 or 4 on a b code, so 4 is accepted on
                                ' every edge.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre is given the same coul name as couleur1, so
                                    ' chiffrage works on the same edge. Its result, chiffred, is
                                    ' kept as chiffre2d for the first pair.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap must land exactly on the grid. The neighbour checks
                                    ' below compare positions with = rather than a tolerance.
                                    triangle5_2.Top = ctrl.Top
                                    triangle5_2.Left = ctrl.Left + 30
                                    ' Disabling marks triangle5_2 as placed, which is the same
                                    ' test the scans apply to every other piece.
                                    triangle5_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a wrong code the piece jumps back to triangle5_1's
                                    ' position and the handler ends. Enabled is not touched in
                                    ' this branch, since this candidate never disabled it.
                                    triangle5_2.Top = triangle5_1.Top
                                    triangle5_2.Left = triangle5_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
                ' Stepping by 2 from 1 visits 1, 3 and 5; the Until test stops the loop at 7.
                b = b + 2
            Loop Until b > 5
            a = a + 1
        Loop Until a > 61

        ' Runs only after a pass 1 snap. It looks for a disabled piece exactly 30 px to the right
        ' at the same Top, whose number becomes the second pair.
        If trg1 = 1 Then
            c = 1
            Do
                d = 1
                Do
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour sits to the right, so its g-suffixed code is
                                ' tested. This mirrors the d code tested on the piece to the left.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality: a neighbour even 1 px off this slot is ignored
                                ' rather than rejected.
                                If (triangle5_2.Left + 30) = ctrl2.Left And triangle5_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 later makes the form show chiffre3g paired with
                                        ' chiffre1d.
                                        trd1 = 1
                                    Else
                                        ' A touching neighbour with the wrong code undoes the
                                        ' snap. The piece returns to triangle5_1's position and is
                                        ' re-enabled so it can be moved again, and nothing is
                                        ' shown or counted.
                                        triangle5_2.Top = triangle5_1.Top
                                        triangle5_2.Left = triangle5_1.Left
                                        triangle5_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    d = d + 2
                Loop Until d > 5
                c = c + 1
            Loop Until c > 61
        End If

        ' Third check of pass 1: a disabled piece exactly 53 px above at the same Left. Its b code
        ' must be 2 or 4, and its number is kept as chiffre4b.
        If trg1 = 1 Then
            f = 1
            Do
                g = 1
                Do
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' 53 px is the vertical step used in every pass, as 30 px is the
                                ' horizontal one. Example: a piece at Top 253 matches a candidate
                                ' at Top 200 with the same Left.
                                If (triangle5_2.Top - 53) = ctrl3.Top And triangle5_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        ' trh1 later makes the form show chiffre4b paired with
                                        ' chiffre1h.
                                        trh1 = 1
                                    Else
                                        triangle5_2.Top = triangle5_1.Top
                                        triangle5_2.Left = triangle5_1.Left
                                        triangle5_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    g = g + 2
                Loop Until g > 5
                f = f + 1
            Loop Until f > 61
        End If
        ' Overlap check, which runs whether or not a snap happened. It scans names with the even
        ' second indices 2, 4 and 6; a disabled one at exactly triangle5_2's Top and Left sends
        ' the piece back.
        h = 1
        Do
            i = 2
            Do
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test leaves out triangle5_2 itself, which is disabled after
                            ' a snap and sits at its own position, so it would always match.
                            If triangle5_2.Top = ctrl4.Top And triangle5_2.Left = ctrl4.Left And ctrl4.Name <> "triangle5_2" Then
                                triangle5_2.Enabled = True
                                triangle5_2.Top = triangle5_1.Top
                                triangle5_2.Left = triangle5_1.Left
                                triangle5_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
                i = i + 2
            Loop Until i > 6
            h = h + 1
        Loop Until h > 61
        ' A new calculseul instance is created and shown for each accepted placement, then filled.
        ' The first pair is always written here, while the second and third depend on trd1 and
        ' trh1.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()

            ' operation picks the sign; for 1 the pair goes in fixed order with +. An operation
            ' value outside 1 to 4 writes neither number nor sign for this pair.
            If operation = 1 Then
                calculseul1.chiffre1.text = chiffre2d
                calculseul1.chiffre2.text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first as compared by >. With chiffre2d 4 and
                ' chiffre1g 7 the form shows 7 then 4. On a tie the Else branch puts chiffre1g
                ' first.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.text = chiffre2d
                    calculseul1.chiffre2.text = chiffre1g
                Else
                    calculseul1.chiffre1.text = chiffre1g
                    calculseul1.chiffre2.text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd lies in [0, 1), so Int(2 * Rnd() +
                ' 1) is 1 or 2 with roughly equal odds. Example: Rnd 0.73 gives Int(2.46) = 2,
                ' putting chiffre1g first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.text = chiffre2d
                    calculseul1.chiffre2.text = chiffre1g
                Else
                    calculseul1.chiffre1.text = chiffre1g
                    calculseul1.chiffre2.text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, with ":" as the sign.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.text = chiffre2d
                    calculseul1.chiffre2.text = chiffre1g
                Else
                    calculseul1.chiffre1.text = chiffre1g
                    calculseul1.chiffre2.text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If

            ' The second pair is written only when the right-hand neighbour passed its check.
            ' chiffre3g is that neighbour's number and chiffre1d is this piece's own.
            If trd1 = 1 Then

                If operation = 1 Then
                    calculseul1.chiffre3.text = chiffre3g
                    calculseul1.chiffre4.text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.text = chiffre3g
                        calculseul1.chiffre4.text = chiffre1d
                    Else
                        calculseul1.chiffre3.text = chiffre1d
                        calculseul1.chiffre4.text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' A fresh draw is made for each pair, so the factor order of each pair is
                    ' picked separately.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.text = chiffre3g
                        calculseul1.chiffre4.text = chiffre1d
                    Else
                        calculseul1.chiffre3.text = chiffre1d
                        calculseul1.chiffre4.text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.text = chiffre3g
                        calculseul1.chiffre4.text = chiffre1d
                    Else
                        calculseul1.chiffre3.text = chiffre1d
                        calculseul1.chiffre4.text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"
                End If
            End If

            ' The third pair uses the piece above: chiffre4b against chiffre1h, with the same
            ' ordering rules as the other pairs.
            If trh1 = 1 Then

                If operation = 1 Then
                    calculseul1.chiffre5.text = chiffre4b
                    calculseul1.chiffre6.text = chiffre1h
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.text = chiffre4b
                        calculseul1.chiffre6.text = chiffre1h
                    Else
                        calculseul1.chiffre5.text = chiffre1h
                        calculseul1.chiffre6.text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.text = chiffre4b
                        calculseul1.chiffre6.text = chiffre1h
                    Else
                        calculseul1.chiffre5.text = chiffre1h
                        calculseul1.chiffre6.text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.text = chiffre4b
                        calculseul1.chiffre6.text = chiffre1h
                    Else
                        calculseul1.chiffre5.text = chiffre1h
                        calculseul1.chiffre6.text = chiffre4b
                    End If
                    calculseul1.signe3.Text = ":"
                End If

            End If
            ' Missing pairs are filled with "/" and their result boxes disabled, so nothing can be
            ' typed there. These lines run after the pair blocks.
            If trd1 = 0 Then
                calculseul1.chiffre3.text = "/"
                calculseul1.chiffre4.text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul1.chiffre5.text = "/"
                calculseul1.chiffre6.text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra pairs are missing, which leaves just the
            ' first pair to answer.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' With chiffremultiple at 1, each number shown gets a multiplier label; nombrechiffre
            ' 3 gives "3 x". m3 to m6 are set only for pairs that exist.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Pass 2 runs only when pass 1 did not attach. The piece goes 30 px to the left of a
        ' disabled piece whose g code must be 3 or 4.
        If trg1 = 0 Then
            a = 1
            Do
                b = 1
                Do
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle5_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same ±10 px window, centred on ctrl.Left - 30. Example: a
                                ' candidate at Left 100 and a release at Left 64 give 64 - 70 =
                                ' -6, so the piece snaps to Left 70.
                                If (triangle5_2.Top - ctrl.Top) <= 10 And (triangle5_2.Top - ctrl.Top) >= -10 And triangle5_2.Left - (ctrl.Left - 30) <= 10 And triangle5_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle5_2.Top = ctrl.Top
                                        triangle5_2.Left = ctrl.Left - 30
                                        triangle5_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only here in this handler and is never
                                        ' cleared by it.
                                        gauche = 1
                                    Else
                                        triangle5_2.Top = triangle5_1.Top
                                        triangle5_2.Left = triangle5_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    b = b + 2
                Loop Until b > 5
                a = a + 1
            Loop Until a > 61

            ' Looks for a disabled piece exactly 30 px further left. Its d code must be 1 or 4,
            ' and its number chiffre3d is paired with chiffre1g.
            If trg2 = 1 Then
                c = 1
                Do
                    d = 1
                    Do
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Exact match again; the piece has already been snapped to
                                    ' ctrl.Left - 30, so grid neighbours line up.
                                    If (triangle5_2.Left - 30) = ctrl2.Left And triangle5_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle5_2.Top = triangle5_1.Top
                                            triangle5_2.Left = triangle5_1.Left
                                            triangle5_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop Until d > 5
                    c = c + 1
                Loop Until c > 61
            End If

            ' The check above the piece is the same as in pass 1, but it sets trh2 and again
            ' stores chiffre4b.
            If trg2 = 1 Then
                f = 1
                Do
                    g = 1
                    Do
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If (triangle5_2.Top - 53) = ctrl3.Top And triangle5_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle5_2.Top = triangle5_1.Top
                                            triangle5_2.Left = triangle5_1.Left
                                            triangle5_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop Until g > 5
                    f = f + 1
                Loop Until f > 61
            End If

            ' The overlap test is repeated because pass 2 may have moved the piece onto an
            ' occupied slot.
            h = 1
            Do
                i = 2
                Do
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle5_2.Top = ctrl4.Top And triangle5_2.Left = ctrl4.Left And ctrl4.Name <> "triangle5_2" Then
                                    triangle5_2.Enabled = True
                                    triangle5_2.Top = triangle5_1.Top
                                    triangle5_2.Left = triangle5_1.Left
                                    triangle5_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop Until i > 6
                h = h + 1
            Loop Until h > 61
            ' The form is filled as in pass 1. Because the placed piece is now on the right, the
            ' first pair is chiffre2g against chiffre1d.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()

                If operation = 1 Then
                    calculseul2.chiffre1.text = chiffre2g
                    calculseul2.chiffre2.text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.text = chiffre2g
                        calculseul2.chiffre2.text = chiffre1d
                    Else
                        calculseul2.chiffre1.text = chiffre1d
                        calculseul2.chiffre2.text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.text = chiffre2g
                        calculseul2.chiffre2.text = chiffre1d
                    Else
                        calculseul2.chiffre1.text = chiffre1d
                        calculseul2.chiffre2.text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.text = chiffre2g
                        calculseul2.chiffre2.text = chiffre1d
                    Else
                        calculseul2.chiffre1.text = chiffre1d
                        calculseul2.chiffre2.text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If

                ' The second pair pairs the left-hand neighbour's chiffre3d with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.text = chiffre3d
                        calculseul2.chiffre4.text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.text = chiffre3d
                            calculseul2.chiffre4.text = chiffre1g
                        Else
                            calculseul2.chiffre3.text = chiffre1g
                            calculseul2.chiffre4.text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.text = chiffre3d
                            calculseul2.chiffre4.text = chiffre1g
                        Else
                            calculseul2.chiffre3.text = chiffre1g
                            calculseul2.chiffre4.text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.text = chiffre3d
                            calculseul2.chiffre4.text = chiffre1g
                        Else
                            calculseul2.chiffre3.text = chiffre1g
                            calculseul2.chiffre4.text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"
                    End If
                End If

                ' The third pair comes from the piece above, as in pass 1.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.text = chiffre4b
                        calculseul2.chiffre6.text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.text = chiffre4b
                            calculseul2.chiffre6.text = chiffre1h
                        Else
                            calculseul2.chiffre5.text = chiffre1h
                            calculseul2.chiffre6.text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.text = chiffre4b
                            calculseul2.chiffre6.text = chiffre1h
                        Else
                            calculseul2.chiffre5.text = chiffre1h
                            calculseul2.chiffre6.text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.text = chiffre4b
                            calculseul2.chiffre6.text = chiffre1h
                        Else
                            calculseul2.chiffre5.text = chiffre1h
                            calculseul2.chiffre6.text = chiffre4b
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If

                ' The same "/" filling and disabling as pass 1, driven by trd2 and trh2.
                If trd2 = 0 Then
                    calculseul2.chiffre3.text = "/"
                    calculseul2.chiffre4.text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul2.chiffre5.text = "/"
                    calculseul2.chiffre6.text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If

                ' The multiplier labels follow the pass 2 flags, so m3 to m6 show only for pairs
                ' found in this pass.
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
        ' Pass 3 runs only when neither earlier pass attached. The piece goes 53 px below a
        ' disabled piece whose b code must be 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            a = 1
            Do
                b = 1
                Do
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle5_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The test is Top minus 53 within ±10 of the candidate's Top, and
                                ' Left within ±10. Example: a candidate at Top 200, Left 100 and a
                                ' release at Top 260, Left 95 give 7 and -5, so the piece snaps to
                                ' Top 253, Left 100.
                                If (triangle5_2.Top - ctrl.Top - 53) <= 10 And (triangle5_2.Top - ctrl.Top - 53) >= -10 And triangle5_2.Left - ctrl.Left <= 10 And triangle5_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle5_2.Top = ctrl.Top + 53
                                        triangle5_2.Left = ctrl.Left
                                        triangle5_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle5_2.Top = triangle5_1.Top
                                        triangle5_2.Left = triangle5_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    b = b + 2
                Loop Until b > 5
                a = a + 1
            Loop Until a > 61

            ' After a downward snap, the side neighbours are checked. A piece 30 px to the left is
            ' tested on its d code and sets trd3 and chiffre3d.
            If trg3 = 1 Then
                c = 1
                Do
                    d = 1
                    Do
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle5_2.Left - 30) = ctrl2.Left And triangle5_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle5_2.Top = triangle5_1.Top
                                            triangle5_2.Left = triangle5_1.Left
                                            triangle5_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop Until d > 5
                    c = c + 1
                Loop Until c > 61
            End If

            ' A piece 30 px to the right is tested on its g code and fills trh3 and chiffre4g, so
            ' the third pair in this pass is horizontal rather than vertical.
            If trg3 = 1 Then
                f = 1
                Do
                    g = 1
                    Do
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle5_2.Left + 30) = ctrl3.Left And triangle5_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle5_2.Top = triangle5_1.Top
                                            triangle5_2.Left = triangle5_1.Left
                                            triangle5_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop Until g > 5
                    f = f + 1
                Loop Until f > 61
            End If

            ' Overlap check for the downward placement, using the same exact-position rule.
            h = 1
            Do
                i = 2
                Do
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle5_2.Top = ctrl4.Top And triangle5_2.Left = ctrl4.Left And ctrl4.Name <> "triangle5_2" Then
                                    triangle5_2.Enabled = True
                                    triangle5_2.Top = triangle5_1.Top
                                    triangle5_2.Left = triangle5_1.Left
                                    triangle5_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop Until i > 6
                h = h + 1
            Loop Until h > 61

            ' The first pair uses the piece above, chiffre2b against chiffre1h, because that is
            ' the piece this pass attached to.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()

                If operation = 1 Then
                    calculseul3.chiffre1.text = chiffre2b
                    calculseul3.chiffre2.text = chiffre1h
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.text = chiffre2b
                        calculseul3.chiffre2.text = chiffre1h
                    Else
                        calculseul3.chiffre1.text = chiffre1h
                        calculseul3.chiffre2.text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.text = chiffre2b
                        calculseul3.chiffre2.text = chiffre1h
                    Else
                        calculseul3.chiffre1.text = chiffre1h
                        calculseul3.chiffre2.text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.text = chiffre2b
                        calculseul3.chiffre2.text = chiffre1h
                    Else
                        calculseul3.chiffre1.text = chiffre1h
                        calculseul3.chiffre2.text = chiffre2b
                    End If
                    calculseul3.signe1.Text = ":"
                End If

                ' The second pair pairs the left neighbour's chiffre3d with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.text = chiffre3d
                        calculseul3.chiffre4.text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.text = chiffre3d
                            calculseul3.chiffre4.text = chiffre1g
                        Else
                            calculseul3.chiffre3.text = chiffre1g
                            calculseul3.chiffre4.text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.text = chiffre3d
                            calculseul3.chiffre4.text = chiffre1g
                        Else
                            calculseul3.chiffre3.text = chiffre1g
                            calculseul3.chiffre4.text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.text = chiffre3d
                            calculseul3.chiffre4.text = chiffre1g
                        Else
                            calculseul3.chiffre3.text = chiffre1g
                            calculseul3.chiffre4.text = chiffre3d
                        End If
                        calculseul3.signe2.Text = ":"
                    End If
                End If

                ' The third pair pairs the right neighbour's chiffre4g with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.text = chiffre4g
                        calculseul3.chiffre6.text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.text = chiffre4g
                            calculseul3.chiffre6.text = chiffre1d
                        Else
                            calculseul3.chiffre5.text = chiffre1d
                            calculseul3.chiffre6.text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.text = chiffre4g
                            calculseul3.chiffre6.text = chiffre1d
                        Else
                            calculseul3.chiffre5.text = chiffre1d
                            calculseul3.chiffre6.text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.text = chiffre4g
                            calculseul3.chiffre6.text = chiffre1d
                        Else
                            calculseul3.chiffre5.text = chiffre1d
                            calculseul3.chiffre6.text = chiffre4g
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If

                ' Unused pairs are blanked with "/" as in the other passes, driven by trd3 and
                ' trh3.
                If trd3 = 0 Then
                    calculseul3.chiffre3.text = "/"
                    calculseul3.chiffre4.text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul3.chiffre5.text = "/"
                    calculseul3.chiffre6.text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' No pass attached, so the piece returns to triangle5_1's position. It was not disabled on
        ' this path, so it stays movable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle5_2.Top = triangle5_1.Top
            triangle5_2.Left = triangle5_1.Left
        End If

        ' Pass 2 needs trg1 at 0 and pass 3 needs both trg1 and trg2 at 0, so at most one trg flag
        ' is 1. A single release adds at most 1 to compteurtriangle, and the new value is then
        ' shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
