' Handles the release of the triangle12_5 tile on Panel1. A right click swaps it for triangle12_6,
' and any other release tries to snap it against an already placed tile. Three cases are tried in
' turn: an anchor to the tile's left, an anchor to its right, and an anchor below it. Each later
' case runs only when the earlier ones found no anchor. For the matched case, couleur_triangle
' checks edge colours, chiffrage reads edge values, and an overlap scan rejects a stacked drop
' before a calculseul form opens with up to three operations built from the matched edges. Shared
' fields carry the state between these steps: the trg/trd/trh flags, the chiffre values, operation
' and compteurtriangle. Every failed drop sends the tile back to triangle12_2's position.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs once per release. Its outcome is one of three: the tile snaps into place and a
    ''' calculseul form opens, the tile returns to triangle12_2's position, or the tile is left
    ''' where it was dropped. The last happens when an early Exit Sub fires after a snap, or when a
    ''' rejection path does not move it.
    ''' </summary>
    Private Sub triangle12_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle12_5.MouseUpEvent
        ' One form variable per placement case. At most one form is opened per release, because
        ' cases 2 and 3 run only while no earlier anchor flag is set.
        Dim f As calculseul
        Dim f2 As calculseul
        Dim f3 As calculseul

        ' Button 2 is the right button: it hides this tile and shows triangle12_6 in front. The
        ' placement checks below do not run afterwards.
        If e.button = 2 Then
            triangle12_5.Visible = False
            triangle12_6.Visible = True
            triangle12_6.BringToFront()
            Exit Sub
        End If

        ' The _mouseDown flag is cleared only for button 1. Any other button that is not 2 still
        ' runs the placement checks below with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are shared fields and keep their values between events, so they are reset on
        ' every release. trgN marks that case N found its anchor, trdN marks a side neighbour and
        ' trhN marks a neighbour below. The form-building and counter code read them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own three edge values. chiffre1g is paired with a neighbour's ...d
        ' value, chiffre1d with a ...g value, and chiffre1b with a ...h value in the operation
        ' rows.
        chiffre1g = 3
        chiffre1d = 9
        chiffre1b = 1

        'triangle de gauche

        For i1 = 1 To 61 Step 1
            ' Builds the candidate names triangle1_2 through triangle61_6, using only the even
            ' suffixes 2, 4 and 6. That gives 61 × 3 = 183 names, and each one is looked up by
            ' walking every control on Panel1.
            For i2 = 2 To 6 Step 2
                triangle = "triangle" & i1 & "_" & i2

                ' Names are matched by string, so a name with no control behind it simply matches
                ' nothing. The loops never stop early, so a later matching control can overwrite
                ' values set by an earlier one.
                For Each ctrl In Me.Panel1.Controls

                    If ctrl.Name = triangle Then


                        ' Enabled = False is the marker this handler sets when a tile locks into
                        ' place, so only placed tiles can serve as anchors. The Top test further
                        ' limits anchors to tiles whose Top is above socle1.Top minus one tile
                        ' height.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the 8-character "triangle" prefix, and a
                            ' length of 12 just takes the rest. For example, "triangle12_2" gives
                            ' "12_2", so couleur1 becomes "coul12_2d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be set before this call, because couleur is read right
                            ' after it to decide whether the edges may touch.
                            couleur_triangle()

                            ' The snap window is ±10 pixels around the point 30 to the right of
                            ' the anchor, level with it. Example: anchor at Left 200, Top 100 and
                            ' tile dropped at Left 236, Top 95 gives differences of 6 and -5, both
                            ' inside the window, so the tile is accepted.
                            If triangle12_5.Top - ctrl.Top <= 10 And triangle12_5.Top - ctrl.Top >= -10 And triangle12_5.Left - (ctrl.Left + 30) <= 10 And triangle12_5.Left - (ctrl.Left + 30) >= -10 Then

                                ' The anchor's d edge must have colour 3 or 4. Colour 4 is
                                ' accepted by every edge test in this handler, while 1, 2 and 3
                                ' each pass only one kind of edge.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre is built the same way as couleur1. chiffrage() is
                                    ' then expected to leave the value in chiffred, which is
                                    ' copied at once before a later call can replace it.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset matters because the neighbour
                                    ' searches below use exact equality on Left and Top, not the
                                    ' ±10 window.
                                    triangle12_5.Top = ctrl.Top
                                    triangle12_5.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed. From here on it
                                    ' matches the Enabled = False tests, which is why the overlap
                                    ' scan has to exclude it by name.
                                    triangle12_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour sends the tile back to triangle12_2's
                                    ' position and ends the handler. No form opens and the counter
                                    ' is unchanged.
                                    triangle12_5.Top = triangle12_2.Top
                                    triangle12_5.Left = triangle12_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next
            Next
        Next

        'case triangle centre triangle12(2) et droit triangle12(1)

        'triangle central centre

        If trg1 = 1 Then

            ' Runs only after an anchor was found. It looks for a second placed tile exactly 30
            ' pixels right of the snapped tile at the same Top. Since the tile now sits at
            ' anchor.Left + 30, this target is at anchor.Left + 60.
            For i3 = 1 To 61 Step 1
                For i4 = 2 To 6 Step 2
                    triangle2 = "triangle" & i3 & "_" & i4

                    For Each ctrl2 In Me.Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' This neighbour touches the tile on its other side, so its g edge
                                ' is read rather than its d edge.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact equality works only because the tile was snapped in the
                                ' first pass. Example: tile at Left 230, Top 100 matches a placed
                                ' tile at Left 260, Top 100.
                                If triangle12_5.Left + 30 = ctrl2.Left And triangle12_5.Top = ctrl2.Top Then

                                    ' The g edge must have colour 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else

                                        ' This rejection comes after the snap disabled the tile.
                                        ' Re-enabling it lets the tile be picked up again once it
                                        ' has been moved back.
                                        triangle12_5.Top = triangle12_2.Top
                                        triangle12_5.Left = triangle12_2.Left
                                        triangle12_5.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

        End If

        'triangle central droit
        If trg1 = 1 Then

            ' Looks for a placed tile exactly 53 pixels below the snapped tile in the same column.
            ' 53 is the vertical step used by every above/below test in this handler.
            For i5 = 1 To 61 Step 1
                For i6 = 2 To 6 Step 2
                    triangle3 = "triangle" & i5 & "_" & i6

                    For Each ctrl3 In Me.Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                ' Example: tile at Top 100, Left 230 matches a placed tile at Top
                                ' 153, Left 230.
                                If triangle12_5.Top + 53 = ctrl3.Top And triangle12_5.Left = ctrl3.Left Then

                                    ' The h edge must have colour 1 or 4, and its value goes to
                                    ' chiffre4h for the third operation row.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else

                                        triangle12_5.Top = triangle12_2.Top
                                        triangle12_5.Left = triangle12_2.Left
                                        triangle12_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

        End If

        'triangle de droit

        For i7 = 1 To 61 Step 1
            ' Overlap scan over the odd suffixes 1, 3 and 5. It runs even when no anchor was
            ' found, and an overlap cancels the drop before any form opens.
            For i8 = 1 To 5 Step 2
                triangle4 = "triangle" & i7 & "_" & i8

                For Each ctrl4 In Me.Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then


                            ' triangle12_5 has an odd suffix and is disabled after snapping, so it
                            ' would match its own position. The name test keeps it from rejecting
                            ' itself.
                            If triangle12_5.Top = ctrl4.Top And triangle12_5.Left = ctrl4.Left And ctrl4.Name <> "triangle12_5" Then

                                ' The tile goes back to triangle12_2's position and is re-enabled.
                                ' The chiffre values already read are left in their fields but are
                                ' not used.
                                triangle12_5.Enabled = True
                                triangle12_5.Top = triangle12_2.Top
                                triangle12_5.Left = triangle12_2.Left
                                triangle12_5.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' Builds the exercise form for case 1. Row 1 always gets an operation. Rows 2 and 3 are
        ' filled only when their neighbour flags are set, and otherwise get "/" placeholders
        ' further down.
        If trg1 = 1 Then
            f = New calculseul
            f.Show()

            ' operation selects the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any other
            ' value leaves rows 1 to 3 unfilled but still applies the "/" placeholders and m
            ' labels below.
            If operation = 1 Then

                ' Row 1 pairs the anchor's d value with this tile's chiffre1g, the two values on
                ' the edges that now touch.
                f.chiffre1.Text = chiffre2d
                f.chiffre2.Text = chiffre1g
                f.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' For subtraction the larger operand goes first, so the difference is never
                ' negative. Example: chiffre2d = 2 and chiffre1g = 3 gives "3 - 2". Equal values
                ' take the Else branch, which makes no difference.
                If chiffre2d > chiffre1g Then

                    f.chiffre1.Text = chiffre2d
                    f.chiffre2.Text = chiffre1g

                Else

                    f.chiffre1.Text = chiffre1g
                    f.chiffre2.Text = chiffre2d

                End If
                f.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer. Rnd is in [0, 1), so Int(2 * Rnd + 1) is 1 or
                ' 2. Example: Rnd = 0.7 gives 2.4, which becomes 2, so the operands are swapped.
                Randomize()
                mul = Int(2 * Rnd + 1)
                If mul = 1 Then

                    f.chiffre1.Text = chiffre2d
                    f.chiffre2.Text = chiffre1g

                Else

                    f.chiffre1.Text = chiffre1g
                    f.chiffre2.Text = chiffre2d


                End If
                f.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division also puts the larger operand first. Example: 3 and 9 gives "9 : 3".
                If chiffre2d > chiffre1g Then

                    f.chiffre1.Text = chiffre2d
                    f.chiffre2.Text = chiffre1g

                Else

                    f.chiffre1.Text = chiffre1g
                    f.chiffre2.Text = chiffre2d

                End If
                f.signe1.Text = ":"

            End If


            ' Row 2 pairs the right-hand neighbour's g value with this tile's chiffre1d, using the
            ' same ordering rules per operation as row 1.
            If trd1 = 1 Then

                If operation = 1 Then

                    f.chiffre3.Text = chiffre3g
                    f.chiffre4.Text = chiffre1d
                    f.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then

                        f.chiffre3.Text = chiffre3g
                        f.chiffre4.Text = chiffre1d

                    Else

                        f.chiffre3.Text = chiffre1d
                        f.chiffre4.Text = chiffre3g

                    End If
                    f.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd + 1)
                    If mul = 1 Then

                        f.chiffre3.Text = chiffre3g
                        f.chiffre4.Text = chiffre1d

                    Else

                        f.chiffre3.Text = chiffre1d
                        f.chiffre4.Text = chiffre3g


                    End If
                    f.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then

                        f.chiffre3.Text = chiffre3g
                        f.chiffre4.Text = chiffre1d

                    Else

                        f.chiffre3.Text = chiffre1d
                        f.chiffre4.Text = chiffre3g

                    End If
                    f.signe2.Text = ":"

                End If
            End If

            ' Row 3 pairs the lower neighbour's h value with this tile's chiffre1b.
            If trh1 = 1 Then


                If operation = 1 Then

                    f.chiffre5.Text = chiffre4h
                    f.chiffre6.Text = chiffre1b
                    f.signe3.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre4h > chiffre1b Then

                        f.chiffre5.Text = chiffre4h
                        f.chiffre6.Text = chiffre1b

                    Else

                        f.chiffre5.Text = chiffre1b
                        f.chiffre6.Text = chiffre4h

                    End If
                    f.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd + 1)
                    If mul = 1 Then

                        f.chiffre5.Text = chiffre4h
                        f.chiffre6.Text = chiffre1b

                    Else

                        f.chiffre5.Text = chiffre1b
                        f.chiffre6.Text = chiffre4h


                    End If
                    f.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then

                        f.chiffre5.Text = chiffre4h
                        f.chiffre6.Text = chiffre1b

                    Else

                        f.chiffre5.Text = chiffre1b
                        f.chiffre6.Text = chiffre4h

                    End If
                    f.signe3.Text = ":"

                End If
            End If

            ' A missing side neighbour turns row 2 into "/" placeholders and disables its answer
            ' box so it cannot be filled in.
            If trd1 = 0 Then
                f.chiffre3.Text = "/"
                f.chiffre4.Text = "/"
                f.resultat2.Text = "/"
                f.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                f.chiffre5.Text = "/"
                f.chiffre6.Text = "/"
                f.resultat3.Text = "/"
                f.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are empty, that is, when the
            ' form holds a single operation.
            If trd1 = 0 And trh1 = 0 Then
                f.total.Text = "/"
                f.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row's operand labels get nombrechiffre
            ' followed by " x". Row 1 always gets them, and rows 2 and 3 only when their neighbour
            ' was found.
            If chiffremultiple = 1 Then

                f.m1.Text = nombrechiffre & " x"
                f.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then

                    f.m3.Text = nombrechiffre & " x"
                    f.m4.Text = nombrechiffre & " x"

                End If

                If trh1 = 1 Then

                    f.m5.Text = nombrechiffre & " x"
                    f.m6.Text = nombrechiffre & " x"

                End If

            End If

        End If

        'triangle gauche

        If trg1 = 0 Then

            ' Case 2 runs only when case 1 found no anchor. It mirrors case 1, with the tile now
            ' expected to sit 30 pixels left of a placed anchor.
            For i1 = 1 To 61 Step 1
                For i2 = 2 To 6 Step 2
                    triangle = "triangle" & i1 & "_" & i2

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' The anchor now touches the tile's right side, so the anchor's g
                                ' edge is read.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Window of ±10 around (anchor.Left - 30, anchor.Top). Example:
                                ' anchor at Left 260, Top 100 and tile dropped at Left 225, Top
                                ' 104 gives differences of -5 and 4, so the tile snaps to Left
                                ' 230, Top 100.
                                If triangle12_5.Top - ctrl.Top <= 10 And triangle12_5.Top - ctrl.Top >= -10 And triangle12_5.Left - (ctrl.Left - 30) <= 10 And triangle12_5.Left - (ctrl.Left - 30) >= -10 Then

                                    ' The g edge must have colour 2 or 4, the same rule as the
                                    ' side-neighbour test in case 1.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle12_5.Top = ctrl.Top
                                        triangle12_5.Left = ctrl.Left - 30
                                        triangle12_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this case, and nothing in this
                                        ' handler reads it back.
                                        gauche = 1
                                    Else
                                        ' This rejection runs before any snap, so the tile is
                                        ' still enabled and only its position needs restoring.
                                        triangle12_5.Top = triangle12_2.Top
                                        triangle12_5.Left = triangle12_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next
                Next
            Next

            'case triangle centre triangle12(2) et droit triangle12(1)

            'triangle central centre

            If trg2 = 1 Then

                ' After the snap, tile.Left - 30 points at a second placed tile, at anchor.Left -
                ' 60. Its d edge is read.
                For i3 = 1 To 61 Step 1
                    For i4 = 2 To 6 Step 2
                        triangle2 = "triangle" & i3 & "_" & i4

                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Exact equality again relies on the snap done just above.
                                    If triangle12_5.Left - 30 = ctrl2.Left And triangle12_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else

                                            triangle12_5.Top = triangle12_2.Top
                                            triangle12_5.Left = triangle12_2.Left
                                            triangle12_5.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'triangle central droit
            If trg2 = 1 Then
                ' Lower-neighbour search, identical to case 1. It writes to the same chiffre4h
                ' field, with trh2 as its flag.
                For i5 = 1 To 61 Step 1
                    For i6 = 2 To 6 Step 2
                        triangle3 = "triangle" & i5 & "_" & i6

                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    ' The offset of 53 is the same one used in case 1, so the same
                                    ' column rule applies.
                                    If triangle12_5.Top + 53 = ctrl3.Top And triangle12_5.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else

                                            triangle12_5.Top = triangle12_2.Top
                                            triangle12_5.Left = triangle12_2.Left

                                            triangle12_5.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            'triangle de droit

            For i7 = 1 To 61 Step 1
                ' Same overlap scan as in case 1. Its Exit Sub also skips the f2 form and the
                ' counter.
                For i8 = 1 To 5 Step 2
                    triangle4 = "triangle" & i7 & "_" & i8

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then


                                If triangle12_5.Top = ctrl4.Top And triangle12_5.Left = ctrl4.Left And ctrl4.Name <> "triangle12_5" Then

                                    triangle12_5.Enabled = True
                                    triangle12_5.Top = triangle12_2.Top
                                    triangle12_5.Left = triangle12_2.Left
                                    triangle12_5.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Case 2's form. Row 1 pairs the anchor's g value with chiffre1d, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4h with chiffre1b.
            If trg2 = 1 Then
                f2 = New calculseul
                f2.Show()
                If operation = 1 Then
                    f2.chiffre1.Text = chiffre2g
                    f2.chiffre2.Text = chiffre1d
                    f2.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' Larger operand first, so the subtraction never goes negative. Equal
                        ' values take the Else branch with no visible difference.
                        If chiffre2g > chiffre1d Then
                            f2.chiffre1.Text = chiffre2g
                            f2.chiffre2.Text = chiffre1d
                        Else
                            f2.chiffre1.Text = chiffre1d
                            f2.chiffre2.Text = chiffre2g
                        End If
                        f2.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            ' Same 1-or-2 draw as in case 1, choosing the operand order for
                            ' multiplication.
                            mul = Int(2 * Rnd + 1)
                            If mul = 1 Then
                                f2.chiffre1.Text = chiffre2g
                                f2.chiffre2.Text = chiffre1d
                            Else
                                f2.chiffre1.Text = chiffre1d
                                f2.chiffre2.Text = chiffre2g
                            End If
                            f2.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    f2.chiffre1.Text = chiffre2g
                                    f2.chiffre2.Text = chiffre1d
                                Else
                                    f2.chiffre1.Text = chiffre1d
                                    f2.chiffre2.Text = chiffre2g
                                End If
                                f2.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        f2.chiffre3.Text = chiffre3d
                        f2.chiffre4.Text = chiffre1g
                        f2.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                f2.chiffre3.Text = chiffre3d
                                f2.chiffre4.Text = chiffre1g
                            Else
                                f2.chiffre3.Text = chiffre1g
                                f2.chiffre4.Text = chiffre3d
                            End If
                            f2.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd + 1)
                                If mul = 1 Then
                                    f2.chiffre3.Text = chiffre3d
                                    f2.chiffre4.Text = chiffre1g
                                Else
                                    f2.chiffre3.Text = chiffre1g
                                    f2.chiffre4.Text = chiffre3d
                                End If
                                f2.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        f2.chiffre3.Text = chiffre3d
                                        f2.chiffre4.Text = chiffre1g
                                    Else
                                        f2.chiffre3.Text = chiffre1g
                                        f2.chiffre4.Text = chiffre3d
                                    End If
                                    f2.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        f2.chiffre5.Text = chiffre4h
                        f2.chiffre6.Text = chiffre1b
                        f2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                f2.chiffre5.Text = chiffre4h
                                f2.chiffre6.Text = chiffre1b
                            Else
                                f2.chiffre5.Text = chiffre1b
                                f2.chiffre6.Text = chiffre4h
                            End If
                            f2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd + 1)
                                If mul = 1 Then
                                    f2.chiffre5.Text = chiffre4h
                                    f2.chiffre6.Text = chiffre1b
                                Else
                                    f2.chiffre5.Text = chiffre1b
                                    f2.chiffre6.Text = chiffre4h
                                End If
                                f2.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        f2.chiffre5.Text = chiffre4h
                                        f2.chiffre6.Text = chiffre1b
                                    Else
                                        f2.chiffre5.Text = chiffre1b
                                        f2.chiffre6.Text = chiffre4h
                                    End If
                                    f2.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' The same placeholder and disabling rules as case 1, driven by this case's own
                ' flags.
                If trd2 = 0 Then
                    f2.chiffre3.Text = "/"
                    f2.chiffre4.Text = "/"
                    f2.resultat2.Text = "/"
                    f2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    f2.chiffre5.Text = "/"
                    f2.chiffre6.Text = "/"
                    f2.resultat3.Text = "/"
                    f2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    f2.total.Text = "/"
                    f2.total.Enabled = False
                End If

                ' The same m-label rule as case 1: row 1 always, and rows 2 and 3 only when their
                ' flags are set.
                If chiffremultiple = 1 Then

                    f2.m1.Text = nombrechiffre & " x"
                    f2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then

                        f2.m3.Text = nombrechiffre & " x"
                        f2.m4.Text = nombrechiffre & " x"

                    End If

                    If trh2 = 1 Then

                        f2.m5.Text = nombrechiffre & " x"
                        f2.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If

        End If

        'triangle gauche
        If trg1 = 0 And trg2 = 0 Then

            ' Case 3 runs only when neither side case found an anchor. The tile is now expected to
            ' sit directly above a placed tile.
            For i1 = 1 To 61 Step 1
                For i2 = 2 To 6 Step 2
                    triangle = "triangle" & i1 & "_" & i2

                    For Each ctrl In Me.Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                ' The anchor is below the tile, so its h edge is read and later
                                ' paired with this tile's chiffre1b.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The expression is near 0 when the tile's Top is about anchor.Top
                                ' - 53. Example: anchor.Top 300 and tile Top 250 gives 250 - 300 +
                                ' 53 = 3, inside ±10, with Left within 10 of the anchor's Left.
                                If triangle12_5.Top - ctrl.Top + 53 <= 10 And triangle12_5.Top - ctrl.Top + 53 >= -10 And triangle12_5.Left - ctrl.Left <= 10 And triangle12_5.Left - ctrl.Left >= -10 Then
                                    ' The h edge must have colour 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        ' Snaps to exactly 53 above the anchor, in the same
                                        ' column, so that the exact side-neighbour tests that
                                        ' follow can match.
                                        triangle12_5.Top = ctrl.Top - 53
                                        triangle12_5.Left = ctrl.Left
                                        triangle12_5.Enabled = False
                                        trg3 = 1


                                    Else

                                        ' A wrong colour here happens before any snap, so the tile
                                        ' is returned without changing Enabled.
                                        triangle12_5.Top = triangle12_2.Top
                                        triangle12_5.Left = triangle12_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Looks for a placed tile 30 pixels left of the snapped tile and reads its d edge into
            ' chiffre3d.
            If trg3 = 1 Then
                'triangle central centre

                For i3 = 1 To 61 Step 1
                    For i4 = 2 To 6 Step 2
                        triangle2 = "triangle" & i3 & "_" & i4

                        For Each ctrl2 In Me.Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle12_5.Left - 30 = ctrl2.Left And triangle12_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else

                                            triangle12_5.Top = triangle12_2.Top
                                            triangle12_5.Left = triangle12_2.Left
                                            triangle12_5.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Looks for a placed tile 30 pixels right of the snapped tile with colour 2 or 4 on
            ' its g edge. A match also sets trd3.
            If trg3 = 1 Then


                'triangle central droit

                For i5 = 1 To 61 Step 1
                    For i6 = 2 To 6 Step 2
                        triangle3 = "triangle" & i5 & "_" & i6

                        For Each ctrl3 In Me.Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle12_5.Left + 30 = ctrl3.Left And triangle12_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else

                                            triangle12_5.Top = triangle12_2.Top
                                            triangle12_5.Left = triangle12_2.Left
                                            triangle12_5.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            'triangle de droit

            For i7 = 1 To 61 Step 1
                ' Same overlap scan as in the other cases, run after case 3's snap.
                For i8 = 1 To 5 Step 2
                    triangle4 = "triangle" & i7 & "_" & i8

                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then


                                If triangle12_5.Top = ctrl4.Top And triangle12_5.Left = ctrl4.Left And ctrl4.Name <> "triangle12_5" Then

                                    triangle12_5.Enabled = True
                                    triangle12_5.Top = triangle12_2.Top
                                    triangle12_5.Left = triangle12_2.Left
                                    triangle12_5.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Case 3's form. Row 1 pairs the anchor's h value with this tile's chiffre1b, and row
            ' 2 pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then
                f3 = New calculseul
                f3.Show()
                If operation = 1 Then
                    f3.chiffre1.Text = chiffre2h
                    f3.chiffre2.Text = chiffre1b
                    f3.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' Larger operand first, as in the other subtraction rows.
                        If chiffre2h > chiffre1b Then
                            f3.chiffre1.Text = chiffre2h
                            f3.chiffre2.Text = chiffre1b
                        Else
                            f3.chiffre1.Text = chiffre1b
                            f3.chiffre2.Text = chiffre2h
                        End If
                        f3.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int(2 * Rnd + 1)
                            If mul = 1 Then
                                f3.chiffre1.Text = chiffre2h
                                f3.chiffre2.Text = chiffre1b
                            Else
                                f3.chiffre1.Text = chiffre1b
                                f3.chiffre2.Text = chiffre2h
                            End If
                            f3.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2h > chiffre1b Then
                                    f3.chiffre1.Text = chiffre2h
                                    f3.chiffre2.Text = chiffre1b
                                Else
                                    f3.chiffre1.Text = chiffre1b
                                    f3.chiffre2.Text = chiffre2h
                                End If
                                f3.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row 2 uses chiffre3d, the value set by the left-side search.
                If trd3 = 1 Then
                    If operation = 1 Then
                        f3.chiffre3.Text = chiffre3d
                        f3.chiffre4.Text = chiffre1g
                        f3.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                f3.chiffre3.Text = chiffre3d
                                f3.chiffre4.Text = chiffre1g
                            Else
                                f3.chiffre3.Text = chiffre1g
                                f3.chiffre4.Text = chiffre3d
                            End If
                            f3.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd + 1)
                                If mul = 1 Then
                                    f3.chiffre3.Text = chiffre3d
                                    f3.chiffre4.Text = chiffre1g
                                Else
                                    f3.chiffre3.Text = chiffre1g
                                    f3.chiffre4.Text = chiffre3d
                                End If
                                f3.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        f3.chiffre3.Text = chiffre3d
                                        f3.chiffre4.Text = chiffre1g
                                    Else
                                        f3.chiffre3.Text = chiffre1g
                                        f3.chiffre4.Text = chiffre3d
                                    End If
                                    f3.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        f3.chiffre5.Text = chiffre4h
                        f3.chiffre6.Text = chiffre1b
                        f3.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                f3.chiffre5.Text = chiffre4h
                                f3.chiffre6.Text = chiffre1b
                            Else
                                f3.chiffre5.Text = chiffre1b
                                f3.chiffre6.Text = chiffre4h
                            End If
                            f3.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int(2 * Rnd + 1)
                                If mul = 1 Then
                                    f3.chiffre5.Text = chiffre4h
                                    f3.chiffre6.Text = chiffre1b
                                Else
                                    f3.chiffre5.Text = chiffre1b
                                    f3.chiffre6.Text = chiffre4h
                                End If
                                f3.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        f3.chiffre5.Text = chiffre4h
                                        f3.chiffre6.Text = chiffre1b
                                    Else
                                        f3.chiffre5.Text = chiffre1b
                                        f3.chiffre6.Text = chiffre4h
                                    End If
                                    f3.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Placeholders for rows with no matching neighbour, as in the other cases.
                If trd3 = 0 Then
                    f3.chiffre3.Text = "/"
                    f3.chiffre4.Text = "/"
                    f3.resultat2.Text = "/"
                    f3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    f3.chiffre5.Text = "/"
                    f3.chiffre6.Text = "/"
                    f3.resultat3.Text = "/"
                    f3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    f3.total.Text = "/"
                    f3.total.Enabled = False
                End If

                ' The m labels follow the same rule as in the other cases.
                If chiffremultiple = 1 Then

                    f3.m1.Text = nombrechiffre & " x"
                    f3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then

                        f3.m3.Text = nombrechiffre & " x"
                        f3.m4.Text = nombrechiffre & " x"

                    End If

                    If trh3 = 1 Then

                        f3.m5.Text = nombrechiffre & " x"
                        f3.m6.Text = nombrechiffre & " x"

                    End If

                End If

            End If

        End If

        ' The shared counter goes up once per successful placement, whichever case matched. Early
        ' exits on rejection or overlap never reach this line, so they are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

        ' No case found an anchor within its window, so the tile returns to triangle12_2's
        ' position. It stays enabled because no snap disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle12_5.Top = triangle12_2.Top
            triangle12_5.Left = triangle12_2.Left

        End If

    End Sub
End Class
