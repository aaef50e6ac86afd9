' Handles the mouse-up that ends a drag of the triangle28_5 piece on Panel1, and tries to lock it
' against a triangle already placed there. It tries three first attachments in a fixed order:
' about 30 px right of a placed piece, then about 30 px left of one, then about 53 px above one.
' Once the piece has snapped, exact-position checks look for more adjacent placed pieces, and any
' overlap with a placed odd-suffixed piece sends it back to triangle28_2's spot. A successful
' attachment opens a calculseul form with up to three number pairings and bumps the placement
' counter. couleur_triangle and chiffrage exchange data with this handler only through shared
' fields: couleur1 or chiffre is set before each call, and couleur or chiffred/chiffreg/chiffreh
' is read afterwards.
Partial Public Class jeua4
    Inherits Form


    ''' <summary>
    ''' e.button is 1 for the left button and 2 for the right. Every rejected placement ends in Exit
    ''' Sub before the counter update at the bottom, so the counter rises only when a drop runs to
    ''' the end with one of trg1, trg2 or trg3 set.
    ''' </summary>
    Private Sub triangle28_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle28_5.MouseUpEvent


        ' Right button swaps this piece for triangle28_6. The placement checks below do not run
        ' right after the swap.
        If e.button = 2 Then

            triangle28_5.Visible = False
            triangle28_6.Visible = True
            triangle28_6.BringToFront()
            Exit Sub
        End If


        ' Only the left button clears _mouseDown. Any other button except the right one still runs
        ' all the placement checks below and leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' These flags are shared fields, so they must be zeroed on every drop before any branch
        ' tests them. trg1, trg2 and trg3 record which first attachment succeeded. trd* and trh*
        ' record the second and third links found within that same attachment.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own edge numbers. They are fixed constants for triangle28_5 and
        ' are paired with the neighbours' numbers in the calculseul form: chiffre1g in the row
        ' built from a "d" neighbour code, chiffre1d with a "g" code, and chiffre1b with an "h"
        ' code.
        chiffre1g = 1
        chiffre1d = 8
        chiffre1b = 7

        ' Candidate names are built as triangle1_2 up to triangle61_6, which is 183 names. Each
        ' name is matched by a full pass over Panel1.Controls, so every scan below costs 183
        ' passes over the panel.
        For a = 1 To 61

            For b = 2 To 6 Step 2

                ' Only the even suffixes 2, 4 and 6 are candidates as neighbours here. Odd
                ' suffixes are handled only by the overlap check further down.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A disabled control counts as a placed piece. The Top test also ignores
                        ' any piece not lying above socle1.Top minus one triangle height. The
                        ' second-link and third-link scans do not apply this height limit.
                        If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle" and keeps
                            ' the suffix. For example, "triangle12_4" becomes "coul12_4d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur is read right after this call, so couleur1 must be set
                            ' first.
                            couleur_triangle()
                            ' This is a ±10 px snap window around the point 30 px right of ctrl.
                            ' Example: ctrl at Left 100, Top 200 and the piece dropped at Left
                            ' 137, Top 195 gives 137 − 130 = 7 and 195 − 200 = −5. Both are inside
                            ' the window, so the piece snaps to Left 130, Top 200.
                            If triangle28_5.Top - ctrl.Top <= 10 And triangle28_5.Top - ctrl.Top >= -10 And triangle28_5.Left - (ctrl.Left + 30) <= 10 And triangle28_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Codes 3 and 4 are accepted for this side. Any other code in snap
                                ' range rejects the drop outright instead of trying the next
                                ' candidate.
                                If couleur = 3 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    ' chiffrage reads the name in chiffre, and its result is taken
                                    ' from chiffred, which must follow the call.
                                    chiffrage()

                                    chiffre2d = chiffred

                                    ' Snapping to exact coordinates is what allows the later
                                    ' exact-equality tests (Left ± 30, Top + 53) to match.
                                    ' Disabling the piece marks it as placed for later scans,
                                    ' which is why the overlap check has to exclude its own name.
                                    triangle28_5.Top = ctrl.Top
                                    triangle28_5.Left = ctrl.Left + 30
                                    triangle28_5.Enabled = False

                                    ' The loops keep running after a match. A later control also
                                    ' in the window would snap the piece again and overwrite
                                    ' chiffre2d.
                                    trg1 = 1


                                Else

                                    ' Rejected: the piece goes back to triangle28_2's position and
                                    ' the handler ends before the counter step.
                                    triangle28_5.Top = triangle28_2.Top

                                    triangle28_5.Left = triangle28_2.Left


                                    Exit Sub


                                End If

                            End If
                        End If
                    End If


                Next
            Next
        Next

        ' From here on, exact pixel equality is used, because the piece has already been moved
        ' onto grid coordinates.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If Not ctrl2.Enabled Then
                                ' The "g" code is read, because this neighbour sits on the piece's
                                ' right.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()
                                ' Example: the piece snapped to Left 130, Top 200, so this
                                ' neighbour must be exactly at Left 160, Top 200.
                                If triangle28_5.Left + 30 = ctrl2.Left And triangle28_5.Top = ctrl2.Top Then
                                    ' This side accepts codes 1 and 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()

                                        chiffre3g = chiffreg


                                        trd1 = 1

                                    Else

                                        ' Rejection here comes after the snap, so the piece is
                                        ' re-enabled along with being sent home. Without that it
                                        ' would stay disabled, and the scans would treat it as a
                                        ' placed piece.
                                        triangle28_5.Top = triangle28_2.Top

                                        triangle28_5.Left = triangle28_2.Left

                                        triangle28_5.Enabled = True

                                        Exit Sub


                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The third link is looked for only when the first attachment succeeded, and it runs
        ' whether or not a right-hand neighbour was found.
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If Not ctrl3.Enabled Then
                                ' The "h" code is read for a piece lying below.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()
                                ' The piece below must be exactly 53 px lower at the same Left.
                                ' For example, a piece at Top 200 needs a neighbour at Top 253.
                                If triangle28_5.Top + 53 = ctrl3.Top And triangle28_5.Left = ctrl3.Left Then
                                    ' This side accepts codes 2 and 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                        chiffrage()

                                        chiffre4h = chiffreh


                                        trh1 = 1

                                    Else

                                        triangle28_5.Top = triangle28_2.Top

                                        triangle28_5.Left = triangle28_2.Left

                                        triangle28_5.Enabled = True

                                        Exit Sub


                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This is the overlap check over odd suffixes 1, 3 and 5. triangle28_5 itself has suffix 5
        ' and is disabled after a snap, so without the name test it would always collide with
        ' itself.
        For h = 1 To 61

            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If Not ctrl4.Enabled Then


                            ' Only an exact position match counts as an overlap. A piece a few
                            ' pixels away is not caught here.
                            If triangle28_5.Top = ctrl4.Top And triangle28_5.Left = ctrl4.Left And ctrl4.Name <> "triangle28_5" Then

                                triangle28_5.Enabled = True
                                triangle28_5.Top = triangle28_2.Top

                                triangle28_5.Left = triangle28_2.Left

                                triangle28_5.Enabled = True


                                Exit Sub


                            End If
                        End If
                    End If
                Next
            Next
        Next

        If trg1 = 1 Then

            ' A new calculseul is created and shown for every successful drop. It is shown before
            ' its labels are filled, and the filled values then appear in it.
            Dim formseul As New calculseul

            formseul.Show()

            ' The shared operation value selects the sign: 1 "+", 2 "-", 3 "x", 4 ":". Row 1 pairs
            ' the left neighbour's number chiffre2d with chiffre1g.
            If operation = 1 Then

                formseul.chiffre1.Text = chiffre2d
                formseul.chiffre2.Text = chiffre1g
                formseul.signe1.Text = "+"


            ElseIf operation = 2 Then

                ' For "-" the operand that compares greater goes first. Example: chiffre2d 3 and
                ' chiffre1g 1 give "3 - 1". Ties fall to the else branch, which puts chiffre1g
                ' first.
                If chiffre2d > chiffre1g Then

                    formseul.chiffre1.Text = chiffre2d
                    formseul.chiffre2.Text = chiffre1g


                Else

                    formseul.chiffre1.Text = chiffre1g
                    formseul.chiffre2.Text = chiffre2d


                End If

                formseul.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Randomize reseeds before the draw. Rnd is in [0, 1), so Int(2 * Rnd() + 1) is 1
                ' or 2. Example: Rnd 0.73 gives Int(2.46) = 2, so chiffre1g is shown first.
                Randomize()

                mul = Int(2 * Rnd() + 1)


                If mul = 1 Then

                    formseul.chiffre1.Text = chiffre2d
                    formseul.chiffre2.Text = chiffre1g


                Else

                    formseul.chiffre1.Text = chiffre1g
                    formseul.chiffre2.Text = chiffre2d


                End If

                formseul.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division orders its operands exactly as subtraction does, with the
                ' greater-comparing value first.
                If chiffre2d > chiffre1g Then

                    formseul.chiffre1.Text = chiffre2d
                    formseul.chiffre2.Text = chiffre1g


                Else

                    formseul.chiffre1.Text = chiffre1g
                    formseul.chiffre2.Text = chiffre2d


                End If

                formseul.signe1.Text = ":"


            End If


            ' Row 2 is filled only when the right-hand neighbour was found. It pairs that
            ' neighbour's chiffre3g with chiffre1d.
            If trd1 = 1 Then

                If operation = 1 Then

                    formseul.chiffre3.Text = chiffre3g
                    formseul.chiffre4.Text = chiffre1d
                    formseul.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then

                        formseul.chiffre3.Text = chiffre3g
                        formseul.chiffre4.Text = chiffre1d

                    Else

                        formseul.chiffre3.Text = chiffre1d
                        formseul.chiffre4.Text = chiffre3g

                    End If

                    formseul.signe2.Text = "-"

                ElseIf operation = 3 Then

                    ' This draw is independent of row 1's, so each row's multiplication order is
                    ' chosen separately.
                    Randomize()

                    mul = Int(2 * Rnd() + 1)


                    If mul = 1 Then

                        formseul.chiffre3.Text = chiffre3g
                        formseul.chiffre4.Text = chiffre1d


                    Else

                        formseul.chiffre3.Text = chiffre1d
                        formseul.chiffre4.Text = chiffre3g


                    End If

                    formseul.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then

                        formseul.chiffre3.Text = chiffre3g
                        formseul.chiffre4.Text = chiffre1d

                    Else

                        formseul.chiffre3.Text = chiffre1d
                        formseul.chiffre4.Text = chiffre3g

                    End If

                    formseul.signe2.Text = ":"



                End If


            End If


            ' Row 3 is filled only when a neighbour exactly 53 px below was found. It pairs
            ' chiffre4h with chiffre1b.
            If trh1 = 1 Then

                If operation = 1 Then

                    formseul.chiffre5.Text = chiffre4h
                    formseul.chiffre6.Text = chiffre1b
                    formseul.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then

                        formseul.chiffre5.Text = chiffre4h
                        formseul.chiffre6.Text = chiffre1b

                    Else

                        formseul.chiffre5.Text = chiffre1b
                        formseul.chiffre6.Text = chiffre4h

                    End If

                    formseul.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int(2 * Rnd() + 1)


                    If mul = 1 Then

                        formseul.chiffre5.Text = chiffre4h
                        formseul.chiffre6.Text = chiffre1b


                    Else

                        formseul.chiffre5.Text = chiffre1b
                        formseul.chiffre6.Text = chiffre4h


                    End If

                    formseul.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then

                        formseul.chiffre5.Text = chiffre4h
                        formseul.chiffre6.Text = chiffre1b

                    Else

                        formseul.chiffre5.Text = chiffre1b
                        formseul.chiffre6.Text = chiffre4h

                    End If

                    formseul.signe3.Text = ":"


                End If


            End If

            ' A row with no neighbour shows "/" in its operands and its result box, and that
            ' result box is disabled so nothing can be entered there.
            If trd1 = 0 Then

                formseul.chiffre3.Text = "/"
                formseul.chiffre4.Text = "/"
                formseul.resultat2.Text = "/"

                formseul.resultat2.Enabled = False

            End If
            If trh1 = 0 Then

                formseul.chiffre5.Text = "/"
                formseul.chiffre6.Text = "/"
                formseul.resultat3.Text = "/"

                formseul.resultat3.Enabled = False

            End If
            ' The total box is disabled only when both extra rows are absent, which leaves row 1
            ' as the only calculation.
            If trd1 = 0 And trh1 = 0 Then

                formseul.total.Text = "/"
                formseul.total.Enabled = False

            End If

            ' When chiffremultiple is 1, the multiplier labels get nombrechiffre followed by " x".
            ' m1 and m2 are always set. The other pairs are set only for rows that have a
            ' neighbour.
            If chiffremultiple = 1 Then

                formseul.m1.Text = nombrechiffre & " x"
                formseul.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then

                    formseul.m3.Text = nombrechiffre & " x"
                    formseul.m4.Text = nombrechiffre & " x"

                End If

                If trh1 = 1 Then

                    formseul.m5.Text = nombrechiffre & " x"
                    formseul.m6.Text = nombrechiffre & " x"

                End If

            End If

        End If

        ' The second attachment is tried only when the first one did not snap the piece.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The "g" code is read, because in this branch the placed piece
                                ' lies to the right of the dropped one.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()
                                ' This mirrors the first window, centred 30 px left of ctrl.
                                ' Example: ctrl at Left 160 and the piece dropped at Left 124
                                ' gives 124 − 130 = −6, which is in range, so the piece snaps to
                                ' Left 130.
                                If triangle28_5.Top - ctrl.Top <= 10 And triangle28_5.Top - ctrl.Top >= -10 And triangle28_5.Left - (ctrl.Left - 30) <= 10 And triangle28_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Only codes 1 and 4 allow this attachment.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()

                                        chiffre2g = chiffreg

                                        triangle28_5.Top = ctrl.Top
                                        triangle28_5.Left = ctrl.Left - 30
                                        triangle28_5.Enabled = False

                                        ' As in the first branch, the scan continues after a
                                        ' match, so a later in-range control overrides this snap.
                                        trg2 = 1

                                        ' gauche is set only in this branch and is not read
                                        ' anywhere in this handler.
                                        gauche = 1

                                    Else

                                        ' This rejection happens before any snap in this branch,
                                        ' so the piece is only moved home and its Enabled state is
                                        ' left as it was.
                                        triangle28_5.Top = triangle28_2.Top

                                        triangle28_5.Left = triangle28_2.Left


                                        Exit Sub


                                    End If

                                End If
                            End If
                        End If


                    Next
                Next
            Next

            ' The second link looks for a placed piece exactly 30 px left of the snapped piece and
            ' reads its "d" code.
            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    ' Example: the piece snapped to Left 130, so the neighbour
                                    ' must be at Left 100 with the same Top.
                                    If triangle28_5.Left - 30 = ctrl2.Left And triangle28_5.Top = ctrl2.Top Then
                                        ' This side accepts codes 3 and 4.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            chiffre3d = chiffred


                                            trd2 = 1

                                        Else

                                            ' Rejected after the snap: the piece is moved home and
                                            ' re-enabled so that it can be dragged again.
                                            triangle28_5.Top = triangle28_2.Top

                                            triangle28_5.Left = triangle28_2.Left

                                            triangle28_5.Enabled = True

                                            Exit Sub


                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The search for a piece 53 px below is the same as in the first branch. It also
            ' writes chiffre4h, which row 3 then uses.
            If trg2 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    couleur_triangle()
                                    ' The neighbour must be exactly 53 px below at the same Left.
                                    If triangle28_5.Top + 53 = ctrl3.Top And triangle28_5.Left = ctrl3.Left Then
                                        ' Only codes 2 and 4 allow this third link.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                            chiffrage()

                                            chiffre4h = chiffreh


                                            trh2 = 1

                                        Else

                                            triangle28_5.Top = triangle28_2.Top

                                            triangle28_5.Left = triangle28_2.Left

                                            triangle28_5.Enabled = True

                                            Exit Sub


                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This overlap check runs inside the branch even when trg2 stayed 0. In that case the
            ' piece was never snapped, so only an exact coincidence with a placed piece sends it
            ' home.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If Not ctrl4.Enabled Then


                                ' The self-name exclusion is needed here too, because a snapped
                                ' triangle28_5 is disabled.
                                If triangle28_5.Top = ctrl4.Top And triangle28_5.Left = ctrl4.Left And ctrl4.Name <> "triangle28_5" Then

                                    triangle28_5.Enabled = True
                                    triangle28_5.Top = triangle28_2.Top

                                    triangle28_5.Left = triangle28_2.Left

                                    triangle28_5.Enabled = True


                                    Exit Sub


                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This form's rows pair chiffre2g with chiffre1d, chiffre3d with chiffre1g, and
            ' chiffre4h with chiffre1b.
            If trg2 = 1 Then

                Dim formseul As New calculseul

                formseul.Show()

                If operation = 1 Then

                    formseul.chiffre1.Text = chiffre2g
                    formseul.chiffre2.Text = chiffre1d
                    formseul.signe1.Text = "+"


                ElseIf operation = 2 Then

                    ' Ordering is again by greater-first for "-", with ties putting chiffre1d
                    ' first.
                    If chiffre2g > chiffre1d Then

                        formseul.chiffre1.Text = chiffre2g
                        formseul.chiffre2.Text = chiffre1d


                    Else

                        formseul.chiffre1.Text = chiffre1d
                        formseul.chiffre2.Text = chiffre2g


                    End If

                    formseul.signe1.Text = "-"

                ElseIf operation = 3 Then

                    ' The multiplication order is a fresh 1-or-2 draw, as in the first branch.
                    Randomize()

                    mul = Int(2 * Rnd() + 1)


                    If mul = 1 Then

                        formseul.chiffre1.Text = chiffre2g
                        formseul.chiffre2.Text = chiffre1d


                    Else

                        formseul.chiffre1.Text = chiffre1d
                        formseul.chiffre2.Text = chiffre2g


                    End If

                    formseul.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then

                        formseul.chiffre1.Text = chiffre2g
                        formseul.chiffre2.Text = chiffre1d


                    Else

                        formseul.chiffre1.Text = chiffre1d
                        formseul.chiffre2.Text = chiffre2g


                    End If

                    formseul.signe1.Text = ":"


                End If


                ' Row 2 appears only when the neighbour 30 px to the left was found.
                If trd2 = 1 Then

                    If operation = 1 Then

                        formseul.chiffre3.Text = chiffre3d
                        formseul.chiffre4.Text = chiffre1g
                        formseul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            formseul.chiffre3.Text = chiffre3d
                            formseul.chiffre4.Text = chiffre1g

                        Else

                            formseul.chiffre3.Text = chiffre1g
                            formseul.chiffre4.Text = chiffre3d

                        End If

                        formseul.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int(2 * Rnd() + 1)


                        If mul = 1 Then

                            formseul.chiffre3.Text = chiffre3d
                            formseul.chiffre4.Text = chiffre1g


                        Else

                            formseul.chiffre3.Text = chiffre1g
                            formseul.chiffre4.Text = chiffre3d


                        End If

                        formseul.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            formseul.chiffre3.Text = chiffre3d
                            formseul.chiffre4.Text = chiffre1g

                        Else

                            formseul.chiffre3.Text = chiffre1g
                            formseul.chiffre4.Text = chiffre3d

                        End If

                        formseul.signe2.Text = ":"


                    End If

                End If


                ' Row 3 uses chiffre4h, which is valid only when trh2 was set in this drop.
                If trh2 = 1 Then

                    If operation = 1 Then

                        formseul.chiffre5.Text = chiffre4h
                        formseul.chiffre6.Text = chiffre1b
                        formseul.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then

                            formseul.chiffre5.Text = chiffre4h
                            formseul.chiffre6.Text = chiffre1b

                        Else

                            formseul.chiffre5.Text = chiffre1b
                            formseul.chiffre6.Text = chiffre4h

                        End If

                        formseul.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int(2 * Rnd() + 1)


                        If mul = 1 Then

                            formseul.chiffre5.Text = chiffre4h
                            formseul.chiffre6.Text = chiffre1b


                        Else

                            formseul.chiffre5.Text = chiffre1b
                            formseul.chiffre6.Text = chiffre4h


                        End If

                        formseul.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            formseul.chiffre5.Text = chiffre4h
                            formseul.chiffre6.Text = chiffre1b

                        Else

                            formseul.chiffre5.Text = chiffre1b
                            formseul.chiffre6.Text = chiffre4h

                        End If

                        formseul.signe3.Text = ":"


                    End If

                End If

                ' Missing rows are blanked with "/" and disabled, in the same way as in the first
                ' branch's form.
                If trd2 = 0 Then

                    formseul.chiffre3.Text = "/"
                    formseul.chiffre4.Text = "/"
                    formseul.resultat2.Text = "/"

                    formseul.resultat2.Enabled = False

                End If
                If trh2 = 0 Then

                    formseul.chiffre5.Text = "/"
                    formseul.chiffre6.Text = "/"
                    formseul.resultat3.Text = "/"

                    formseul.resultat3.Enabled = False

                End If
                ' The total is blanked only when neither extra row exists.
                If trd2 = 0 And trh2 = 0 Then

                    formseul.total.Text = "/"
                    formseul.total.Enabled = False

                End If

                ' The multiplier labels follow the same rule as before: m1 and m2 are always set,
                ' and m3–m6 only for rows that are present.
                If chiffremultiple = 1 Then

                    formseul.m1.Text = nombrechiffre & " x"
                    formseul.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then

                        formseul.m3.Text = nombrechiffre & " x"
                        formseul.m4.Text = nombrechiffre & " x"

                    End If

                    If trh2 = 1 Then

                        formseul.m5.Text = nombrechiffre & " x"
                        formseul.m6.Text = nombrechiffre & " x"

                    End If

                End If


            End If
        End If

        ' The third attachment is tried only after both side attachments failed.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The "h" code is read, because in this branch the placed piece
                                ' lies below the dropped one.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                couleur_triangle()
                                ' The window is centred 53 px above ctrl. Example: ctrl at Top 300
                                ' and the piece at Top 250 gives 250 − 300 + 53 = 3, which is in
                                ' range with Left within 10 px, so the piece snaps to Top 247 at
                                ' ctrl's Left.
                                If triangle28_5.Top - ctrl.Top + 53 <= 10 And triangle28_5.Top - ctrl.Top + 53 >= -10 And triangle28_5.Left - ctrl.Left <= 10 And triangle28_5.Left - ctrl.Left >= -10 Then
                                    ' Codes 2 and 4 are accepted for a piece attaching from above.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        chiffrage()

                                        chiffre2h = chiffreh

                                        triangle28_5.Top = ctrl.Top - 53
                                        triangle28_5.Left = ctrl.Left
                                        triangle28_5.Enabled = False

                                        ' trg3 marks this attachment. Later in-range matches in
                                        ' the same scan overwrite the snap and chiffre2h.
                                        trg3 = 1


                                    Else

                                        triangle28_5.Top = triangle28_2.Top

                                        triangle28_5.Left = triangle28_2.Left


                                        Exit Sub


                                    End If

                                End If
                            End If
                        End If


                    Next
                Next
            Next
            ' Once the piece sits above a placed piece, side neighbours are searched for on both
            ' sides. This scan covers the one exactly 30 px left.
            If trg3 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    ' Example: the piece at Left 130 needs this neighbour at Left
                                    ' 100 with the same Top.
                                    If triangle28_5.Left - 30 = ctrl2.Left And triangle28_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            chiffre3d = chiffred


                                            trd3 = 1

                                        Else

                                            ' Rejected after the snap: the piece is moved home and
                                            ' re-enabled.
                                            triangle28_5.Top = triangle28_2.Top

                                            triangle28_5.Left = triangle28_2.Left

                                            triangle28_5.Enabled = True

                                            Exit Sub


                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The right-hand side is checked next, against the neighbour's "g" code.
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()
                                    ' The neighbour must be exactly 30 px right at the same Top.
                                    If triangle28_5.Left + 30 = ctrl3.Left And triangle28_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            chiffrage()

                                            chiffre3g = chiffreg


                                            ' This check also sets trd3, the same flag as the
                                            ' left-side check.
                                            trd3 = 1

                                        Else

                                            triangle28_5.Top = triangle28_2.Top

                                            triangle28_5.Left = triangle28_2.Left

                                            triangle28_5.Enabled = True

                                            Exit Sub


                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check is the same as in the earlier branches, excluding the piece's own
            ' name.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If Not ctrl4.Enabled Then


                                If triangle28_5.Top = ctrl4.Top And triangle28_5.Left = ctrl4.Left And ctrl4.Name <> "triangle28_5" Then

                                    triangle28_5.Enabled = True
                                    triangle28_5.Top = triangle28_2.Top

                                    triangle28_5.Left = triangle28_2.Left

                                    triangle28_5.Enabled = True


                                    Exit Sub


                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 of this form pairs the lower neighbour's chiffre2h with chiffre1b.
            If trg3 = 1 Then

                Dim formseul As New calculseul

                formseul.Show()

                If operation = 1 Then

                    formseul.chiffre1.Text = chiffre2h
                    formseul.chiffre2.Text = chiffre1b
                    formseul.signe1.Text = "+"


                ElseIf operation = 2 Then

                    ' For "-", the value that compares greater goes first. Ties put chiffre1b
                    ' first.
                    If chiffre2h > chiffre1b Then

                        formseul.chiffre1.Text = chiffre2h
                        formseul.chiffre2.Text = chiffre1b


                    Else

                        formseul.chiffre1.Text = chiffre1b
                        formseul.chiffre2.Text = chiffre2h


                    End If

                    formseul.signe1.Text = "-"

                ElseIf operation = 3 Then

                    ' Each form row gets its own random order for "x".
                    Randomize()

                    mul = Int(2 * Rnd() + 1)


                    If mul = 1 Then

                        formseul.chiffre1.Text = chiffre2h
                        formseul.chiffre2.Text = chiffre1b


                    Else

                        formseul.chiffre1.Text = chiffre1b
                        formseul.chiffre2.Text = chiffre2h


                    End If

                    formseul.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then

                        formseul.chiffre1.Text = chiffre2h
                        formseul.chiffre2.Text = chiffre1b


                    Else

                        formseul.chiffre1.Text = chiffre1b
                        formseul.chiffre2.Text = chiffre2h


                    End If

                    formseul.signe1.Text = ":"


                End If


                ' Row 2 is built from chiffre3d and chiffre1g when trd3 is set.
                If trd3 = 1 Then

                    If operation = 1 Then

                        formseul.chiffre3.Text = chiffre3d
                        formseul.chiffre4.Text = chiffre1g
                        formseul.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then

                            formseul.chiffre3.Text = chiffre3d
                            formseul.chiffre4.Text = chiffre1g

                        Else

                            formseul.chiffre3.Text = chiffre1g
                            formseul.chiffre4.Text = chiffre3d

                        End If

                        formseul.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int(2 * Rnd() + 1)


                        If mul = 1 Then

                            formseul.chiffre3.Text = chiffre3d
                            formseul.chiffre4.Text = chiffre1g


                        Else

                            formseul.chiffre3.Text = chiffre1g
                            formseul.chiffre4.Text = chiffre3d


                        End If

                        formseul.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            formseul.chiffre3.Text = chiffre3d
                            formseul.chiffre4.Text = chiffre1g

                        Else

                            formseul.chiffre3.Text = chiffre1g
                            formseul.chiffre4.Text = chiffre3d

                        End If

                        formseul.signe2.Text = ":"


                    End If

                End If


                If trh3 = 1 Then

                    If operation = 1 Then

                        formseul.chiffre5.Text = chiffre4h
                        formseul.chiffre6.Text = chiffre1b
                        formseul.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then

                            formseul.chiffre5.Text = chiffre4h
                            formseul.chiffre6.Text = chiffre1b

                        Else

                            formseul.chiffre5.Text = chiffre1b
                            formseul.chiffre6.Text = chiffre4h

                        End If

                        formseul.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()

                        mul = Int(2 * Rnd() + 1)


                        If mul = 1 Then

                            formseul.chiffre5.Text = chiffre4h
                            formseul.chiffre6.Text = chiffre1b


                        Else

                            formseul.chiffre5.Text = chiffre1b
                            formseul.chiffre6.Text = chiffre4h


                        End If

                        formseul.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            formseul.chiffre5.Text = chiffre4h
                            formseul.chiffre6.Text = chiffre1b

                        Else

                            formseul.chiffre5.Text = chiffre1b
                            formseul.chiffre6.Text = chiffre4h

                        End If

                        formseul.signe3.Text = ":"


                    End If

                End If

                ' Rows without a link are shown as "/" with their result box disabled.
                If trd3 = 0 Then

                    formseul.chiffre3.Text = "/"
                    formseul.chiffre4.Text = "/"
                    formseul.resultat2.Text = "/"

                    formseul.resultat2.Enabled = False

                End If
                If trh3 = 0 Then

                    formseul.chiffre5.Text = "/"
                    formseul.chiffre6.Text = "/"
                    formseul.resultat3.Text = "/"

                    formseul.resultat3.Enabled = False

                End If
                ' The total box is disabled only when rows 2 and 3 are both absent.
                If trd3 = 0 And trh3 = 0 Then

                    formseul.total.Text = "/"
                    formseul.total.Enabled = False

                End If

                ' When chiffremultiple is 1, the multiplier labels are filled only for rows that
                ' are present, as in the other branches.
                If chiffremultiple = 1 Then

                    formseul.m1.Text = nombrechiffre & " x"
                    formseul.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then

                        formseul.m3.Text = nombrechiffre & " x"
                        formseul.m4.Text = nombrechiffre & " x"

                    End If

                    If trh3 = 1 Then

                        formseul.m5.Text = nombrechiffre & " x"
                        formseul.m6.Text = nombrechiffre & " x"

                    End If

                End If


            End If


        End If

        ' The counter rises once per drop that attached in any branch. Each early Exit Sub path
        ' skips this step.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1

            compteur.Text = compteurtriangle

        End If

        ' If no first attachment matched, no placed piece was within snap range, so the piece
        ' returns to triangle28_2's position. Its Enabled state is not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle28_5.Top = triangle28_2.Top

            triangle28_5.Left = triangle28_2.Left

        End If

    End Sub


End Class
