' Handles the release of the draggable piece triangle20_1 on Panel1. A right-button release swaps
' it for its companion picture triangle20_2; any other release tries to snap it beside or above a
' piece that is already placed. Placed pieces are found by rebuilding control names of the form
' "triangleA_B" and scanning Panel1.Controls. Each touching edge is accepted only when
' couleur_triangle, called after the shared field couleur1 is set, leaves an allowed code in
' couleur. Accepted edges have their numbers read through chiffrage and paired with this piece's
' own edge numbers on a new calculseul form, according to the shared operation setting. A rejected
' or overlapping drop sends the piece back to triangle20_2's position, and a successful drop
' increments compteurtriangle.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Three placement attempts run in a fixed order: the piece to the right of a placed piece
    ''' (trg1), then to its left (trg2), then above it (trg3). Each later attempt runs only when the
    ''' earlier ones found no anchor. Within an attempt the code snaps to the anchor, checks the
    ''' exact neighbours on the other sides, rejects an overlap, and only then builds the calculseul
    ''' form. A drop that fails any of these checks leaves the method early, so it never opens a
    ''' form or changes the counter.
    ''' </summary>
    Private Sub triangle20_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle20_1.MouseUpEvent
        ' Button value 2 is the right mouse button. The piece is hidden and triangle20_2 is shown
        ' in its place and brought above the other controls. Nothing else runs, so a right-click
        ' never snaps or counts anything.
        If e.button = 2 Then
            triangle20_1.Visible = False
            triangle20_2.Visible = True
            triangle20_2.BringToFront()
            Exit Sub
        End If

        ' A left-button release clears the drag state held in _mouseDown. A release with any other
        ' button except the right one still falls through to the snapping logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine shared flags are cleared on every release because the blocks below read them
        ' to decide what to do. Each trg flag marks a matched anchor for its attempt, and the trd
        ' and trh flags mark the extra neighbours found after that anchor.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own edge numbers: 1 on the side facing a left neighbour (g), 7 on
        ' the side facing a right neighbour (d), and 7 on the bottom side (b). They are the fixed
        ' operands paired with the neighbours' numbers on the calculseul form.
        chiffre1g = 1
        chiffre1d = 7
        chiffre1b = 7
        ' First attempt: find a placed piece that triangle20_1 was dropped just to the right of.
        ' Names are rebuilt for A from 1 to 61 and B in 2, 4, 6, so only even-suffixed controls
        ' can act as anchors. That makes 183 names, each checked against every control on Panel1.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Controls are matched by name, so a rebuilt name with no control behind it adds
                ' nothing. If several anchors qualify, the loop keeps going and the last one
                ' processed decides the snap position and chiffre2d.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is a piece that has already been snapped in place.
                        ' The Top test skips any piece whose top is within one triangle1_1 height
                        ' above socle1's top, or lower than that.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' "triangle20_2" gives the key "coul20_2d". The "d" suffix selects the
                            ' anchor's right edge, the one that touches a piece dropped to its
                            ' right. couleur1 is set before each couleur_triangle call, and
                            ' couleur is tested after it.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' A drop is accepted within 10 pixels, in both directions, of the spot
                            ' 30 pixels to the right of the anchor at the same top. For example,
                            ' an anchor at Left 100, Top 200 and a drop at Left 135, Top 195 give
                            ' differences of 5 and -5. That matches and snaps the piece to Left
                            ' 130, Top 200.
                            If triangle20_1.Top - ctrl.Top <= 10 And triangle20_1.Top - ctrl.Top >= -10 And triangle20_1.Left - (ctrl.Left + 30) <= 10 And triangle20_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 2 and 4 allow a neighbour on this edge. Any
                                ' other code rejects the drop on the spot.
                                If couleur = 2 Or couleur = 4 Then
                                    ' The same key is passed through chiffre, and chiffred is
                                    ' copied into chiffre2d right after chiffrage returns, before
                                    ' a later call can overwrite it.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is snapped exactly onto the computed spot and
                                    ' disabled so that it counts as placed. The neighbour checks
                                    ' below compare exact coordinates and depend on this snap.
                                    triangle20_1.Top = ctrl.Top
                                    triangle20_1.Left = ctrl.Left + 30
                                    triangle20_1.Enabled = False
                                    ' trg1 gates the two neighbour checks, blocks the second and
                                    ' third attempts, and decides whether the form opens and the
                                    ' counter moves.
                                    trg1 = 1
                                Else
                                    ' On a rejected anchor edge the piece moves back to where
                                    ' triangle20_2 sits, and the method ends without touching the
                                    ' counter.
                                    triangle20_1.Top = triangle20_2.Top
                                    triangle20_1.Left = triangle20_2.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Right-hand neighbour check, run only once an anchor has been found. Because the piece is
        ' now snapped, exact equality is enough: a placed even-suffixed piece exactly 30 pixels to
        ' the right at the same top must show colour 3 or 4 on its left (g) edge.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The "g" suffix selects the neighbour's left edge, the one that
                                ' faces this piece.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle20_1.Left + 30 = ctrl2.Left And triangle20_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        ' The neighbour's number comes back through chiffreg and
                                        ' is kept as chiffre3g, to be paired later with chiffre1d.
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch undoes the placement: the piece returns to
                                        ' triangle20_2's position and is enabled again, so the
                                        ' scans no longer treat it as placed.
                                        triangle20_1.Top = triangle20_2.Top
                                        triangle20_1.Left = triangle20_2.Left
                                        triangle20_1.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Check for a neighbour below: a placed piece exactly 53 pixels lower at the same left
        ' must show colour 1 or 4 on its up-facing (h) edge. Its number becomes chiffre4h, which
        ' is paired with chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                ' For example, a piece snapped at Top 147 looks for a neighbour at
                                ' Top 200 with exactly the same Left.
                                If triangle20_1.Top + 53 = ctrl3.Top And triangle20_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        ' As with the side neighbour, a bad colour undoes the snap
                                        ' and re-enables the piece before leaving.
                                        triangle20_1.Top = triangle20_2.Top
                                        triangle20_1.Left = triangle20_2.Left
                                        triangle20_1.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard: if a placed odd-suffixed piece (suffix 1, 3 or 5) sits at exactly the
        ' same spot, the drop is undone. triangle20_1 itself is in this scan and is disabled after
        ' snapping, so the name test is what stops it from matching its own position.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle20_1.Top = ctrl4.Top And triangle20_1.Left = ctrl4.Left And ctrl4.Name <> "triangle20_1" Then
                                triangle20_1.Enabled = True
                                triangle20_1.Top = triangle20_2.Top
                                triangle20_1.Left = triangle20_2.Left
                                triangle20_1.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The exercise form is built only when an anchor was found. Each row pairs a neighbour's
        ' number with this piece's number on the touching side: row 1 pairs chiffre2d with
        ' chiffre1g, row 2 pairs chiffre3g with chiffre1d, and row 3 pairs chiffre4h with
        ' chiffre1b.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()

            ' operation picks the sign shown: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives
            ' ":". Any other value leaves row 1's operands and sign as the form already has them.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" the greater value goes first. For example, chiffre2d 3 and chiffre1g 1
                ' show as 3 - 1. When the values are equal, the else branch puts chiffre1g first,
                ' which reads the same.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator, and Int(2 * Rnd() + 1) yields 1 or 2 with even
                ' odds, so the order of the factors is a coin toss. For example, Rnd 0.7 gives
                ' Int(2.4) = 2, which puts chiffre1g first.
                Randomize()
                mul = CInt(Int(2 * Rnd() + 1))
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' ":" also puts the larger value first, as subtraction does.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour check succeeded, using the same
            ' per-operation ordering rules as row 1.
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
                    ' A fresh coin toss is made here, so each row's factor order is chosen
                    ' independently.
                    mul = CInt(Int(2 * Rnd() + 1))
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

            ' Row 3 is filled only when a neighbour below was found, using the neighbour's number
            ' chiffre4h against this piece's bottom number.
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
                    mul = CInt(Int(2 * Rnd() + 1))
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

            ' A missing neighbour turns its row into "/" placeholders and disables that row's
            ' result box.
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

            ' total is disabled only when row 1 is the only row that was filled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of each filled row get nombrechiffre
            ' followed by " x". Row 1 always gets them, and the labels of rows without a neighbour
            ' are left untouched.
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
        ' Second attempt, run only when no anchor on the left was found: the piece was dropped
        ' just to the left of a placed piece. The structure mirrors the first attempt, using the
        ' anchor's left (g) edge with colours 3 or 4 and a snap spot 30 pixels to its left. gauche
        ' is set to 1 only in this attempt.
        If trg1 = 0 Then


            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' For example, an anchor at Left 100 and a drop at Left 68 give 68
                                ' - 70 = -2, which is within range, so the piece snaps to Left 70.
                                If triangle20_1.Top - ctrl.Top <= 10 And triangle20_1.Top - ctrl.Top >= -10 And triangle20_1.Left - (ctrl.Left - 30) <= 10 And triangle20_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle20_1.Top = ctrl.Top
                                        triangle20_1.Left = ctrl.Left - 30
                                        triangle20_1.Enabled = False
                                        trg2 = 1
                                        ' trg2 plays the same gating role for this attempt that
                                        ' trg1 played for the first, and it also prevents the
                                        ' third attempt.
                                        gauche = 1
                                    Else
                                        triangle20_1.Top = triangle20_2.Top
                                        triangle20_1.Left = triangle20_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left neighbour check: a placed piece exactly 30 pixels further left at the same top
            ' must show colour 2 or 4 on its right edge. Its number becomes chiffre3d, paired with
            ' chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle20_1.Left - 30 = ctrl2.Left And triangle20_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A mismatch restores the piece to triangle20_2's
                                            ' position and re-enables it before leaving.
                                            triangle20_1.Top = triangle20_2.Top
                                            triangle20_1.Left = triangle20_2.Left
                                            triangle20_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The neighbour below is checked exactly as in the first attempt and writes the same
            ' shared chiffre4h field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle20_1.Top + 53 = ctrl3.Top And triangle20_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle20_1.Top = triangle20_2.Top
                                            triangle20_1.Left = triangle20_2.Left
                                            triangle20_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap guard as in the first attempt. It runs before the form is built, so
            ' an overlap never opens a form.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle20_1.Top = ctrl4.Top And triangle20_1.Left = ctrl4.Left And ctrl4.Name <> "triangle20_1" Then
                                    triangle20_1.Enabled = True
                                    triangle20_1.Top = triangle20_2.Top
                                    triangle20_1.Left = triangle20_2.Left
                                    triangle20_1.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the left-side drop: row 1 pairs chiffre2g with chiffre1d, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4h with chiffre1b. The ordering
            ' rules per operation are the same as before.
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
                    ' Coin toss between the two factor orders, as in the first attempt.
                    mul = CInt(Int(2 * Rnd() + 1))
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

                ' Row 2 here uses the left neighbour's number against this piece's left-side
                ' number.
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
                        mul = CInt(Int(2 * Rnd() + 1))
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
                        mul = CInt(Int(2 * Rnd() + 1))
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

                ' Rows with no neighbour get "/" placeholders and disabled result boxes, as in the
                ' first form.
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


                ' The m labels are prefixed with nombrechiffre only for the rows actually filled.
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

        ' Third attempt, run only when neither side attempt matched: the piece is dropped on top
        ' of a placed piece whose up-facing (h) edge must have colour 1 or 4. The tolerance test
        ' works out to Top within 10 of ctrl.Top - 53. For example, an anchor at Top 200 and a
        ' drop at Top 150 give 150 - 200 + 53 = 3, so the piece snaps to Top 147.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                If triangle20_1.Top - ctrl.Top + 53 <= 10 And triangle20_1.Top - ctrl.Top + 53 >= -10 And triangle20_1.Left - ctrl.Left <= 10 And triangle20_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The piece snaps exactly one row height (53) above the
                                        ' anchor, with the same Left.
                                        triangle20_1.Top = ctrl.Top - 53
                                        triangle20_1.Left = ctrl.Left
                                        triangle20_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle20_1.Top = triangle20_2.Top
                                        triangle20_1.Left = triangle20_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left neighbour check: a piece at Left - 30 with colour 2 or 4 on its right edge
            ' gives chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle20_1.Left - 30 = ctrl2.Left And triangle20_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle20_1.Top = triangle20_2.Top
                                            triangle20_1.Left = triangle20_2.Left
                                            triangle20_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Right neighbour check: a piece at Left + 30 with colour 3 or 4 on its left edge
            ' stores chiffre3g and sets the same trd3 flag as the left neighbour.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle20_1.Left + 30 = ctrl3.Left And triangle20_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle20_1.Top = triangle20_2.Top
                                            triangle20_1.Left = triangle20_2.Left
                                            triangle20_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap guard again: an exact overlap with another placed odd-suffixed piece
            ' undoes the drop.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle20_1.Top = ctrl4.Top And triangle20_1.Left = ctrl4.Left And ctrl4.Name <> "triangle20_1" Then
                                    triangle20_1.Enabled = True
                                    triangle20_1.Top = triangle20_2.Top
                                    triangle20_1.Left = triangle20_2.Left
                                    triangle20_1.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for a drop onto a piece: row 1 pairs the anchor's up-facing number chiffre2h
            ' with this piece's bottom number chiffre1b, and row 2 pairs chiffre3d with chiffre1g.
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
                    ' Coin toss for the factor order, as in the other forms.
                    mul = CInt(Int(2 * Rnd() + 1))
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

                ' Row 2 is filled only when trd3 was set by one of the side neighbour checks.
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
                        mul = CInt(Int(2 * Rnd() + 1))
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
                        mul = CInt(Int(2 * Rnd() + 1))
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

                ' Rows with no neighbour become "/" placeholders and their result boxes are
                ' disabled.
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

                ' total is disabled when row 1 stands alone.
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If


                ' nombrechiffre prefixes are applied to row 1 and to any other filled row.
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

        ' Any successful attempt counts one placed piece: compteurtriangle goes up by one and is
        ' shown in compteur. The three attempts exclude each other, so a single release adds at
        ' most one.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

        ' A drop that matched no anchor sends the piece back to triangle20_2's position. It stays
        ' enabled, because nothing in this call disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle20_1.Top = triangle20_2.Top
            triangle20_1.Left = triangle20_2.Left
        End If

    End Sub

End Class
