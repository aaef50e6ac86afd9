' Handles a mouse-button release on the triangle picture triangle48_5. A right release swaps it
' for triangle48_6. Any other release tries to attach it beside a tile already fixed in Panel1.
' Three placement attempts run in order, each only when the earlier ones found no anchor: the tile
' to the right of an anchor, to its left, then above it, each with a ±10 pixel snap and a colour
' test. After a snap, exact-position checks look for more fixed neighbours and reject a drop onto
' an occupied spot, then a new calculseul form shows one calculation row per touching edge.
' Helpers are fed through shared fields (couleur1 before couleur_triangle, chiffre before
' chiffrage), so each call must follow the assignment of its input field and its output must be
' copied before the next call overwrites it.
Imports System.Media
Imports System.Drawing.Drawing2D

Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every release over triangle48_5. The code treats e.button 2 as the right button and
    ''' 1 as the left. Any other value skips both branches and still goes through the full placement
    ''' logic.
    ''' </summary>
    Private Sub triangle48_5_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle48_5.MouseUpEvent

        ' A right-button release hides this tile and shows triangle48_6 in its place. Processing
        ' then stops instead of carrying on with this tile's current position.
        If e.button = 2 Then

            triangle48_5.Visible = False
            triangle48_6.Visible = True
            ' Bringing triangle48_6 to the front keeps it drawn above any tile that overlaps it in
            ' Panel1.
            triangle48_6.BringToFront()
            Exit Sub
        End If


        If e.button = 1 Then
            ' Only a left release clears _mouseDown. A release of any button other than 2 still
            ' runs the placement checks below.
            _mouseDown = False
        End If


        ' Nine flags record what this drop found, and each is reset so nothing carries over from
        ' an earlier drop. trg1, trg2 and trg3 mark which placement attempt snapped to an anchor.
        ' The d and h flags with the same digit mark extra neighbours found for that attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' These are this tile's own edge numbers. chiffre1g is always paired with a neighbour's
        ' "d" number, chiffre1d with a "g" number and chiffre1b with an "h" number when the
        ' calculation rows are built.
        chiffre1g = 7
        chiffre1d = 4
        chiffre1b = 2


        ' The anchor scan tries every name triangle1_2 … triangle61_6 with an even suffix, which
        ' is 61 × 3 = 183 names. Each name is matched by walking the whole Panel1.Controls
        ' collection, so the cost grows with both the name range and the control count.
        For a = 1 To 61

            For b = 2 To 6 Step 2

                ' For example, a = 12 and b = 4 give "triangle12_4".
                triangle = ("triangle" & a & "_" & b)

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' Only disabled tiles count as fixed anchors, and only if their Top is
                        ' above socle1.Top minus one tile height (triangle1_1.Height).
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' "triangle" is 8 characters, so Mid from position 9 keeps the suffix.
                            ' "triangle12_4" gives "12_4", so couleur1 becomes "coul12_4d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur is tested right after this call, so couleur1 must already
                            ' hold the name of the edge being checked.
                            couleur_triangle()

                            ' The drop counts if the tile lies within 10 px in both directions of
                            ' the spot 30 px right of the anchor. Example: anchor at Left 200, Top
                            ' 100, tile dropped at Left 236, Top 95. Then 236 − 230 = 6 and 95 −
                            ' 100 = −5, so it snaps to Left 230, Top 100.
                            If (triangle48_5.Top - ctrl.Top <= 10) And (triangle48_5.Top - ctrl.Top >= -10) And (triangle48_5.Left - (ctrl.Left + 30) <= 10) And (triangle48_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' A "d" edge accepts only colours 3 or 4. Any other colour sends
                                ' the tile back and ends the handler.
                                If couleur = 3 Or couleur = 4 Then

                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    ' chiffrage reads chiffre. Its chiffred result is copied into
                                    ' chiffre2d at once, because later chiffrage calls in this
                                    ' handler reuse the same output fields.
                                    chiffrage()

                                    chiffre2d = chiffred
                                    ' The tile snaps to the exact anchor offset. The later
                                    ' neighbour tests use exact equality, so they depend on these
                                    ' snapped coordinates. Disabling the tile marks it fixed in
                                    ' the same way these scans recognise fixed tiles.
                                    triangle48_5.Top = ctrl.Top
                                    triangle48_5.Left = ctrl.Left + 30
                                    triangle48_5.Enabled = False
                                    ' The scan does not stop here. A later anchor that is also
                                    ' within range repeats the snap and overwrites chiffre2d.
                                    trg1 = 1
                                Else

                                    ' On a colour mismatch the tile returns to triangle48_2's
                                    ' current position, and no form or counter update follows.
                                    triangle48_5.Top = triangle48_2.Top
                                    triangle48_5.Left = triangle48_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next

        Next


        ' The neighbour searches run only after a snap, because they compare exact pixel offsets
        ' from the snapped position.
        If (trg1 = 1) Then


            For c = 1 To 61

                For d = 2 To 6 Step 2

                    triangle2 = ("triangle" & c & "_" & d)


                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then


                            If ctrl2.Enabled = False Then

                                ' A neighbour on this side touches the tile with its "g" edge, so
                                ' that edge's colour is looked up.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()

                                ' The neighbour must sit exactly 30 px to the right at the same
                                ' Top, with no tolerance.
                                If triangle48_5.Left + 30 = ctrl2.Left And triangle48_5.Top = ctrl2.Top Then

                                    ' A "g" edge accepts only colours 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()

                                        ' chiffre3g is later paired with this tile's chiffre1d in
                                        ' the second calculation row.
                                        chiffre3g = chiffreg

                                        trd1 = 1


                                    Else


                                        ' On rejection the tile goes back and is re-enabled,
                                        ' because the snap above had disabled it. Leaving here
                                        ' also skips the form and the counter.
                                        triangle48_5.Top = triangle48_2.Top
                                        triangle48_5.Left = triangle48_2.Left
                                        triangle48_5.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next

            Next
        End If


        ' The last neighbour search looks directly below the tile.
        If (trg1 = 1) Then


            For f = 1 To 61

                For g = 2 To 6 Step 2

                    triangle3 = ("triangle" & f & "_" & g)

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then


                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()

                                ' The tile below must have a Top exactly 53 px larger and the same
                                ' Left. Example: a tile snapped at Top 100 matches a fixed tile at
                                ' Top 153.
                                If triangle48_5.Top + 53 = ctrl3.Top And triangle48_5.Left = ctrl3.Left Then

                                    ' For the "h" edge, any colour from 1 to 4 is accepted, and
                                    ' only other values reject.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                        chiffrage()

                                        ' chiffre4h feeds the third calculation row, paired with
                                        ' chiffre1b.
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else

                                        triangle48_5.Top = triangle48_2.Top
                                        triangle48_5.Left = triangle48_2.Left
                                        triangle48_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next
        End If


        ' The overlap scan checks the odd-suffixed names (_1, _3, _5), the same suffix group as
        ' triangle48_5. If one of them is fixed at the identical spot, the drop is refused.
        For h = 1 To 61

            For i = 1 To 5 Step 2

                triangle4 = ("triangle" & h & "_" & i)


                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then


                        If ctrl4.Enabled = False Then

                            ' Matching triangle48_5 by name excludes the tile itself, which has
                            ' just been disabled at this very position.
                            If triangle48_5.Top = ctrl4.Top And triangle48_5.Left = ctrl4.Left And ctrl4.Name <> "triangle48_5" Then

                                ' A refused overlap re-enables the tile and puts it back at
                                ' triangle48_2's position before leaving, so no form is shown and
                                ' the counter stays unchanged.
                                triangle48_5.Enabled = True
                                triangle48_5.Top = triangle48_2.Top
                                triangle48_5.Left = triangle48_2.Left
                                triangle48_5.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next

        Next

        ' A new calculseul form is created and shown for each successful right-of-anchor drop, and
        ' its boxes are filled after Show.
        If (trg1 = 1) Then

            Dim a1 As New calculseul
            a1.Show()


            ' For addition (operation 1), the anchor's number always goes first and this tile's
            ' chiffre1g second.
            If operation = 1 Then
                a1.chiffre1.Text = chiffre2d
                a1.chiffre2.Text = chiffre1g
                a1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction, whichever of the two compares greater goes in the first box.
                ' For example, chiffre2d 3 and chiffre1g 7 give 7 − 3.
                If chiffre2d > chiffre1g Then
                    a1.chiffre1.Text = chiffre2d
                    a1.chiffre2.Text = chiffre1g
                Else
                    a1.chiffre1.Text = chiffre1g
                    a1.chiffre2.Text = chiffre2d
                End If
                a1.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Randomize reseeds Rnd. Rnd is in [0, 1), so Int(2·Rnd + 1) is always 1 or 2. For
                ' example, Rnd 0.73 gives Int(2.46) = 2, which puts this tile's number first.
                Randomize()

                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then

                    a1.chiffre1.Text = chiffre2d
                    a1.chiffre2.Text = chiffre1g

                Else

                    a1.chiffre1.Text = chiffre1g
                    a1.chiffre2.Text = chiffre2d

                End If

                a1.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' For division, the larger number is also put first, the same way as for
                ' subtraction.
                If chiffre2d > chiffre1g Then
                    a1.chiffre1.Text = chiffre2d
                    a1.chiffre2.Text = chiffre1g
                Else
                    a1.chiffre1.Text = chiffre1g
                    a1.chiffre2.Text = chiffre2d
                End If

                a1.signe1.Text = ":"
            End If

            ' The second row is filled only when a neighbour was found 30 px to the right.
            If trd1 = 1 Then


                If operation = 1 Then
                    a1.chiffre3.Text = chiffre3g
                    a1.chiffre4.Text = chiffre1d
                    a1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' The ordering rules match the first row, with chiffre3g and chiffre1d as the
                    ' pair.
                    If chiffre3g > chiffre1d Then
                        a1.chiffre3.Text = chiffre3g
                        a1.chiffre4.Text = chiffre1d
                    Else
                        a1.chiffre3.Text = chiffre1d
                        a1.chiffre4.Text = chiffre3g
                    End If
                    a1.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()

                    ' Each multiplication row draws its own order, so rows of one form may differ.
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        a1.chiffre3.Text = chiffre3g
                        a1.chiffre4.Text = chiffre1d
                    Else
                        a1.chiffre3.Text = chiffre1d
                        a1.chiffre4.Text = chiffre3g
                    End If

                    a1.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        a1.chiffre3.Text = chiffre3g
                        a1.chiffre4.Text = chiffre1d
                    Else
                        a1.chiffre3.Text = chiffre1d
                        a1.chiffre4.Text = chiffre3g
                    End If

                    a1.signe2.Text = ":"
                End If
            End If

            ' The third row uses the neighbour below: its chiffre4h against this tile's chiffre1b.
            If trh1 = 1 Then

                If operation = 1 Then
                    a1.chiffre5.Text = chiffre4h
                    a1.chiffre6.Text = chiffre1b
                    a1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    ' For subtraction, the greater of chiffre4h and chiffre1b goes first.
                    If chiffre4h > chiffre1b Then
                        a1.chiffre5.Text = chiffre4h
                        a1.chiffre6.Text = chiffre1b
                    Else
                        a1.chiffre5.Text = chiffre1b
                        a1.chiffre6.Text = chiffre4h
                    End If
                    a1.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then

                        a1.chiffre5.Text = chiffre4h
                        a1.chiffre6.Text = chiffre1b
                    Else

                        a1.chiffre5.Text = chiffre1b
                        a1.chiffre6.Text = chiffre4h
                    End If

                    a1.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then

                        a1.chiffre5.Text = chiffre4h
                        a1.chiffre6.Text = chiffre1b
                    Else
                        a1.chiffre5.Text = chiffre1b
                        a1.chiffre6.Text = chiffre4h
                    End If

                    a1.signe3.Text = ":"
                End If
            End If

            ' A missing neighbour shows "/" in its row, and its result box is disabled so it
            ' cannot be filled.
            If trd1 = 0 Then
                a1.chiffre3.Text = "/"
                a1.chiffre4.Text = "/"
                a1.resultat2.Text = "/"
                a1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                a1.chiffre5.Text = "/"
                a1.chiffre6.Text = "/"
                a1.resultat3.Text = "/"
                a1.resultat3.Enabled = False
            End If

            ' The total box is disabled only when both extra rows are missing, so the first row
            ' alone needs no total.
            If trd1 = 0 And trh1 = 0 Then
                a1.total.Text = "/"
                a1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each present row's number labels get the prefix
            ' nombrechiffre followed by " x". Row one is always present in a shown form.
            If chiffremultiple = 1 Then

                a1.m1.Text = nombrechiffre & " x"
                a1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    a1.m3.Text = nombrechiffre & " x"
                    a1.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    a1.m5.Text = nombrechiffre & " x"
                    a1.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If




        ' The second attempt runs only if nothing anchored the tile on the right. It tries to
        ' place the tile 30 px to the left of a fixed tile instead.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = ("triangle" & a & "_" & b)

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' Here the anchor touches the tile with its "g" edge, so that
                                ' colour is fetched.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"

                                couleur_triangle()

                                ' Example: anchor at Left 200 gives a target Left of 170. A drop
                                ' at Left 165 gives −5, which is within ±10, so it snaps to 170.
                                If (triangle48_5.Top - ctrl.Top <= 10) And (triangle48_5.Top - ctrl.Top >= -10) And (triangle48_5.Left - (ctrl.Left - 30) <= 10) And (triangle48_5.Left - (ctrl.Left - 30) >= -10) Then
                                    ' The anchor's "g" edge accepts colours 1 or 4, as in the
                                    ' first attempt's neighbour test.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()

                                        ' chiffre2g is later paired with this tile's chiffre1d in
                                        ' the first row of the form.
                                        chiffre2g = chiffreg
                                        triangle48_5.Top = ctrl.Top
                                        triangle48_5.Left = ctrl.Left - 30
                                        triangle48_5.Enabled = False
                                        ' gauche is set to 1 only in this branch and is not
                                        ' cleared anywhere in this handler.
                                        trg2 = 1
                                        gauche = 1
                                    Else

                                        triangle48_5.Top = triangle48_2.Top
                                        triangle48_5.Left = triangle48_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The extra side neighbour for this placement sits exactly 30 px to the left at the
            ' same Top and is read through its "d" edge.
            If trg2 = 1 Then


                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = ("triangle" & c & "_" & d)


                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle48_5.Left - 30 = ctrl2.Left And triangle48_5.Top = ctrl2.Top Then

                                        ' A "d" edge again accepts only colours 3 or 4.
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            ' chiffre3d is paired with chiffre1g in the second row
                                            ' of this form.
                                            chiffre3d = chiffred

                                            trd2 = 1


                                        Else


                                            ' A rejected neighbour restores the tile's position
                                            ' and re-enables it before leaving.
                                            triangle48_5.Top = triangle48_2.Top
                                            triangle48_5.Left = triangle48_2.Left
                                            triangle48_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If

            ' The tile below is checked with the same exact 53 px offset and the same 1–4 colour
            ' rule as in the first attempt.
            If (trg2 = 1) Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = ("triangle" & f & "_" & g)


                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                    couleur_triangle()

                                    If triangle48_5.Top + 53 = ctrl3.Top And triangle48_5.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                            chiffrage()

                                            chiffre4h = chiffreh

                                            trh2 = 1

                                        Else

                                            triangle48_5.Top = triangle48_2.Top
                                            triangle48_5.Left = triangle48_2.Left
                                            triangle48_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If

            ' This overlap test is the same as the one after the first attempt. It runs whether or
            ' not trg2 is set, and it only matches once the tile has been disabled at a fixed
            ' position.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = ("triangle" & h & "_" & i)


                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = False Then

                                If triangle48_5.Top = ctrl4.Top And triangle48_5.Left = ctrl4.Left And ctrl4.Name <> "triangle48_5" Then

                                    triangle48_5.Enabled = True
                                    triangle48_5.Top = triangle48_2.Top
                                    triangle48_5.Left = triangle48_2.Left
                                    triangle48_5.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The form for a left-of-anchor placement is built. Row one pairs the anchor's
            ' chiffre2g with this tile's chiffre1d.
            If (trg2 = 1) Then

                Dim a2 As New calculseul
                a2.Show()

                If operation = 1 Then

                    a2.chiffre1.Text = chiffre2g
                    a2.chiffre2.Text = chiffre1d
                    a2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' For subtraction, the greater of chiffre2g and chiffre1d goes first.
                    If chiffre2g > chiffre1d Then
                        a2.chiffre1.Text = chiffre2g
                        a2.chiffre2.Text = chiffre1d
                    Else
                        a2.chiffre1.Text = chiffre1d
                        a2.chiffre2.Text = chiffre2g
                    End If

                    a2.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then

                        a2.chiffre1.Text = chiffre2g
                        a2.chiffre2.Text = chiffre1d

                    Else

                        a2.chiffre1.Text = chiffre1d
                        a2.chiffre2.Text = chiffre2g

                    End If

                    a2.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        a2.chiffre1.Text = chiffre2g
                        a2.chiffre2.Text = chiffre1d
                    Else
                        a2.chiffre1.Text = chiffre1d
                        a2.chiffre2.Text = chiffre2g
                    End If
                    a2.signe1.Text = ":"
                End If


                ' Row two pairs the left neighbour's chiffre3d with this tile's chiffre1g, under
                ' the same per-operation ordering rules.
                If trd2 = 1 Then

                    If operation = 1 Then

                        a2.chiffre3.Text = chiffre3d
                        a2.chiffre4.Text = chiffre1g
                        a2.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            a2.chiffre3.Text = chiffre3d
                            a2.chiffre4.Text = chiffre1g
                        Else
                            a2.chiffre3.Text = chiffre1g
                            a2.chiffre4.Text = chiffre3d
                        End If

                        a2.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            a2.chiffre3.Text = chiffre3d
                            a2.chiffre4.Text = chiffre1g

                        Else

                            a2.chiffre3.Text = chiffre1g
                            a2.chiffre4.Text = chiffre3d

                        End If
                        a2.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            a2.chiffre3.Text = chiffre3d
                            a2.chiffre4.Text = chiffre1g
                        Else
                            a2.chiffre3.Text = chiffre1g
                            a2.chiffre4.Text = chiffre3d
                        End If

                        a2.signe2.Text = ":"
                    End If
                End If

                ' Row three pairs the tile below (chiffre4h) with chiffre1b.
                If trh2 = 1 Then

                    If operation = 1 Then

                        a2.chiffre5.Text = chiffre4h
                        a2.chiffre6.Text = chiffre1b
                        a2.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            a2.chiffre5.Text = chiffre4h
                            a2.chiffre6.Text = chiffre1b
                        Else
                            a2.chiffre5.Text = chiffre1b
                            a2.chiffre6.Text = chiffre4h
                        End If

                        a2.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            a2.chiffre5.Text = chiffre4h
                            a2.chiffre6.Text = chiffre1b

                        Else

                            a2.chiffre5.Text = chiffre1b
                            a2.chiffre6.Text = chiffre4h

                        End If
                        a2.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            a2.chiffre5.Text = chiffre4h
                            a2.chiffre6.Text = chiffre1b
                        Else
                            a2.chiffre5.Text = chiffre1b
                            a2.chiffre6.Text = chiffre4h
                        End If
                        a2.signe3.Text = ":"
                    End If
                End If

                ' As in the first form, missing rows show "/" and their result boxes are disabled.
                ' The total is disabled only if both extra rows are missing.
                If trd2 = 0 Then
                    a2.chiffre3.Text = "/"
                    a2.chiffre4.Text = "/"
                    a2.resultat2.Text = "/"
                    a2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    a2.chiffre5.Text = "/"
                    a2.chiffre6.Text = "/"
                    a2.resultat3.Text = "/"
                    a2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    a2.total.Text = "/"
                    a2.total.Enabled = False
                End If


                ' The multiple labels for rows two and three are only written when those
                ' neighbours exist.
                If chiffremultiple = 1 Then

                    a2.m1.Text = nombrechiffre & " x"
                    a2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        a2.m3.Text = nombrechiffre & " x"
                        a2.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        a2.m5.Text = nombrechiffre & " x"
                        a2.m6.Text = nombrechiffre & " x"
                    End If

                End If


            End If

        End If


        ' The third attempt runs only if neither side attempt found an anchor. It places the tile
        ' directly above a fixed tile.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = ("triangle" & a & "_" & b)

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' The anchor below touches this tile with its "h" edge.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"

                                couleur_triangle()

                                ' The target Top is the anchor's Top minus 53 at the same Left.
                                ' Example: anchor Top 300 gives a target of 247. A tile at Top 250
                                ' gives 250 − 300 + 53 = 3, which is within ±10, so it snaps to
                                ' 247.
                                If (triangle48_5.Top - ctrl.Top + 53 <= 10) And (triangle48_5.Top - ctrl.Top + 53 >= -10) And (triangle48_5.Left - ctrl.Left <= 10) And (triangle48_5.Left - ctrl.Left >= -10) Then
                                    ' For this edge, any colour from 1 to 4 is accepted.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        chiffrage()

                                        chiffre2h = chiffreh
                                        ' The tile snaps to sit 53 px above the anchor with the
                                        ' same Left and is fixed by disabling it.
                                        triangle48_5.Top = ctrl.Top - 53
                                        triangle48_5.Left = ctrl.Left
                                        triangle48_5.Enabled = False
                                        trg3 = 1
                                    Else

                                        triangle48_5.Top = triangle48_2.Top
                                        triangle48_5.Left = triangle48_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next


            ' With the tile above its anchor, a fixed tile exactly 30 px to the left is read
            ' through its "d" edge and must have colour 3 or 4.
            If (trg3 = 1) Then


                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = ("triangle" & c & "_" & d)

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then


                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle48_5.Left - 30 = ctrl2.Left And triangle48_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()

                                            ' chiffre3d fills the second row of this form, paired
                                            ' with chiffre1g.
                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else

                                            triangle48_5.Top = triangle48_2.Top
                                            triangle48_5.Left = triangle48_2.Left
                                            triangle48_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next

            End If


            ' The search then looks exactly 30 px to the right at the same Top, testing that
            ' tile's "g" colour against 1 or 4.
            If (trg3 = 1) Then


                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = ("triangle" & f & "_" & g)

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    If triangle48_5.Left + 30 = ctrl3.Left And triangle48_5.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                            chiffrage()

                                            chiffre3g = chiffreg

                                            trd3 = 1

                                        Else

                                            triangle48_5.Top = triangle48_2.Top
                                            triangle48_5.Left = triangle48_2.Left
                                            triangle48_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next

            End If

            ' The overlap test runs again for the third attempt. It refuses the drop if a fixed
            ' odd-suffixed tile other than this one occupies the same spot.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = ("triangle" & h & "_" & i)


                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle48_5.Top = ctrl4.Top And triangle48_5.Left = ctrl4.Left And ctrl4.Name <> "triangle48_5" Then

                                    triangle48_5.Enabled = True
                                    triangle48_5.Top = triangle48_2.Top
                                    triangle48_5.Left = triangle48_2.Left
                                    triangle48_5.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next

                Next

            Next

            ' The form for the above-anchor placement is built. Row one pairs the anchor's
            ' chiffre2h with this tile's chiffre1b.
            If (trg3 = 1) Then

                Dim a3 As New calculseul
                a3.Show()

                If operation = 1 Then
                    a3.chiffre1.Text = chiffre2h
                    a3.chiffre2.Text = chiffre1b
                    a3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' For subtraction, the greater of chiffre2h and chiffre1b goes first.
                    If chiffre2h > chiffre1b Then
                        a3.chiffre1.Text = chiffre2h
                        a3.chiffre2.Text = chiffre1b
                    Else
                        a3.chiffre1.Text = chiffre1b
                        a3.chiffre2.Text = chiffre2h
                    End If
                    a3.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then

                        a3.chiffre1.Text = chiffre2h
                        a3.chiffre2.Text = chiffre1b

                    Else

                        a3.chiffre1.Text = chiffre1b
                        a3.chiffre2.Text = chiffre2h

                    End If

                    a3.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        a3.chiffre1.Text = chiffre2h
                        a3.chiffre2.Text = chiffre1b
                    Else
                        a3.chiffre1.Text = chiffre1b
                        a3.chiffre2.Text = chiffre2h
                    End If

                    a3.signe1.Text = ":"
                End If

                ' Row two is filled from chiffre3d and chiffre1g when trd3 is set.
                If trd3 = 1 Then

                    If operation = 1 Then

                        a3.chiffre3.Text = chiffre3d
                        a3.chiffre4.Text = chiffre1g
                        a3.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            a3.chiffre3.Text = chiffre3d
                            a3.chiffre4.Text = chiffre1g
                        Else
                            a3.chiffre3.Text = chiffre1g
                            a3.chiffre4.Text = chiffre3d
                        End If

                        a3.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            a3.chiffre3.Text = chiffre3d
                            a3.chiffre4.Text = chiffre1g

                        Else

                            a3.chiffre3.Text = chiffre1g
                            a3.chiffre4.Text = chiffre3d

                        End If

                        a3.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            a3.chiffre3.Text = chiffre3d
                            a3.chiffre4.Text = chiffre1g
                        Else
                            a3.chiffre3.Text = chiffre1g
                            a3.chiffre4.Text = chiffre3d
                        End If

                        a3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then

                    If operation = 1 Then

                        a3.chiffre5.Text = chiffre4h
                        a3.chiffre6.Text = chiffre1b
                        a3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            a3.chiffre5.Text = chiffre4h
                            a3.chiffre6.Text = chiffre1b
                        Else
                            a3.chiffre5.Text = chiffre1b
                            a3.chiffre6.Text = chiffre4h
                        End If

                        a3.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then

                            a3.chiffre5.Text = chiffre4h
                            a3.chiffre6.Text = chiffre1b

                        Else

                            a3.chiffre5.Text = chiffre1b
                            a3.chiffre6.Text = chiffre4h

                        End If

                        a3.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            a3.chiffre5.Text = chiffre4h
                            a3.chiffre6.Text = chiffre1b
                        Else
                            a3.chiffre5.Text = chiffre1b
                            a3.chiffre6.Text = chiffre4h
                        End If

                        a3.signe3.Text = ":"
                    End If
                End If

                ' Missing rows again get "/" and disabled result boxes. The total is disabled only
                ' when both are missing.
                If trd3 = 0 Then
                    a3.chiffre3.Text = "/"
                    a3.chiffre4.Text = "/"
                    a3.resultat2.Text = "/"
                    a3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    a3.chiffre5.Text = "/"
                    a3.chiffre6.Text = "/"
                    a3.resultat3.Text = "/"
                    a3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    a3.total.Text = "/"
                    a3.total.Enabled = False

                End If

                ' The multiple prefixes follow the same rule as the other two forms.
                If chiffremultiple = 1 Then

                    a3.m1.Text = nombrechiffre & " x"
                    a3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        a3.m3.Text = nombrechiffre & " x"
                        a3.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        a3.m5.Text = nombrechiffre & " x"
                        a3.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        ' The attempts are exclusive, so at most one trg flag is 1. A successful drop therefore
        ' raises compteurtriangle by exactly one, and the new count is written to compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' If no attempt found an anchor, the tile was never snapped or disabled in this call, so
        ' only its position is reset to triangle48_2's.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle48_5.Top = triangle48_2.Top
            triangle48_5.Left = triangle48_2.Left

        End If


    End Sub
End Class
