' Handles the drop of the triangle50_1 tile onto a board of tiles held in Panel1, where a disabled
' tile counts as placed. The handler tries three placements in turn: right of a placed tile, left
' of one, then above one. Each snap also checks the other touching edges with couleur_triangle and
' collects their numbers with chiffrage. Any colour mismatch or overlap sends the tile back to
' triangle50_2's position and ends the handler. A successful snap opens one calculseul window
' filled with up to three number pairs for the current operation, then bumps compteurtriangle; the
' tr*, chiffre* and couleur fields carry state between these steps.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles every mouse release on triangle50_1. After a left release it snaps the tile beside
    ''' an already placed tile, checks the other touching edges, opens one exercise window and
    ''' counts the tile. Any rejection puts the tile back at triangle50_2's position.
    ''' </summary>
    Private Sub triangle50_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle50_1.MouseUpEvent
        ' A right-click swaps this tile for triangle50_2, brought to the front so it is the one
        ' under the cursor. The snap checks below do not run after a right release.
        If e.button = 2 Then
            triangle50_1.Visible = False
            triangle50_2.Visible = True
            triangle50_2.BringToFront()
            Exit Sub

        End If

        ' Only a right release returns early, so a left, middle or any other button value runs the
        ' snap logic below. Only a left release clears the form-level _mouseDown flag.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The trg/trd/trh flags are form fields that keep their values between calls, so they must
        ' be zeroed before each drop. Otherwise a success from an earlier drop would open a window
        ' or bump the counter again.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers this tile brings to each pairing: 2 pairs with a neighbour
        ' on its left, 6 with one on its right and 5 with one on the vertical edge. They are reset
        ' every call because the pairing code reads them.
        chiffre1g = 2
        chiffre1d = 6
        chiffre1b = 5

        ' Anchor candidates are the controls named triangleA_B with A from 1 to 61 and B in 2, 4,
        ' 6, for example triangle12_4. For each name the whole Panel1.Controls collection is
        ' scanned, so this is 183 full passes.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False is how a tile is marked as placed. Only anchors sitting
                        ' higher than one tile height above socle1's top are accepted for the
                        ' first snap.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_4 gives couleur1 = "coul12_4d". couleur is then read
                            ' right after couleur_triangle runs with that key.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The drop is accepted when the tile is within 10 px both ways of the
                            ' slot 30 px right of the anchor. Example: anchor at Left 100, Top 200
                            ' and a drop at Left 137, Top 195 give 137 - 130 = 7 and 195 - 200 =
                            ' -5, both in range, so the tile snaps to Left 130, Top 200.
                            If (triangle50_1.Top - ctrl.Top) <= 10 And (triangle50_1.Top - ctrl.Top) >= -10 And ((triangle50_1.Left - (ctrl.Left + 30)) <= 10 And (triangle50_1.Left - (ctrl.Left + 30)) >= -10) Then
                                ' The anchor's right-edge colour may be any of 1 to 4. Any other
                                ' value sends the tile home and ends the handler, which skips the
                                ' left and upper placement attempts.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage turns the key in chiffre into chiffred, which is
                                    ' saved in chiffre2d as the anchor's number for the first
                                    ' exercise row.
                                    chiffre2d = chiffred
                                    triangle50_1.Top = ctrl.Top
                                    triangle50_1.Left = ctrl.Left + 30

                                    ' Disabling the tile marks it as placed. Its own name ends in
                                    ' _1, so the even-suffix scans never see it, but the overlap
                                    ' scan below does.
                                    triangle50_1.Enabled = False
                                    ' The scan is not left after a match, so a later anchor that
                                    ' is also near the new position can snap the tile again or
                                    ' reject it.
                                    trg1 = 1

                                Else
                                    triangle50_1.Top = triangle50_2.Top
                                    triangle50_1.Left = triangle50_2.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next

            Next

        Next

        ' With the tile placed, this looks for an already placed tile touching its right side.
        ' That tile's left-edge colour decides whether the placement stands.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' This must be an exact match: the tile at Left 130, Top 200 needs
                                ' a neighbour at exactly Left 160, Top 200.
                                If (triangle50_1.Left + 30) = ctrl2.Left And triangle50_1.Top = ctrl2.Top Then
                                    ' A neighbour with left-edge colour 3 or 4 supplies chiffre3g
                                    ' for row two. Any other colour sends the tile home and
                                    ' re-enables it, undoing the disabled state set by the snap.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle50_1.Top = triangle50_2.Top
                                        triangle50_1.Left = triangle50_2.Left
                                        triangle50_1.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next

        End If


        ' This looks for a placed tile directly below the snapped one. Its colour is read from the
        ' h key and only 1 or 4 are accepted.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' A tile at Top 200 and Left 130 needs a neighbour at exactly Top
                                ' 253 and Left 130. The 53 px here is the same offset used by the
                                ' upper placement further down.
                                If (triangle50_1.Top + 53) = ctrl3.Top And triangle50_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle50_1.Top = triangle50_2.Top
                                        triangle50_1.Left = triangle50_2.Left
                                        triangle50_1.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next

        End If

        ' The overlap scan uses the odd suffixes 1, 3 and 5. It catches a placed tile already
        ' occupying the exact spot, whether or not a snap happened.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle50_1 is itself disabled
                            ' after a snap and would otherwise always match its own position.
                            If triangle50_1.Top = ctrl4.Top And triangle50_1.Left = ctrl4.Left And ctrl4.Name <> "triangle50_1" Then
                                ' An overlap exits before any window or counter update. Because it
                                ' also runs when nothing snapped, it ends the handler before the
                                ' left and upper placements are tried.
                                triangle50_1.Enabled = True
                                triangle50_1.Top = triangle50_2.Top
                                triangle50_1.Left = triangle50_2.Left
                                triangle50_1.Enabled = True

                                Exit Sub

                            End If
                        End If
                    End If
                Next

            Next

        Next

        ' A window opens only when the right-of-anchor snap survived every check above.
        If trg1 = 1 Then

            Dim b2 As New calculseul
            ' Show is modeless, so the window appears first and its fields are filled while this
            ' handler keeps running.
            b2.Show()

            ' The first row always pairs the anchor's number with this tile's left number, for
            ' example 3 and 2 giving 3 + 2.
            If operation = 1 Then
                b2.chiffre1.Text = chiffre2d
                b2.chiffre2.Text = chiffre1g
                b2.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' Subtraction puts the larger value first so the result is not negative: chiffre2d
                ' = 3 and chiffre1g = 2 show 3 - 2, while chiffre2d = 1 shows 2 - 1. When the two
                ' are equal, chiffre1g goes first.
                If chiffre2d > chiffre1g Then
                    b2.chiffre1.Text = chiffre2d
                    b2.chiffre2.Text = chiffre1g
                Else
                    b2.chiffre1.Text = chiffre1g
                    b2.chiffre2.Text = chiffre2d
                End If
                b2.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal odds. That picks which factor is shown first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    b2.chiffre1.Text = chiffre2d
                    b2.chiffre2.Text = chiffre1g
                Else
                    b2.chiffre1.Text = chiffre1g
                    b2.chiffre2.Text = chiffre2d
                End If

                b2.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division uses the same larger-first ordering as subtraction, so 6 and 2 show as
                ' 6 : 2.
                If chiffre2d > chiffre1g Then
                    b2.chiffre1.Text = chiffre2d
                    b2.chiffre2.Text = chiffre1g
                Else
                    b2.chiffre1.Text = chiffre1g
                    b2.chiffre2.Text = chiffre2d
                End If
                b2.signe1.Text = ":"

            End If

            ' Row two pairs the right-hand neighbour's left-edge number with this tile's right
            ' number, chiffre1d, using the same ordering rules per operation.
            If trd1 = 1 Then
                If operation = 1 Then
                    b2.chiffre3.Text = chiffre3g
                    b2.chiffre4.Text = chiffre1d
                    b2.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        b2.chiffre3.Text = chiffre3g
                        b2.chiffre4.Text = chiffre1d
                    Else
                        b2.chiffre3.Text = chiffre1d
                        b2.chiffre4.Text = chiffre3g
                    End If
                    b2.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        b2.chiffre3.Text = chiffre3g
                        b2.chiffre4.Text = chiffre1d
                    Else
                        b2.chiffre3.Text = chiffre1d
                        b2.chiffre4.Text = chiffre3g
                    End If
                    b2.signe2.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        b2.chiffre3.Text = chiffre3g
                        b2.chiffre4.Text = chiffre1d
                    Else
                        b2.chiffre3.Text = chiffre1d
                        b2.chiffre4.Text = chiffre3g
                    End If
                    b2.signe2.Text = ":"

                End If
            End If

            ' Row three pairs the lower neighbour's number with chiffre1b, again with the same
            ' per-operation ordering.
            If trh1 = 1 Then
                If operation = 1 Then
                    b2.chiffre5.Text = chiffre4h
                    b2.chiffre6.Text = chiffre1b
                    b2.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then
                        b2.chiffre5.Text = chiffre4h
                        b2.chiffre6.Text = chiffre1b
                    Else
                        b2.chiffre5.Text = chiffre1b
                        b2.chiffre6.Text = chiffre4h
                    End If
                    b2.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        b2.chiffre5.Text = chiffre4h
                        b2.chiffre6.Text = chiffre1b
                    Else
                        b2.chiffre5.Text = chiffre1b
                        b2.chiffre6.Text = chiffre4h
                    End If
                    b2.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        b2.chiffre5.Text = chiffre4h
                        b2.chiffre6.Text = chiffre1b
                    Else
                        b2.chiffre5.Text = chiffre1b
                        b2.chiffre6.Text = chiffre4h
                    End If
                    b2.signe3.Text = ":"
                End If

            End If

            ' A missing neighbour fills its row with "/" and disables the result box, so that row
            ' cannot be answered.
            If trd1 = 0 Then
                b2.chiffre3.Text = "/"
                b2.chiffre4.Text = "/"
                b2.resultat2.Text = "/"
                b2.resultat2.Enabled = False

            End If

            If trh1 = 0 Then
                b2.chiffre5.Text = "/"
                b2.chiffre6.Text = "/"
                b2.resultat3.Text = "/"
                b2.resultat3.Enabled = False
            End If

            ' The total box is used only when at least one extra row exists besides the first.
            If trd1 = 0 And trh1 = 0 Then
                b2.total.Text = "/"
                b2.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row gets a multiplier prefix on both
            ' operands, for example nombrechiffre = 10 shows "10 x". Rows marked "/" keep their m
            ' labels unchanged.
            If chiffremultiple = 1 Then
                b2.m1.Text = nombrechiffre & " x"
                b2.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    b2.m3.Text = nombrechiffre & " x"
                    b2.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    b2.m5.Text = nombrechiffre & " x"
                    b2.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If



        ' The left placement is tried only when the right-of-anchor snap did not happen. Here the
        ' anchor's left-edge colour is tested instead of its right edge.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The target slot is 30 px left of the anchor. Example: anchor at
                                ' Left 100, Top 200 and a drop at Left 65, Top 208 give 65 - 70 =
                                ' -5 and 8, both in range, so the tile snaps to Left 70.
                                If (triangle50_1.Top - ctrl.Top) <= 10 And (triangle50_1.Top - ctrl.Top) >= -10 And (triangle50_1.Left - (ctrl.Left - 30)) <= 10 And (triangle50_1.Left - (ctrl.Left - 30)) >= -10 Then
                                    ' For this side only colours 3 or 4 are accepted, and the
                                    ' anchor's number goes into chiffre2g for row one.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle50_1.Top = ctrl.Top
                                        triangle50_1.Left = ctrl.Left - 30

                                        triangle50_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this branch, recording that the
                                        ' last snap was to the left of an anchor.
                                        gauche = 1

                                    Else
                                        triangle50_1.Top = triangle50_2.Top
                                        triangle50_1.Left = triangle50_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next

            ' This checks the placed tile touching the new position's left side, exactly 30 px
            ' left at the same Top. Any of colours 1 to 4 on its right edge is accepted.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If (triangle50_1.Left - 30) = ctrl2.Left And triangle50_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle50_1.Top = triangle50_2.Top
                                            triangle50_1.Left = triangle50_2.Left
                                            triangle50_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next

            End If

            ' This is the same exact check for a placed tile 53 px below, accepting lower colours
            ' 1 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If (triangle50_1.Top + 53) = ctrl3.Top And triangle50_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle50_1.Top = triangle50_2.Top
                                            triangle50_1.Left = triangle50_2.Left
                                            triangle50_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next

            End If

            ' This overlap scan repeats the one in the first branch, against the position after
            ' the left snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle50_1.Top = ctrl4.Top And triangle50_1.Left = ctrl4.Left And ctrl4.Name <> "triangle50_1" Then
                                    triangle50_1.Enabled = True
                                    triangle50_1.Top = triangle50_2.Top
                                    triangle50_1.Left = triangle50_2.Left
                                    triangle50_1.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next

            Next

            ' Row one pairs chiffre2g with this tile's right number chiffre1d. Row two pairs
            ' chiffre3d with chiffre1g, mirroring the first branch.
            If trg2 = 1 Then

                Dim b2 As New calculseul
                b2.Show()

                If operation = 1 Then
                    ' Addition keeps the anchor's number first, matching the order used in the
                    ' right-of-anchor window.
                    b2.chiffre1.Text = chiffre2g
                    b2.chiffre2.Text = chiffre1d
                    b2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        b2.chiffre1.Text = chiffre2g
                        b2.chiffre2.Text = chiffre1d
                    Else
                        b2.chiffre1.Text = chiffre1d
                        b2.chiffre2.Text = chiffre2g
                    End If
                    b2.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        b2.chiffre1.Text = chiffre2g
                        b2.chiffre2.Text = chiffre1d
                    Else
                        b2.chiffre1.Text = chiffre1d
                        b2.chiffre2.Text = chiffre2g
                    End If
                    b2.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        b2.chiffre1.Text = chiffre2g
                        b2.chiffre2.Text = chiffre1d
                    Else
                        b2.chiffre1.Text = chiffre1d
                        b2.chiffre2.Text = chiffre2g
                    End If
                    b2.signe1.Text = ":"

                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        b2.chiffre3.Text = chiffre3d
                        b2.chiffre4.Text = chiffre1g
                        b2.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            b2.chiffre3.Text = chiffre3d
                            b2.chiffre4.Text = chiffre1g
                        Else
                            b2.chiffre3.Text = chiffre1g
                            b2.chiffre4.Text = chiffre3d
                        End If
                        b2.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            b2.chiffre3.Text = chiffre3d
                            b2.chiffre4.Text = chiffre1g
                        Else
                            b2.chiffre3.Text = chiffre1g
                            b2.chiffre4.Text = chiffre3d
                        End If

                        b2.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            b2.chiffre3.Text = chiffre3d
                            b2.chiffre4.Text = chiffre1g
                        Else
                            b2.chiffre3.Text = chiffre1g
                            b2.chiffre4.Text = chiffre3d
                        End If
                        b2.signe2.Text = ":"
                    End If

                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        b2.chiffre5.Text = chiffre4h
                        b2.chiffre6.Text = chiffre1b
                        b2.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            b2.chiffre5.Text = chiffre4h
                            b2.chiffre6.Text = chiffre1b
                        Else
                            b2.chiffre5.Text = chiffre1b
                            b2.chiffre6.Text = chiffre4h
                        End If
                        b2.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            b2.chiffre5.Text = chiffre4h
                            b2.chiffre6.Text = chiffre1b
                        Else
                            b2.chiffre5.Text = chiffre1b
                            b2.chiffre6.Text = chiffre4h
                        End If
                        b2.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            b2.chiffre5.Text = chiffre4h
                            b2.chiffre6.Text = chiffre1b
                        Else
                            b2.chiffre5.Text = chiffre1b
                            b2.chiffre6.Text = chiffre4h
                        End If
                        b2.signe3.Text = ":"
                    End If

                End If

                If trd2 = 0 Then
                    b2.chiffre3.Text = "/"
                    b2.chiffre4.Text = "/"
                    b2.resultat2.Text = "/"
                    b2.resultat2.Enabled = False

                End If

                If trh2 = 0 Then
                    b2.chiffre5.Text = "/"
                    b2.chiffre6.Text = "/"
                    b2.resultat3.Text = "/"
                    b2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    b2.total.Text = "/"
                    b2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    b2.m1.Text = nombrechiffre & " x"
                    b2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        b2.m3.Text = nombrechiffre & " x"
                        b2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        b2.m5.Text = nombrechiffre & " x"
                        b2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The upper placement is tried only when neither side placement happened. The tile is set
        ' on top of a placed anchor, matched by the anchor's h colour.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' The slot is 53 px above the anchor with the same Left. Example:
                                ' anchor Top 300, Left 100 and a drop at Top 250, Left 104 give
                                ' 250 - 300 + 53 = 3 and 4, both in range, so the tile moves to
                                ' Top 247, Left 100.
                                If (triangle50_1.Top - ctrl.Top + 53) <= 10 And (triangle50_1.Top - ctrl.Top + 53) >= -10 And ((triangle50_1.Left) - ctrl.Left) <= 10 And ((triangle50_1.Left) - ctrl.Left) >= -10 Then
                                    ' Only colours 1 or 4 allow this placement. The anchor's
                                    ' number goes into chiffre2h and is paired with chiffre1b in
                                    ' row one.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle50_1.Top = ctrl.Top - 53
                                        triangle50_1.Left = ctrl.Left

                                        triangle50_1.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle50_1.Top = triangle50_2.Top
                                        triangle50_1.Left = triangle50_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next

            ' This checks for a placed tile exactly 30 px to the left at the new Top. Any
            ' right-edge colour from 1 to 4 is accepted.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If (triangle50_1.Left - 30) = ctrl2.Left And triangle50_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle50_1.Top = triangle50_2.Top
                                            triangle50_1.Left = triangle50_2.Left
                                            triangle50_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next

            End If


            ' This checks for a placed tile exactly 30 px to the right at the new Top. Only
            ' left-edge colours 3 or 4 keep the placement; any other colour sends the tile home.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If (triangle50_1.Left + 30) = ctrl3.Left And triangle50_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle50_1.Top = triangle50_2.Top
                                            triangle50_1.Left = triangle50_2.Left
                                            triangle50_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next

            End If

            ' This final overlap scan runs after the upper placement, or after no snap at all,
            ' with the same self-name exclusion.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle50_1.Top = ctrl4.Top And triangle50_1.Left = ctrl4.Left And ctrl4.Name <> "triangle50_1" Then
                                    triangle50_1.Enabled = True
                                    triangle50_1.Top = triangle50_2.Top
                                    triangle50_1.Left = triangle50_2.Left
                                    triangle50_1.Enabled = True

                                    Exit Sub

                                End If
                            End If
                        End If
                    Next

                Next

            Next

            ' The b3 window is built like b2: row one from chiffre2h and chiffre1b, and the other
            ' rows filled or marked "/" by their flags.
            If trg3 = 1 Then

                Dim b3 As New calculseul
                b3.Show()

                If operation = 1 Then
                    ' Addition shows the anchor's number before chiffre1b.
                    b3.chiffre1.Text = chiffre2h
                    b3.chiffre2.Text = chiffre1b
                    b3.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' For subtraction the larger of chiffre2h and chiffre1b goes first, so 5 and 7
                    ' show as 7 - 5.
                    If chiffre2h > chiffre1b Then
                        b3.chiffre1.Text = chiffre2h
                        b3.chiffre2.Text = chiffre1b
                    Else
                        b3.chiffre1.Text = chiffre1b
                        b3.chiffre2.Text = chiffre2h
                    End If
                    b3.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        b3.chiffre1.Text = chiffre2h
                        b3.chiffre2.Text = chiffre1b
                    Else
                        b3.chiffre1.Text = chiffre1b
                        b3.chiffre2.Text = chiffre2h
                    End If
                    b3.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        b3.chiffre1.Text = chiffre2h
                        b3.chiffre2.Text = chiffre1b
                    Else
                        b3.chiffre1.Text = chiffre1b
                        b3.chiffre2.Text = chiffre2h
                    End If
                    b3.signe1.Text = ":"

                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        b3.chiffre3.Text = chiffre3d
                        b3.chiffre4.Text = chiffre1g
                        b3.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            b3.chiffre3.Text = chiffre3d
                            b3.chiffre4.Text = chiffre1g
                        Else
                            b3.chiffre3.Text = chiffre1g
                            b3.chiffre4.Text = chiffre3d
                        End If
                        b3.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            b3.chiffre3.Text = chiffre3d
                            b3.chiffre4.Text = chiffre1g
                        Else
                            b3.chiffre3.Text = chiffre1g
                            b3.chiffre4.Text = chiffre3d
                        End If
                        b3.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            b3.chiffre3.Text = chiffre3d
                            b3.chiffre4.Text = chiffre1g
                        Else
                            b3.chiffre3.Text = chiffre1g
                            b3.chiffre4.Text = chiffre3d
                        End If
                        b3.signe2.Text = ":"
                    End If

                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        b3.chiffre5.Text = chiffre4h
                        b3.chiffre6.Text = chiffre1b
                        b3.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            b3.chiffre5.Text = chiffre4h
                            b3.chiffre6.Text = chiffre1b
                        Else
                            b3.chiffre5.Text = chiffre1b
                            b3.chiffre6.Text = chiffre4h
                        End If
                        b3.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            b3.chiffre5.Text = chiffre4h
                            b3.chiffre6.Text = chiffre1b
                        Else
                            b3.chiffre5.Text = chiffre1b
                            b3.chiffre6.Text = chiffre4h
                        End If
                        b3.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            b3.chiffre5.Text = chiffre4h
                            b3.chiffre6.Text = chiffre1b
                        Else
                            b3.chiffre5.Text = chiffre1b
                            b3.chiffre6.Text = chiffre4h
                        End If
                        b3.signe3.Text = ":"
                    End If

                End If

                If trd3 = 0 Then
                    b3.chiffre3.Text = "/"
                    b3.chiffre4.Text = "/"
                    b3.resultat2.Text = "/"
                    b3.resultat2.Enabled = False

                End If

                If trh3 = 0 Then
                    b3.chiffre5.Text = "/"
                    b3.chiffre6.Text = "/"
                    b3.resultat3.Text = "/"
                    b3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    b3.total.Text = "/"
                    b3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    b3.m1.Text = nombrechiffre & " x"
                    b3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        b3.m3.Text = nombrechiffre & " x"
                        b3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        b3.m5.Text = nombrechiffre & " x"
                        b3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The counter grows by exactly one per accepted drop, whichever of the three placements
        ' succeeded.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            ' compteur shows the running total after the increment.
            compteur.Text = compteurtriangle
        End If

        ' When no placement happened and no rejection exited earlier, the tile returns to
        ' triangle50_2's position while keeping its enabled state, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle50_1.Top = triangle50_2.Top
            triangle50_1.Left = triangle50_2.Left
        End If

    End Sub


End Class
