' Handles the release of the draggable piece triangle51_5 inside Panel1. A right click swaps it
' for triangle51_6; any other release tries to snap it against a piece that is already placed
' (disabled). Three placements are tried in order, and each is tried only if the earlier ones
' found no anchor: just right of an anchor, just left of it, then directly above it. After a snap,
' the code looks for placed pieces touching the other sides, checks each shared edge with
' couleur_triangle and chiffrage, and undoes the drop if an edge is refused or the spot is already
' taken. A successful snap opens a calculseul form whose rows pair this piece's edge numbers with
' the neighbours' numbers under the current operation; a drop with no anchor returns the piece to
' triangle51_2's position.
Imports AxTransPicture
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Work is passed through shared form fields rather than parameters. The trg/trd/trh flags
    ''' record which edges matched, the chiffre* fields hold edge numbers, and couleur1, couleur and
    ''' chiffre are the inputs and outputs of the helper calls. Every Exit Sub after the right-click
    ''' branch first puts the piece back at triangle51_2's position and skips the counter update at
    ''' the end.
    ''' </summary>
    Private Sub triangle51_5_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle51_5.MouseUpEvent
        ' Button value 2 is the right button. The piece is hidden and triangle51_6 is shown and
        ' raised above the other controls, so this release does no snapping at all.
        If e.button = 2 Then
            triangle51_5.Visible = False
            triangle51_6.Visible = True
            triangle51_6.BringToFront()
            Exit Sub
        End If
        ' A left release clears _mouseDown to end the drag. The snapping below runs whatever the
        ' button value was, as long as it was not 2.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are cleared on every release so an earlier drop cannot leak into this
        ' one. Suffix 1 belongs to the right-of-anchor placement, 2 to left-of-anchor and 3 to
        ' above-anchor. trg marks the anchor match (row one of the form), trd a side neighbour
        ' (row two) and trh a piece below (row three).
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own edge numbers. chiffre1g is paired with a piece on its left,
        ' chiffre1d with a piece on its right, and chiffre1b with the piece below it.
        chiffre1g = 5
        chiffre1d = 4
        chiffre1b = 1
        ' First placement: generate every name from triangle1_2 to triangle61_6 with an even
        ' suffix (2, 4, 6), and test whether this piece was dropped just to the right of any
        ' placed one.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Every generated name walks the whole of Panel1.Controls, so each release does
                ' 183 name scans (61 × 3) of the full control list. Names with no matching control
                ' are simply never found.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as placed anchors, and only those whose Top
                        ' lies above socle1.Top minus triangle1_1's height.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the leading "triangle", so triangle12_4
                            ' yields the key coul12_4d. The last letter picks the edge being read:
                            ' d for a piece's right edge, g for its left edge, h for the edge of a
                            ' piece lying below this one.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is tested straight after this call, so couleur1 must already
                            ' hold the key for the edge being checked.
                            couleur_triangle()
                            ' The snap window is ±10 pixels on both axes, around the anchor's
                            ' Left+30 and its Top. Example: an anchor at Left 100, Top 200 and
                            ' this piece dropped at Left 137, Top 205 gives offsets 7 and 5, so
                            ' the piece snaps to Left 130, Top 200.
                            If (triangle51_5.Top - ctrl.Top <= 10 And triangle51_5.Top - ctrl.Top >= -10) And (triangle51_5.Left - (ctrl.Left + 30) <= 10 And triangle51_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only couleur 3 or 4 lets the anchor's right edge join this
                                ' piece; any other value rejects the drop.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage receives the same key through chiffre, and its
                                    ' result is read from chiffred. That value becomes the
                                    ' anchor's operand in row one.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle51_5.Top = ctrl.Top
                                    triangle51_5.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which is the same
                                    ' test every scan uses to recognise anchors and neighbours.
                                    triangle51_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A refused edge sends the piece back to triangle51_2's
                                    ' position and leaves at once, skipping the neighbour checks,
                                    ' the form and the counter.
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

        ' With the piece snapped, look for a placed piece exactly 30 pixels to its right at the
        ' same Top. The match is exact equality here, unlike the ±10 window used for the anchor.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike anchors, neighbours are not limited by socle1's level.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If (triangle51_5.Left + 30 = ctrl2.Left) And (triangle51_5.Top = ctrl2.Top) Then
                                    ' The right-hand neighbour's left edge (key ending in g)
                                    ' accepts couleur 1 or 4. Its number, read from chiffreg, goes
                                    ' into chiffre3g for row two.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' A neighbour match does not move the piece; it only
                                        ' records the number and sets the flag.
                                        trd1 = 1
                                    Else
                                        ' A refused neighbour edge undoes the snap. The piece is
                                        ' moved back and re-enabled so it can be dragged again.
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

        ' Third check: a placed piece whose Top is exactly 53 below this piece's Top, at the same
        ' Left. Any couleur from 1 to 4 accepts its h edge, and its number goes to chiffre4h for
        ' row three.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If (triangle51_5.Top + 53 = ctrl3.Top) And (triangle51_5.Left = ctrl3.Left) Then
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

        ' Overlap scan over names with an odd suffix (1, 3, 5). If a placed piece sits at exactly
        ' the same Top and Left, the spot is taken and the drop is undone. This scan runs even
        ' when no snap happened.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test excludes triangle51_5 itself, which was just disabled
                            ' and would otherwise match its own position.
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

        ' An accepted first placement opens the calculation form. Timer2 is started and valide is
        ' set to "1" before the form's fields are filled.
        If trg1 = 1 Then
            ' Each accepted drop creates a new instance, so several calculseul forms can be open
            ' at the same time.
            Dim sp1 As New calculseul
            sp1.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' Row one pairs the anchor's chiffre2d with this piece's left edge chiffre1g. Addition
            ' writes them in that order with "+".
            If operation = 1 Then
                sp1.chiffre1.Text = chiffre2d
                sp1.chiffre2.Text = chiffre1g
                sp1.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    sp1.chiffre1.Text = chiffre2d
                    sp1.chiffre2.Text = chiffre1g
                Else
                    sp1.chiffre1.Text = chiffre1g
                    sp1.chiffre2.Text = chiffre2d
                End If
                sp1.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 and each order
                ' appears about half the time. Randomize reseeds from the system timer on every
                ' call.
                mul = (Int((2 * Rnd()) + 1))
                If mul = 1 Then
                    sp1.chiffre1.Text = chiffre2d
                    sp1.chiffre2.Text = chiffre1g
                Else
                    sp1.chiffre1.Text = chiffre1g
                    sp1.chiffre2.Text = chiffre2d
                End If
                sp1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    sp1.chiffre1.Text = chiffre2d
                    sp1.chiffre2.Text = chiffre1g
                Else
                    sp1.chiffre1.Text = chiffre1g
                    sp1.chiffre2.Text = chiffre2d
                End If
                sp1.signe1.Text = ":"
            End If

            ' Row two is filled only when the right-hand neighbour matched. It pairs chiffre3g
            ' with this piece's chiffre1d, using the same ordering rules for each operation as row
            ' one.
            If trd1 = 1 Then
                If operation = 1 Then
                    sp1.chiffre3.Text = chiffre3g
                    sp1.chiffre4.Text = chiffre1d
                    sp1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        sp1.chiffre3.Text = chiffre3g
                        sp1.chiffre4.Text = chiffre1d
                    Else
                        sp1.chiffre3.Text = chiffre1d
                        sp1.chiffre4.Text = chiffre3g
                    End If
                    sp1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        sp1.chiffre3.Text = chiffre3g
                        sp1.chiffre4.Text = chiffre1d
                    Else
                        sp1.chiffre3.Text = chiffre1d
                        sp1.chiffre4.Text = chiffre3g
                    End If
                    sp1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        sp1.chiffre3.Text = chiffre3g
                        sp1.chiffre4.Text = chiffre1d
                    Else
                        sp1.chiffre3.Text = chiffre1d
                        sp1.chiffre4.Text = chiffre3g
                    End If
                    sp1.signe2.Text = ":"
                End If
            End If

            ' Row three is filled only when the piece below matched. It pairs chiffre4h with
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    sp1.chiffre5.Text = chiffre4h
                    sp1.chiffre6.Text = chiffre1b
                    sp1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        sp1.chiffre5.Text = chiffre4h
                        sp1.chiffre6.Text = chiffre1b
                    Else
                        sp1.chiffre5.Text = chiffre1b
                        sp1.chiffre6.Text = chiffre4h
                    End If
                    sp1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        sp1.chiffre5.Text = chiffre4h
                        sp1.chiffre6.Text = chiffre1b
                    Else
                        sp1.chiffre5.Text = chiffre1b
                        sp1.chiffre6.Text = chiffre4h
                    End If
                    sp1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        sp1.chiffre5.Text = chiffre4h
                        sp1.chiffre6.Text = chiffre1b
                    Else
                        sp1.chiffre5.Text = chiffre1b
                        sp1.chiffre6.Text = chiffre4h
                    End If
                    sp1.signe3.Text = ":"
                End If
            End If

            ' A row with no matched neighbour shows "/" in both operands and in its result, and
            ' the result box is disabled.
            If trd1 = 0 Then
                sp1.chiffre3.Text = "/"
                sp1.chiffre4.Text = "/"
                sp1.resultat2.Text = "/"
                sp1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                sp1.chiffre5.Text = "/"
                sp1.chiffre6.Text = "/"
                sp1.resultat3.Text = "/"
                sp1.resultat3.Enabled = False
            End If

            ' When only row one is present, the total box is also marked "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                sp1.total.Text = "/"
                sp1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand present gets a label of nombrechiffre
            ' followed by " x". Rows two and three get labels only if their neighbour matched.
            If chiffremultiple = 1 Then
                sp1.m1.Text = nombrechiffre & " " & "x"
                sp1.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    sp1.m3.Text = nombrechiffre & " " & "x"
                    sp1.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    sp1.m5.Text = nombrechiffre & " " & "x"
                    sp1.m6.Text = nombrechiffre & " " & "x"
                End If
            End If

        End If

        ' Second placement, reached only when the first found no anchor: snap this piece just to
        ' the left of a placed piece, within ±10 pixels of the anchor's Left-30 and its Top.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Left 200, Top 100 and this piece at Left
                                ' 176, Top 94 gives offsets 6 and -6, so the piece snaps to Left
                                ' 170, Top 100. The anchor's left edge (g key) must have couleur 1
                                ' or 4.
                                If (triangle51_5.Top - ctrl.Top <= 10 And triangle51_5.Top - ctrl.Top >= -10) And (triangle51_5.Left - (ctrl.Left - 30) <= 10 And triangle51_5.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle51_5.Top = ctrl.Top
                                        triangle51_5.Left = ctrl.Left - 30
                                        triangle51_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this placement within this
                                        ' handler.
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
            ' Far-side neighbour: a placed piece exactly 30 pixels to the left at the same Top.
            ' Its right edge (d key) must have couleur 3 or 4; its number goes into chiffre3d and
            ' trd2 is set.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle51_5.Left - 30 = ctrl2.Left) And (triangle51_5.Top = ctrl2.Top) Then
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

            ' The piece below, 53 pixels down at the same Left, is checked exactly as in the first
            ' placement and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If (triangle51_5.Top + 53 = ctrl3.Top) And (triangle51_5.Left = ctrl3.Left) Then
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

            ' The same overlap scan as before. Here it is reached only when the first placement
            ' did not snap.
            For h = 1 To 61 Step 1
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

            ' This form is filled like the first one, with different pairs. Row one pairs the
            ' anchor's chiffre2g with this piece's right edge chiffre1d. Row two pairs the left
            ' neighbour's chiffre3d with chiffre1g.
            If trg2 = 1 Then
                Dim sp2 As New calculseul
                sp2.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    sp2.chiffre1.Text = chiffre2g
                    sp2.chiffre2.Text = chiffre1d
                    sp2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        sp2.chiffre1.Text = chiffre2g
                        sp2.chiffre2.Text = chiffre1d
                    Else
                        sp2.chiffre1.Text = chiffre1d
                        sp2.chiffre2.Text = chiffre2g
                    End If
                    sp2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        sp2.chiffre1.Text = chiffre2g
                        sp2.chiffre2.Text = chiffre1d
                    Else
                        sp2.chiffre1.Text = chiffre1d
                        sp2.chiffre2.Text = chiffre2g
                    End If
                    sp2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        sp2.chiffre1.Text = chiffre2g
                        sp2.chiffre2.Text = chiffre1d
                    Else
                        sp2.chiffre1.Text = chiffre1d
                        sp2.chiffre2.Text = chiffre2g
                    End If
                    sp2.signe1.Text = ":"
                End If

                ' Row two appears only when the left-hand neighbour matched.
                If trd2 = 1 Then
                    If operation = 1 Then
                        sp2.chiffre3.Text = chiffre3d
                        sp2.chiffre4.Text = chiffre1g
                        sp2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            sp2.chiffre3.Text = chiffre3d
                            sp2.chiffre4.Text = chiffre1g
                        Else
                            sp2.chiffre3.Text = chiffre1g
                            sp2.chiffre4.Text = chiffre3d
                        End If
                        sp2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            sp2.chiffre3.Text = chiffre3d
                            sp2.chiffre4.Text = chiffre1g
                        Else
                            sp2.chiffre3.Text = chiffre1g
                            sp2.chiffre4.Text = chiffre3d
                        End If
                        sp2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            sp2.chiffre3.Text = chiffre3d
                            sp2.chiffre4.Text = chiffre1g
                        Else
                            sp2.chiffre3.Text = chiffre1g
                            sp2.chiffre4.Text = chiffre3d
                        End If
                        sp2.signe2.Text = ":"
                    End If
                End If

                ' Row three pairs chiffre4h with chiffre1b when trh2 is set.
                If trh2 = 1 Then
                    If operation = 1 Then
                        sp2.chiffre5.Text = chiffre4h
                        sp2.chiffre6.Text = chiffre1b
                        sp2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            sp2.chiffre5.Text = chiffre4h
                            sp2.chiffre6.Text = chiffre1b
                        Else
                            sp2.chiffre5.Text = chiffre1b
                            sp2.chiffre6.Text = chiffre4h
                        End If
                        sp2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            sp2.chiffre5.Text = chiffre4h
                            sp2.chiffre6.Text = chiffre1b
                        Else
                            sp2.chiffre5.Text = chiffre1b
                            sp2.chiffre6.Text = chiffre4h
                        End If
                        sp2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            sp2.chiffre5.Text = chiffre4h
                            sp2.chiffre6.Text = chiffre1b
                        Else
                            sp2.chiffre5.Text = chiffre1b
                            sp2.chiffre6.Text = chiffre4h
                        End If
                        sp2.signe3.Text = ":"
                    End If
                End If

                ' Empty rows and the total are marked "/" and disabled exactly as on the first
                ' form.
                If trd2 = 0 Then
                    sp2.chiffre3.Text = "/"
                    sp2.chiffre4.Text = "/"
                    sp2.resultat2.Text = "/"
                    sp2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    sp2.chiffre5.Text = "/"
                    sp2.chiffre6.Text = "/"
                    sp2.resultat3.Text = "/"
                    sp2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    sp2.total.Text = "/"
                    sp2.total.Enabled = False
                End If

                ' The nombrechiffre labels follow the same rule as on the first form, keyed on
                ' trd2 and trh2.
                If chiffremultiple = 1 Then
                    sp2.m1.Text = nombrechiffre & " " & "x"
                    sp2.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        sp2.m3.Text = nombrechiffre & " " & "x"
                        sp2.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        sp2.m5.Text = nombrechiffre & " " & "x"
                        sp2.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If

        End If

        ' Third placement, reached only when neither side placement snapped: set this piece on top
        ' of a placed piece, 53 pixels above it at the same Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The vertical test adds 53 to the gap between the two Tops.
                                ' Example: an anchor at Top 300 and this piece at Top 250 gives
                                ' 250 - 300 + 53 = 3, inside the ±10 window. Any couleur from 1 to
                                ' 4 on the anchor's h edge is accepted.
                                If (triangle51_5.Top - ctrl.Top + 53 <= 10 And triangle51_5.Top - ctrl.Top + 53 >= -10) And (triangle51_5.Left - ctrl.Left <= 10 And triangle51_5.Left - ctrl.Left >= -10) Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The piece is aligned exactly 53 pixels above the anchor
                                        ' and disabled as placed. trg3 then selects the third
                                        ' form.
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

            ' A placed piece exactly 30 pixels to the left, with couleur 3 or 4 on its right edge,
            ' records chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle51_5.Left - 30 = ctrl2.Left) And (triangle51_5.Top = ctrl2.Top) Then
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


            ' A placed piece exactly 30 pixels to the right, with couleur 1 or 4 on its left edge,
            ' records chiffre3g and also sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle51_5.Left + 30 = ctrl3.Left) And (triangle51_5.Top = ctrl3.Top) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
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

            ' The same overlap scan, reached only when neither earlier placement snapped.
            For h = 1 To 61 Step 1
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

            ' Row one pairs the anchor's chiffre2h with this piece's bottom number chiffre1b. When
            ' trd3 is set, row two uses chiffre3d with chiffre1g.
            If trg3 = 1 Then
                Dim sp3 As New calculseul
                sp3.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                ' Operand order for each operation follows the same rules as before: as written
                ' for "+", greater first for "-" and ":", and random for "x".
                If operation = 1 Then
                    sp3.chiffre1.Text = chiffre2h
                    sp3.chiffre2.Text = chiffre1b
                    sp3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        sp3.chiffre1.Text = chiffre2h
                        sp3.chiffre2.Text = chiffre1b
                    Else
                        sp3.chiffre1.Text = chiffre1b
                        sp3.chiffre2.Text = chiffre2h
                    End If
                    sp3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = (Int((2 * Rnd()) + 1))
                    If mul = 1 Then
                        sp3.chiffre1.Text = chiffre2h
                        sp3.chiffre2.Text = chiffre1b
                    Else
                        sp3.chiffre1.Text = chiffre1b
                        sp3.chiffre2.Text = chiffre2h
                    End If
                    sp3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        sp3.chiffre1.Text = chiffre2h
                        sp3.chiffre2.Text = chiffre1b
                    Else
                        sp3.chiffre1.Text = chiffre1b
                        sp3.chiffre2.Text = chiffre2h
                    End If
                    sp3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        sp3.chiffre3.Text = chiffre3d
                        sp3.chiffre4.Text = chiffre1g
                        sp3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            sp3.chiffre3.Text = chiffre3d
                            sp3.chiffre4.Text = chiffre1g
                        Else
                            sp3.chiffre3.Text = chiffre1g
                            sp3.chiffre4.Text = chiffre3d
                        End If
                        sp3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            sp3.chiffre3.Text = chiffre3d
                            sp3.chiffre4.Text = chiffre1g
                        Else
                            sp3.chiffre3.Text = chiffre1g
                            sp3.chiffre4.Text = chiffre3d
                        End If
                        sp3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            sp3.chiffre3.Text = chiffre3d
                            sp3.chiffre4.Text = chiffre1g
                        Else
                            sp3.chiffre3.Text = chiffre1g
                            sp3.chiffre4.Text = chiffre3d
                        End If
                        sp3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        sp3.chiffre5.Text = chiffre4h
                        sp3.chiffre6.Text = chiffre1b
                        sp3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            sp3.chiffre5.Text = chiffre4h
                            sp3.chiffre6.Text = chiffre1b
                        Else
                            sp3.chiffre5.Text = chiffre1b
                            sp3.chiffre6.Text = chiffre4h
                        End If
                        sp3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            sp3.chiffre5.Text = chiffre4h
                            sp3.chiffre6.Text = chiffre1b
                        Else
                            sp3.chiffre5.Text = chiffre1b
                            sp3.chiffre6.Text = chiffre4h
                        End If
                        sp3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            sp3.chiffre5.Text = chiffre4h
                            sp3.chiffre6.Text = chiffre1b
                        Else
                            sp3.chiffre5.Text = chiffre1b
                            sp3.chiffre6.Text = chiffre4h
                        End If
                        sp3.signe3.Text = ":"
                    End If
                End If

                ' Rows without a match are blanked with "/" and disabled as on the other forms.
                If trd3 = 0 Then
                    sp3.chiffre3.Text = "/"
                    sp3.chiffre4.Text = "/"
                    sp3.resultat2.Text = "/"
                    sp3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    sp3.chiffre5.Text = "/"
                    sp3.chiffre6.Text = "/"
                    sp3.resultat3.Text = "/"
                    sp3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    sp3.total.Text = "/"
                    sp3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    sp3.m1.Text = nombrechiffre & " " & "x"
                    sp3.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        sp3.m3.Text = nombrechiffre & " " & "x"
                        sp3.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        sp3.m5.Text = nombrechiffre & " " & "x"
                        sp3.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If

        End If

        ' Any accepted placement increments the shared compteurtriangle and shows it in compteur.
        ' Rejected drops have already left through an Exit Sub and are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

        ' A drop that found no anchor ends here and goes back to triangle51_2's position. Its
        ' Enabled state is left unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle51_5.Top = triangle51_2.Top
            triangle51_5.Left = triangle51_2.Left
        End If

    End Sub
End Class
