' Handles the mouse release on the draggable tile triangle1_1 and decides whether it can be laid
' next to tiles already fixed on Panel1. Three placements are tried in order: to the right of an
' anchor tile, to its left, then above it. Each accepted placement is checked against the touching
' sides of the tile's other neighbours, and the tile is rejected if it overlaps a fixed tile. If
' placed, a new calculseul form is filled with one operation row per matched side and the
' placement counter goes up; if rejected, the tile returns to triangle1_2's position. The handler
' passes its state through class-level fields (trg*, trd*, trh*, chiffre*, couleur, chiffre) set
' around the couleur_triangle and chiffrage calls, and reads operation, chiffremultiple and
' nombrechiffre, which are set elsewhere.
Partial Public Class jeua4
    Inherits Form


    ''' <summary>
    ''' Runs every check on release, not while dragging, so the final Top/Left of triangle1_1 decide
    ''' the placement. Any Exit Sub below leaves the tile back at triangle1_2's position, and no
    ''' calculseul form opens and the counter stays the same.
    ''' </summary>
    Private Sub triangle1_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle1_1.MouseUpEvent
        ' The right button swaps the visible tile for triangle1_2. The handler leaves here, so the
        ' placement checks below do not run for this release.
        If e.button = 2 Then
            triangle1_1.Visible = False
            triangle1_2.Visible = True
            triangle1_2.BringToFront()
            Exit Sub

        End If

        ' Only the left button clears the drag flag; a release of any other button except the
        ' right one also runs the placement checks without clearing it.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are cleared on each release, so results from an earlier drop never carry
        ' into this one. The trg flags record which of the three placements succeeded; trd and trh
        ' record the matched second and third sides.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These fixed values are this tile's own operands; each is paired with the value read from
        ' a neighbour's facing side in the calculseul rows.
        chiffre1g = 5
        chiffre1d = 6
        chiffre1b = 3

        ' Tries every name triangleN_2, triangleN_4 and triangleN_6 for N from 1 to 61, which
        ' makes 183 names, and scans all Panel1 controls for each one, so a name with no control
        ' is skipped.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' The match is by Name string, so the control must be on Panel1 directly; a tile
                ' placed in a nested container would not be found here.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' This handler disables a tile when it snaps, so a disabled control counts
                        ' as an already-placed anchor. Tiles lower than socle1.Top minus one tile
                        ' height are ignored as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - (triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle", keeping
                            ' the rest of the name. For example, "triangle12_4" gives couleur1 =
                            ' "coul12_4d", and the following test reads couleur after
                            ' couleur_triangle runs.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window: the drop point must be within 10 pixels on each axis of
                            ' the spot 30 pixels right of the anchor. For example, an anchor at
                            ' Left 100, Top 200 and a drop at Left 137, Top 195 gives differences
                            ' 7 and -5, so it snaps to Left 130, Top 200.
                            If triangle1_1.Top - ctrl.Top <= 10 And triangle1_1.Top - ctrl.Top >= -10 And triangle1_1.Left - (ctrl.Left + 30) <= 10 And triangle1_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur values 3 and 4 accept a right-hand placement; any
                                ' other value for an anchor within range rejects the whole drop at
                                ' once.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping sets exact coordinates, which the later neighbour
                                    ' and overlap checks need, because those compare positions for
                                    ' equality with no tolerance.
                                    triangle1_1.Top = ctrl.Top
                                    triangle1_1.Left = ctrl.Left + 30
                                    triangle1_1.Enabled = False
                                    ' The scan goes on after a snap, so a later anchor name is
                                    ' then compared against the snapped position rather than the
                                    ' drop point.
                                    trg1 = 1

                                Else
                                    ' A colour mismatch puts the tile back at triangle1_2's
                                    ' coordinates and ends the handler, so the counter and
                                    ' calculseul form are skipped.
                                    triangle1_1.Top = triangle1_2.Top
                                    triangle1_1.Left = triangle1_2.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Once placed to the right of an anchor, this checks for a fixed tile touching the new
        ' tile's right side, using its "g" side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Here neighbours are not limited by the socle1 height test used for
                            ' anchors; any disabled tile with a matching name counts.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle1_1.Left + 30 = ctrl2.Left And triangle1_1.Top = ctrl2.Top Then
                                    ' A right neighbour must have couleur 2 or 4. Its value goes
                                    ' to chiffre3g and sets trd1, which enables the second
                                    ' calculseul row.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle1_1.Top = triangle1_2.Top
                                        triangle1_1.Left = triangle1_2.Left
                                        triangle1_1.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Third check for the right-hand placement: a fixed tile exactly 53 pixels below at the
        ' same Left, read through its "h" side.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Again an exact match with no tolerance, so a tile 53 pixels
                                ' lower in the same column is the only case accepted.
                                If triangle1_1.Top + 53 = ctrl3.Top And triangle1_1.Left = ctrl3.Left Then
                                    ' Below-neighbours are accepted only for couleur 1 or 4; the
                                    ' value goes to chiffre4h and trh1 enables the third row.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        ' Mismatch rejects the whole placement even though the
                                        ' anchor side matched, and the tile is re-enabled so it
                                        ' can be dragged again.
                                        triangle1_1.Top = triangle1_2.Top
                                        triangle1_1.Left = triangle1_2.Left
                                        triangle1_1.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check over the odd-suffixed names triangleN_1, _3 and _5: a disabled tile at
        ' exactly the same Top and Left blocks the drop. triangle1_1 itself is excluded, since it
        ' is now disabled too after a snap.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' This runs even when no anchor matched; then the tile is still at its
                            ' raw drop point, so an exact overlap there also sends it back.
                            If triangle1_1.Top = ctrl4.Top And triangle1_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle1_1" Then
                                triangle1_1.Enabled = True
                                triangle1_1.Top = triangle1_2.Top
                                triangle1_1.Left = triangle1_2.Left
                                triangle1_1.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next

        Next

        ' A new calculseul form is created and shown for each successful right-hand placement.
        ' Each drop opens its own window, and nothing here keeps a reference to earlier ones.
        If trg1 = 1 Then
            ' Row 1 always exists here, since trg1 = 1 means the anchor side matched. It pairs the
            ' anchor's chiffre2d with this tile's chiffre1g.
            Dim multiplication As New calculseul
            multiplication.Show()
            ' operation picks the sign: 1 gives "+", 2 gives "-", 3 gives "x", 4 gives ":". For
            ' any other value the first row's operands and sign are left unset.
            If operation = 1 Then
                multiplication.chiffre1.Text = chiffre2d
                multiplication.chiffre2.Text = chiffre1g
                multiplication.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first, so the result is never negative.
                ' For example, chiffre2d = 4 with chiffre1g = 5 puts "5" then "4".
                If chiffre2d > chiffre1g Then
                    multiplication.chiffre1.Text = chiffre2d
                    multiplication.chiffre2.Text = chiffre1g
                Else
                    multiplication.chiffre1.Text = chiffre1g
                    multiplication.chiffre2.Text = chiffre2d

                End If
                multiplication.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds Rnd from the system timer before each choice. For
                ' multiplication the operand order carries no meaning, so it is shuffled.
                Randomize()
                ' Rnd returns a value in [0, 1), so Rnd*2+1 lies in [1, 3) and Int gives 1 or 2,
                ' each about half the time.
                mul = Int(Rnd() * 2 + 1)
                If mul = 1 Then
                    multiplication.chiffre1.Text = chiffre2d
                    multiplication.chiffre2.Text = chiffre1g
                Else
                    multiplication.chiffre1.Text = chiffre1g
                    multiplication.chiffre2.Text = chiffre2d
                End If

                multiplication.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    multiplication.chiffre1.Text = chiffre2d
                    multiplication.chiffre2.Text = chiffre1g
                Else
                    multiplication.chiffre1.Text = chiffre1g
                    multiplication.chiffre2.Text = chiffre2d

                End If

                multiplication.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour matched, pairing its chiffre3g
            ' with this tile's chiffre1d. It uses the same larger-first rule for "-" and ":".
            If trd1 = 1 Then
                If operation = 1 Then
                    multiplication.chiffre3.Text = chiffre3g
                    multiplication.chiffre4.Text = chiffre1d
                    multiplication.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        multiplication.chiffre3.Text = chiffre3g
                        multiplication.chiffre4.Text = chiffre1d
                    Else
                        multiplication.chiffre3.Text = chiffre1d
                        multiplication.chiffre4.Text = chiffre3g

                    End If
                    multiplication.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        multiplication.chiffre3.Text = chiffre3g
                        multiplication.chiffre4.Text = chiffre1d
                    Else
                        multiplication.chiffre3.Text = chiffre1d
                        multiplication.chiffre4.Text = chiffre3g
                    End If

                    multiplication.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        multiplication.chiffre3.Text = chiffre3g
                        multiplication.chiffre4.Text = chiffre1d
                    Else
                        multiplication.chiffre3.Text = chiffre1d
                        multiplication.chiffre4.Text = chiffre3g

                    End If

                    multiplication.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the below-neighbour's chiffre4h with this tile's chiffre1b under the
            ' same per-operation rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    multiplication.chiffre5.Text = chiffre4h
                    multiplication.chiffre6.Text = chiffre1b
                    multiplication.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        multiplication.chiffre5.Text = chiffre4h
                        multiplication.chiffre6.Text = chiffre1b
                    Else
                        multiplication.chiffre5.Text = chiffre1b
                        multiplication.chiffre6.Text = chiffre4h

                    End If
                    multiplication.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        multiplication.chiffre5.Text = chiffre4h
                        multiplication.chiffre6.Text = chiffre1b
                    Else
                        multiplication.chiffre5.Text = chiffre1b
                        multiplication.chiffre6.Text = chiffre4h
                    End If

                    multiplication.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        multiplication.chiffre5.Text = chiffre4h
                        multiplication.chiffre6.Text = chiffre1b
                    Else
                        multiplication.chiffre5.Text = chiffre1b
                        multiplication.chiffre6.Text = chiffre4h

                    End If

                    multiplication.signe3.Text = ":"
                End If
            End If

            ' Rows with no matched neighbour show "/" in both operands and in the result, and the
            ' result box is disabled so no answer can be typed there.
            If trd1 = 0 Then
                multiplication.chiffre3.Text = "/"
                multiplication.chiffre4.Text = "/"
                multiplication.resultat2.Text = "/"
                multiplication.resultat2.Enabled = False
            End If
            ' Same placeholder treatment for the third row when no below-neighbour matched.
            If trh1 = 0 Then
                multiplication.chiffre5.Text = "/"
                multiplication.chiffre6.Text = "/"
                multiplication.resultat3.Text = "/"
                multiplication.resultat3.Enabled = False
            End If
            ' With only row 1 in use, the total box is also blanked and disabled.
            If trd1 = 0 And trh1 = 0 Then
                multiplication.total.Text = "/"
                multiplication.total.Enabled = False

            End If
            ' When chiffremultiple is 1, each used row's multiplier labels show nombrechiffre
            ' followed by " x". Rows left as "/" keep their labels unchanged.
            If chiffremultiple = 1 Then
                multiplication.m1.Text = nombrechiffre & " x"
                multiplication.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    multiplication.m3.Text = nombrechiffre & " x"
                    multiplication.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    multiplication.m5.Text = nombrechiffre & " x"
                    multiplication.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second placement, tried only if the right-hand one did not succeed: the tile goes to the
        ' left of an anchor, whose "g" side is read instead.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - (triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same 10-pixel window, but centred 30 pixels left of the anchor.
                                ' For example, an anchor at Left 100 and a drop at Left 65 gives
                                ' 65 - 70 = -5, which is inside the window.
                                If triangle1_1.Top - ctrl.Top <= 10 And triangle1_1.Top - ctrl.Top >= -10 And triangle1_1.Left - (ctrl.Left - 30) <= 10 And triangle1_1.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle1_1.Top = ctrl.Top
                                        ' Snaps exactly to Left minus 30 so that the later
                                        ' equality checks line up.
                                        triangle1_1.Left = ctrl.Left - 30
                                        triangle1_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this left-hand placement and is
                                        ' not read anywhere in this handler.
                                        gauche = 1

                                    Else
                                        ' Same rejection as the right-hand case: back to
                                        ' triangle1_2's position, and the handler stops.
                                        triangle1_1.Top = triangle1_2.Top
                                        triangle1_1.Left = triangle1_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After a left placement, the neighbour to check sits 30 pixels further left and is
            ' read through its "d" side.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Exact match on Left minus 30 and the same Top. A "d" side
                                    ' must have couleur 3 or 4, and its value becomes chiffre3d.
                                    If triangle1_1.Left - 30 = ctrl2.Left And triangle1_1.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle1_1.Top = triangle1_2.Top
                                            triangle1_1.Left = triangle1_2.Left
                                            triangle1_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The below-neighbour check is the same as in the right-hand placement, but it records
            ' trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    ' Exactly 53 pixels below in the same column, with couleur 1
                                    ' or 4 required; otherwise the placement is undone and the
                                    ' tile re-enabled.
                                    If triangle1_1.Top + 53 = ctrl3.Top And triangle1_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle1_1.Top = triangle1_2.Top
                                            triangle1_1.Left = triangle1_2.Left
                                            triangle1_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Same overlap test on odd-suffixed fixed tiles, applied again after a possible
            ' left-hand snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle1_1.Top = ctrl4.Top And triangle1_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle1_1" Then
                                    triangle1_1.Enabled = True
                                    triangle1_1.Top = triangle1_2.Top
                                    triangle1_1.Left = triangle1_2.Left
                                    triangle1_1.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' Builds the calculseul form for a left-hand placement. Row 1 pairs the anchor's
            ' chiffre2g with this tile's chiffre1d.
            If trg2 = 1 Then
                Dim multiplication As New calculseul
                multiplication.Show()
                If operation = 1 Then
                    ' Addition keeps the anchor value first. Subtraction and division order the
                    ' two by size, and multiplication picks the order at random.
                    multiplication.chiffre1.Text = chiffre2g
                    multiplication.chiffre2.Text = chiffre1d
                    multiplication.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        multiplication.chiffre1.Text = chiffre2g
                        multiplication.chiffre2.Text = chiffre1d
                    Else
                        multiplication.chiffre1.Text = chiffre1d
                        multiplication.chiffre2.Text = chiffre2g

                    End If
                    multiplication.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        multiplication.chiffre1.Text = chiffre2g
                        multiplication.chiffre2.Text = chiffre1d
                    Else
                        multiplication.chiffre1.Text = chiffre1d
                        multiplication.chiffre2.Text = chiffre2g
                    End If

                    multiplication.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        multiplication.chiffre1.Text = chiffre2g
                        multiplication.chiffre2.Text = chiffre1d
                    Else
                        multiplication.chiffre1.Text = chiffre1d
                        multiplication.chiffre2.Text = chiffre2g

                    End If

                    multiplication.signe1.Text = ":"
                End If

                ' Row 2 pairs the left neighbour's chiffre3d with this tile's chiffre1g, mirroring
                ' the right-hand case with the sides swapped.
                If trd2 = 1 Then
                    If operation = 1 Then
                        multiplication.chiffre3.Text = chiffre3d
                        multiplication.chiffre4.Text = chiffre1g
                        multiplication.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            multiplication.chiffre3.Text = chiffre3d
                            multiplication.chiffre4.Text = chiffre1g
                        Else
                            multiplication.chiffre3.Text = chiffre1g
                            multiplication.chiffre4.Text = chiffre3d

                        End If
                        multiplication.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            multiplication.chiffre3.Text = chiffre3d
                            multiplication.chiffre4.Text = chiffre1g
                        Else
                            multiplication.chiffre3.Text = chiffre1g
                            multiplication.chiffre4.Text = chiffre3d
                        End If

                        multiplication.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            multiplication.chiffre3.Text = chiffre3d
                            multiplication.chiffre4.Text = chiffre1g
                        Else
                            multiplication.chiffre3.Text = chiffre1g
                            multiplication.chiffre4.Text = chiffre3d

                        End If

                        multiplication.signe2.Text = ":"
                    End If
                End If

                ' Row 3 is identical in form to the right-hand placement, pairing chiffre4h with
                ' chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        multiplication.chiffre5.Text = chiffre4h
                        multiplication.chiffre6.Text = chiffre1b
                        multiplication.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            multiplication.chiffre5.Text = chiffre4h
                            multiplication.chiffre6.Text = chiffre1b
                        Else
                            multiplication.chiffre5.Text = chiffre1b
                            multiplication.chiffre6.Text = chiffre4h

                        End If
                        multiplication.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            multiplication.chiffre5.Text = chiffre4h
                            multiplication.chiffre6.Text = chiffre1b
                        Else
                            multiplication.chiffre5.Text = chiffre1b
                            multiplication.chiffre6.Text = chiffre4h
                        End If

                        multiplication.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            multiplication.chiffre5.Text = chiffre4h
                            multiplication.chiffre6.Text = chiffre1b
                        Else
                            multiplication.chiffre5.Text = chiffre1b
                            multiplication.chiffre6.Text = chiffre4h

                        End If

                        multiplication.signe3.Text = ":"
                    End If
                End If

                ' Unused rows and their result boxes are blanked with "/" and disabled, as in the
                ' right-hand case.
                If trd2 = 0 Then
                    multiplication.chiffre3.Text = "/"
                    multiplication.chiffre4.Text = "/"
                    multiplication.resultat2.Text = "/"
                    multiplication.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    multiplication.chiffre5.Text = "/"
                    multiplication.chiffre6.Text = "/"
                    multiplication.resultat3.Text = "/"
                    multiplication.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then
                    multiplication.total.Text = "/"
                    multiplication.total.Enabled = False
                End If

                ' Multiplier labels are filled only for the rows in use, driven by trd2 and trh2
                ' here.
                If chiffremultiple = 1 Then
                    multiplication.m1.Text = nombrechiffre & " x"
                    multiplication.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        multiplication.m3.Text = nombrechiffre & " x"
                        multiplication.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        multiplication.m5.Text = nombrechiffre & " x"
                        multiplication.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third placement, tried only when neither side placement worked: the tile sits directly
        ' above an anchor, read through its "h" side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - (triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The window is centred 53 pixels above the anchor in the same
                                ' column. For example, an anchor at Top 300 and a drop at Top 250
                                ' gives 250 - 300 + 53 = 3, which is inside ±10.
                                If triangle1_1.Top - ctrl.Top + 53 <= 10 And triangle1_1.Top - ctrl.Top + 53 >= -10 And triangle1_1.Left - ctrl.Left <= 10 And triangle1_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snaps to exactly 53 above the anchor, which the
                                        ' neighbour checks below need.
                                        triangle1_1.Top = ctrl.Top - 53
                                        triangle1_1.Left = ctrl.Left
                                        triangle1_1.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle1_1.Top = triangle1_2.Top
                                        triangle1_1.Left = triangle1_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After a placement above an anchor, a tile exactly 30 pixels to the left is checked
            ' through its "d" side and must have couleur 3 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Exact equality again; a match stores chiffre3d and sets
                                    ' trd3.
                                    If triangle1_1.Left - 30 = ctrl2.Left And triangle1_1.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle1_1.Top = triangle1_2.Top
                                            triangle1_1.Left = triangle1_2.Left
                                            triangle1_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The right side is checked too, through the neighbour's "g" side with couleur 2 or 4.
            ' A match stores chiffre3g and also sets trd3, so both side matches feed the same
            ' flag.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Requires the neighbour exactly 30 pixels right at the same
                                    ' Top; a mismatch undoes the placement and re-enables the
                                    ' tile.
                                    If triangle1_1.Left + 30 = ctrl3.Left And triangle1_1.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' This writes chiffre3g, but row 2 of this placement's
                                            ' form is built from chiffre3d.
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle1_1.Top = triangle1_2.Top
                                            triangle1_1.Left = triangle1_2.Left
                                            triangle1_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Overlap check for the above-anchor placement, using the same odd-suffix scan and the
            ' same exclusion of triangle1_1.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle1_1.Top = ctrl4.Top And triangle1_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle1_1" Then
                                    triangle1_1.Enabled = True
                                    triangle1_1.Top = triangle1_2.Top
                                    triangle1_1.Left = triangle1_2.Left
                                    triangle1_1.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' Builds the form for the placement above an anchor. Row 1 pairs the anchor's
            ' chiffre2h with this tile's chiffre1b.
            If trg3 = 1 Then
                Dim multiplication As New calculseul
                multiplication.Show()
                If operation = 1 Then
                    ' The sign and operand-order rules are the same as in the other two
                    ' placements, only the source values differ.
                    multiplication.chiffre1.Text = chiffre2h
                    multiplication.chiffre2.Text = chiffre1b
                    multiplication.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        multiplication.chiffre1.Text = chiffre2h
                        multiplication.chiffre2.Text = chiffre1b
                    Else
                        multiplication.chiffre1.Text = chiffre1b
                        multiplication.chiffre2.Text = chiffre2h

                    End If
                    multiplication.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        multiplication.chiffre1.Text = chiffre2h
                        multiplication.chiffre2.Text = chiffre1b
                    Else
                        multiplication.chiffre1.Text = chiffre1b
                        multiplication.chiffre2.Text = chiffre2h
                    End If

                    multiplication.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        multiplication.chiffre1.Text = chiffre2h
                        multiplication.chiffre2.Text = chiffre1b
                    Else
                        multiplication.chiffre1.Text = chiffre1b
                        multiplication.chiffre2.Text = chiffre2h

                    End If

                    multiplication.signe1.Text = ":"
                End If

                ' Row 2 uses chiffre3d with chiffre1g whenever trd3 is set, whichever side set it.
                If trd3 = 1 Then
                    If operation = 1 Then
                        multiplication.chiffre3.Text = chiffre3d
                        multiplication.chiffre4.Text = chiffre1g
                        multiplication.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            multiplication.chiffre3.Text = chiffre3d
                            multiplication.chiffre4.Text = chiffre1g
                        Else
                            multiplication.chiffre3.Text = chiffre1g
                            multiplication.chiffre4.Text = chiffre3d

                        End If
                        multiplication.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            multiplication.chiffre3.Text = chiffre3d
                            multiplication.chiffre4.Text = chiffre1g
                        Else
                            multiplication.chiffre3.Text = chiffre1g
                            multiplication.chiffre4.Text = chiffre3d
                        End If

                        multiplication.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            multiplication.chiffre3.Text = chiffre3d
                            multiplication.chiffre4.Text = chiffre1g
                        Else
                            multiplication.chiffre3.Text = chiffre1g
                            multiplication.chiffre4.Text = chiffre3d

                        End If

                        multiplication.signe2.Text = ":"
                    End If
                End If

                ' Row 3 depends on trh3, which this placement's checks do not set after it is
                ' cleared at the start of the handler.
                If trh3 = 1 Then
                    If operation = 1 Then
                        multiplication.chiffre5.Text = chiffre4h
                        multiplication.chiffre6.Text = chiffre1b
                        multiplication.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            multiplication.chiffre5.Text = chiffre4h
                            multiplication.chiffre6.Text = chiffre1b
                        Else
                            multiplication.chiffre5.Text = chiffre1b
                            multiplication.chiffre6.Text = chiffre4h

                        End If
                        multiplication.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            multiplication.chiffre5.Text = chiffre4h
                            multiplication.chiffre6.Text = chiffre1b
                        Else
                            multiplication.chiffre5.Text = chiffre1b
                            multiplication.chiffre6.Text = chiffre4h
                        End If

                        multiplication.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            multiplication.chiffre5.Text = chiffre4h
                            multiplication.chiffre6.Text = chiffre1b
                        Else
                            multiplication.chiffre5.Text = chiffre1b
                            multiplication.chiffre6.Text = chiffre4h

                        End If

                        multiplication.signe3.Text = ":"
                    End If
                End If

                ' Blanks and disables any row that has no matched neighbour.
                If trd3 = 0 Then
                    multiplication.chiffre3.Text = "/"
                    multiplication.chiffre4.Text = "/"
                    multiplication.resultat2.Text = "/"
                    multiplication.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    multiplication.chiffre5.Text = "/"
                    multiplication.chiffre6.Text = "/"
                    multiplication.resultat3.Text = "/"
                    multiplication.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    multiplication.total.Text = "/"
                    multiplication.total.Enabled = False
                End If

                ' Multiplier labels follow trd3 and trh3 in the same way as in the earlier
                ' placements.
                If chiffremultiple = 1 Then
                    multiplication.m1.Text = nombrechiffre & " x"
                    multiplication.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        multiplication.m3.Text = nombrechiffre & " x"
                        multiplication.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        multiplication.m5.Text = nombrechiffre & " x"
                        multiplication.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No placement matched at all, so the tile goes back to triangle1_2's position. This is
        ' the only return path that does not pass through Exit Sub.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle1_1.Top = triangle1_2.Top
            triangle1_1.Left = triangle1_2.Left
        End If
        ' Each accepted drop adds one to compteurtriangle and shows it in compteur. Rejected drops
        ' leave by Exit Sub earlier, so they are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If


    End Sub

End Class
