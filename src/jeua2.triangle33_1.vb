' Handles dropping the tile triangle33_1 onto a board of tiles held in Panel1. Tiles are found by
' building names of the form "triangleN_M" and comparing them with each control's Name. A control
' with Enabled = False counts as a placed tile, and this handler sets the same mark when it snaps
' its own tile into place. Data moves between this handler and the helpers couleur_triangle and
' chiffrage only through shared form fields. So couleur1 or chiffre must be set before each call,
' and couleur or chiffred/chiffreg/chiffreh are read after it. Successful placements build a
' calculseul window from the gathered numbers and the shared operation, chiffremultiple and
' nombrechiffre settings, and update compteurtriangle.
Partial Public Class jeua2
    Inherits Form


    ''' <summary>
    ''' Handles the release of tile 33, face 1. A right click swaps it to face 2. On any other
    ''' release the handler tries to attach the tile to a placed tile, in a fixed order: right of an
    ''' anchor, then left of one, then above one. After attaching it checks the other touching edges
    ''' and refuses a spot that is already taken. It then opens one exercise window and adds one to
    ''' the tile counter. Every refused placement sends the tile back to triangle33_2's position and
    ''' leaves before the counter is touched.
    ''' </summary>
    Private Sub triangle33_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle33_1.MouseUpEvent
        ' A right release only flips the tile to its other face, brought to the front, and leaves
        ' before any flag is reset or any placement is tried. No shared field changes on this
        ' path.
        If e.button = 2 Then
            triangle33_1.Visible = False
            triangle33_2.Visible = True
            triangle33_2.BringToFront()
            Exit Sub
        End If
        ' A left release ends the drag. The placement logic below runs for any button but the right
        ' one.
        If e.button = 1 Then _mouseDown = False
        ' All nine flags are cleared on every release because later blocks and the final counter
        ' test read only them. The trg flags record which attachment mode succeeded: 1 beside an
        ' anchor on its right, 2 on its left, 3 above it. The trd and trh flags record whether a
        ' side or lower neighbour was also found. A value left over from an earlier release would
        ' open a window or bump the counter wrongly.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own fixed edge numbers. chiffre1g is paired with the left anchor's
        ' value, chiffre1d with the side-neighbour values in modes 1 and 2 and with the left
        ' anchor in mode 2, and chiffre1b with every value taken from a tile below. The first
        ' comparison in mode 3 also uses chiffre1b.
        chiffre1g = 9
        chiffre1d = 6
        chiffre1b = 9
        ' Only names with an even second index (_2, _4, _6) are built, so triangle33_1 itself can
        ' never be chosen as its own anchor. Every one of the 61 × 3 names is compared against
        ' every control in Panel1. A name that matches no control is simply skipped.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed tiles count as anchors. A placed tile must also have its top
                        ' above socle1's top by more than the height of triangle1_1, so tiles
                        ' sitting that low are never used as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle". For
                            ' "triangle12_4" this gives "12_4", so couleur1 becomes "coul12_4d".
                            ' couleur_triangle runs after couleur1 is set, and the test below
                            ' reads couleur once it returns.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop position must be within ±10 px, on both axes, of the spot
                            ' 30 px right of the anchor. Example: anchor at Left 200, Top 100; the
                            ' tile dropped at Left 237, Top 95 gives 237 − 230 = 7 and 95 − 100 =
                            ' −5, both in range, so it snaps to Left 230, Top 100.
                            If triangle33_1.Top - ctrl.Top <= 10 And triangle33_1.Top - ctrl.Top >= -10 And triangle33_1.Left - (ctrl.Left + 30) <= 10 And triangle33_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's edge colour must be 1 or 4 to accept a tile on this
                                ' side. Any other value sends the tile back to triangle33_2's spot
                                ' and exits at once, so the left and above attempts are never
                                ' tried for this drop.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the name placed in chiffre and leaves its
                                    ' result in chiffred. That result is kept as chiffre2d, the
                                    ' anchor's number for the first row of the exercise.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile is set to exact coordinates because the neighbour
                                    ' and occupancy checks below compare positions with = rather
                                    ' than a window. Disabling it marks it as placed in the same
                                    ' way the anchors are marked.
                                    triangle33_1.Top = ctrl.Top
                                    triangle33_1.Left = ctrl.Left + 30
                                    triangle33_1.Enabled = False
                                    ' The scan does not stop after a match. A later anchor also
                                    ' within range of the new position would snap the tile again
                                    ' and overwrite chiffre2d.
                                    trg1 = 1
                                Else
                                    triangle33_1.Top = triangle33_2.Top
                                    triangle33_1.Left = triangle33_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Once attached, the handler looks for a placed tile exactly 30 px further right on the
        ' same row. Example: the tile snapped to Left 230, Top 100 pairs only with a tile at Left
        ' 260, Top 100. This search has no socle1 height filter.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's "g" edge colour is looked up here, in the same
                                ' way as the anchor's "d" colour above.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle33_1.Left + 30 = ctrl2.Left And triangle33_1.Top = ctrl2.Top Then
                                    ' The right neighbour's facing edge must have colour 3 or 4.
                                    ' Its number, from chiffreg, becomes chiffre3g for the second
                                    ' row.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle33_1.Top = triangle33_2.Top
                                        triangle33_1.Left = triangle33_2.Left
                                        ' The tile was disabled when it snapped, so a rejection
                                        ' re-enables it. Without this it would return to its
                                        ' resting spot still marked as placed.
                                        triangle33_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The tile below must start exactly 53 px lower in the same column. Example: a tile at Top
        ' 100, Left 230 pairs only with one at Top 153, Left 230.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle33_1.Top + 53 = ctrl3.Top And triangle33_1.Left = ctrl3.Left Then
                                    ' The lower tile's "h" edge colour must be 2 or 4. Its number
                                    ' becomes chiffre4h, which is shared with mode 2's
                                    ' lower-neighbour search.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle33_1.Top = triangle33_2.Top
                                        triangle33_1.Left = triangle33_2.Left
                                        triangle33_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This occupancy check scans the odd-indexed faces (_1, _3, _5) for a placed tile at
        ' exactly the same Top and Left. The Name test excludes this tile, which is now disabled
        ' and in that set. The check runs even when no anchor was found, and on a hit it exits
        ' before the left and above attempts.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Only an exact coordinate match counts. A tile resting a few pixels
                            ' off the same spot does not block the placement.
                            If triangle33_1.Top = ctrl4.Top And triangle33_1.Left = ctrl4.Left And ctrl4.Name <> "triangle33_1" Then
                                ' The tile is re-enabled and sent back, so it can be dragged
                                ' again. The exit also skips the window and the counter.
                                triangle33_1.Enabled = True
                                triangle33_1.Top = triangle33_2.Top
                                triangle33_1.Left = triangle33_2.Left
                                triangle33_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul window is created for each successful placement. Show is not modal, so
        ' the handler keeps running and fills the window's fields while it is already visible.
        If trg1 = 1 Then
            Dim Fcalculseul As New calculseul
            Fcalculseul.Show()
            ' operation chooses the sign. For subtraction and division the larger number is put
            ' first. Example: chiffre2d = 4 and chiffre1g = 9 with operation 2 gives "9 − 4". Any
            ' value outside 1 to 4 leaves the first row's numbers and sign unset.
            If operation = 1 Then
                Fcalculseul.chiffre1.Text = chiffre2d
                Fcalculseul.chiffre2.Text = chiffre1g
                Fcalculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    Fcalculseul.chiffre1.Text = chiffre2d
                    Fcalculseul.chiffre2.Text = chiffre1g
                Else
                    Fcalculseul.chiffre1.Text = chiffre1g
                    Fcalculseul.chiffre2.Text = chiffre2d
                End If
                Fcalculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3), and Int gives 1
                ' or 2 with equal odds. That value picks which factor is shown first. Randomize
                ' reseeds from the system timer before each draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    Fcalculseul.chiffre1.Text = chiffre2d
                    Fcalculseul.chiffre2.Text = chiffre1g
                Else
                    Fcalculseul.chiffre1.Text = chiffre1g
                    Fcalculseul.chiffre2.Text = chiffre2d
                End If
                Fcalculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    Fcalculseul.chiffre1.Text = chiffre2d
                    Fcalculseul.chiffre2.Text = chiffre1g
                Else
                    Fcalculseul.chiffre1.Text = chiffre1g
                    Fcalculseul.chiffre2.Text = chiffre2d
                End If
                Fcalculseul.signe1.Text = ":"
            End If
            ' The second row is filled only when a right neighbour was found. It pairs the
            ' neighbour's chiffre3g with this tile's chiffre1d under the same operation rules as
            ' the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    Fcalculseul.chiffre3.Text = chiffre3g
                    Fcalculseul.chiffre4.Text = chiffre1d
                    Fcalculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        Fcalculseul.chiffre3.Text = chiffre3g
                        Fcalculseul.chiffre4.Text = chiffre1d
                    Else
                        Fcalculseul.chiffre3.Text = chiffre1d
                        Fcalculseul.chiffre4.Text = chiffre3g
                    End If
                    Fcalculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Fcalculseul.chiffre3.Text = chiffre3g
                        Fcalculseul.chiffre4.Text = chiffre1d
                    Else
                        Fcalculseul.chiffre3.Text = chiffre1d
                        Fcalculseul.chiffre4.Text = chiffre3g
                    End If
                    Fcalculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        Fcalculseul.chiffre3.Text = chiffre3g
                        Fcalculseul.chiffre4.Text = chiffre1d
                    Else
                        Fcalculseul.chiffre3.Text = chiffre1d
                        Fcalculseul.chiffre4.Text = chiffre3g
                    End If
                    Fcalculseul.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the lower neighbour's chiffre4h with this tile's chiffre1b and
            ' is filled only when trh1 was set.
            If trh1 = 1 Then
                If operation = 1 Then
                    Fcalculseul.chiffre5.Text = chiffre4h
                    Fcalculseul.chiffre6.Text = chiffre1b
                    Fcalculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        Fcalculseul.chiffre5.Text = chiffre4h
                        Fcalculseul.chiffre6.Text = chiffre1b
                    Else
                        Fcalculseul.chiffre5.Text = chiffre1b
                        Fcalculseul.chiffre6.Text = chiffre4h
                    End If
                    Fcalculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Fcalculseul.chiffre5.Text = chiffre4h
                        Fcalculseul.chiffre6.Text = chiffre1b
                    Else
                        Fcalculseul.chiffre5.Text = chiffre1b
                        Fcalculseul.chiffre6.Text = chiffre4h
                    End If
                    Fcalculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        Fcalculseul.chiffre5.Text = chiffre4h
                        Fcalculseul.chiffre6.Text = chiffre1b
                    Else
                        Fcalculseul.chiffre5.Text = chiffre1b
                        Fcalculseul.chiffre6.Text = chiffre4h
                    End If
                    Fcalculseul.signe3.Text = ":"
                End If
            End If
            ' Rows with no neighbour show "/" in both number fields and in their result box. The
            ' result box is also disabled, so it cannot be filled in.
            If trd1 = 0 Then
                Fcalculseul.chiffre3.Text = "/"
                Fcalculseul.chiffre4.Text = "/"
                Fcalculseul.resultat2.Text = "/"
                Fcalculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                Fcalculseul.chiffre5.Text = "/"
                Fcalculseul.chiffre6.Text = "/"
                Fcalculseul.resultat3.Text = "/"
                Fcalculseul.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing. With a single row
            ' there is nothing to add up.
            If trd1 = 0 And trh1 = 0 Then
                Fcalculseul.total.Text = "/"
                Fcalculseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each active row's number labels get nombrechiffre
            ' followed by " x". m1 and m2 are always labelled, and the others only for rows that
            ' exist.
            If chiffremultiple = 1 Then
                Fcalculseul.m1.Text = nombrechiffre & " x"
                Fcalculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    Fcalculseul.m3.Text = nombrechiffre & " x"
                    Fcalculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    Fcalculseul.m5.Text = nombrechiffre & " x"
                    Fcalculseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Left attachment is tried only when the right-side attempt found no anchor. The window is
        ' centred 30 px left of the anchor. Example: anchor at Left 200, Top 100; a drop at Left
        ' 165, Top 108 gives 165 − 170 = −5 and 8, both in range, so the tile snaps to Left 170,
        ' Top 100.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle33_1.Top - ctrl.Top <= 10 And triangle33_1.Top - ctrl.Top >= -10 And triangle33_1.Left - (ctrl.Left - 30) <= 10 And triangle33_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The anchor's "g" edge colour must be 3 or 4. Its number
                                    ' becomes chiffre2g, which is compared with this tile's
                                    ' chiffre1d in the first row.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle33_1.Top = ctrl.Top
                                        triangle33_1.Left = ctrl.Left - 30
                                        triangle33_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, and nothing in
                                        ' this handler resets it.
                                        gauche = 1
                                    Else
                                        triangle33_1.Top = triangle33_2.Top
                                        triangle33_1.Left = triangle33_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' With the tile now left of its anchor, the side neighbour is searched exactly 30 px
            ' further left. Its "d" edge colour must be 1 or 4, and its number goes into
            ' chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle33_1.Left - 30 = ctrl2.Left And triangle33_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle33_1.Top = triangle33_2.Top
                                            triangle33_1.Left = triangle33_2.Left
                                            triangle33_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The search below runs the same way as in mode 1: exactly 53 px lower, colour 2 or 4,
            ' result in chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle33_1.Top + 53 = ctrl3.Top And triangle33_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle33_1.Top = triangle33_2.Top
                                            triangle33_1.Left = triangle33_2.Left
                                            triangle33_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same exact-position occupancy check as in mode 1, now run for the
            ' left-attached position. When no left anchor was found, it tests the raw drop
            ' position instead.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle33_1.Top = ctrl4.Top And triangle33_1.Left = ctrl4.Left And ctrl4.Name <> "triangle33_1" Then
                                    triangle33_1.Enabled = True
                                    triangle33_1.Top = triangle33_2.Top
                                    triangle33_1.Left = triangle33_2.Left
                                    triangle33_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The window for a left attachment pairs chiffre2g with chiffre1d. The second row
            ' pairs chiffre3d with chiffre1g. The third row uses the same lower pairing as mode 1.
            If trg2 = 1 Then
                Dim Fcalculseul2 As New calculseul
                Fcalculseul2.Show()
                If operation = 1 Then
                    Fcalculseul2.chiffre1.Text = chiffre2g
                    Fcalculseul2.chiffre2.Text = chiffre1d
                    Fcalculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        Fcalculseul2.chiffre1.Text = chiffre2g
                        Fcalculseul2.chiffre2.Text = chiffre1d
                    Else
                        Fcalculseul2.chiffre1.Text = chiffre1d
                        Fcalculseul2.chiffre2.Text = chiffre2g
                    End If
                    Fcalculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Fcalculseul2.chiffre1.Text = chiffre2g
                        Fcalculseul2.chiffre2.Text = chiffre1d
                    Else
                        Fcalculseul2.chiffre1.Text = chiffre1d
                        Fcalculseul2.chiffre2.Text = chiffre2g
                    End If
                    Fcalculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        Fcalculseul2.chiffre1.Text = chiffre2g
                        Fcalculseul2.chiffre2.Text = chiffre1d
                    Else
                        Fcalculseul2.chiffre1.Text = chiffre1d
                        Fcalculseul2.chiffre2.Text = chiffre2g
                    End If
                    Fcalculseul2.signe1.Text = ":"
                End If
                ' The row is filled only if a neighbour on the far left was accepted.
                If trd2 = 1 Then
                    If operation = 1 Then
                        Fcalculseul2.chiffre3.Text = chiffre3d
                        Fcalculseul2.chiffre4.Text = chiffre1g
                        Fcalculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            Fcalculseul2.chiffre3.Text = chiffre3d
                            Fcalculseul2.chiffre4.Text = chiffre1g
                        Else
                            Fcalculseul2.chiffre3.Text = chiffre1g
                            Fcalculseul2.chiffre4.Text = chiffre3d
                        End If
                        Fcalculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Fcalculseul2.chiffre3.Text = chiffre3d
                            Fcalculseul2.chiffre4.Text = chiffre1g
                        Else
                            Fcalculseul2.chiffre3.Text = chiffre1g
                            Fcalculseul2.chiffre4.Text = chiffre3d
                        End If
                        Fcalculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            Fcalculseul2.chiffre3.Text = chiffre3d
                            Fcalculseul2.chiffre4.Text = chiffre1g
                        Else
                            Fcalculseul2.chiffre3.Text = chiffre1g
                            Fcalculseul2.chiffre4.Text = chiffre3d
                        End If
                        Fcalculseul2.signe2.Text = ":"
                    End If
                End If
                ' The row is filled only if a tile exactly below was accepted. chiffre4h was
                ' written by this mode's own search.
                If trh2 = 1 Then
                    If operation = 1 Then
                        Fcalculseul2.chiffre5.Text = chiffre4h
                        Fcalculseul2.chiffre6.Text = chiffre1b
                        Fcalculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            Fcalculseul2.chiffre5.Text = chiffre4h
                            Fcalculseul2.chiffre6.Text = chiffre1b
                        Else
                            Fcalculseul2.chiffre5.Text = chiffre1b
                            Fcalculseul2.chiffre6.Text = chiffre4h
                        End If
                        Fcalculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Fcalculseul2.chiffre5.Text = chiffre4h
                            Fcalculseul2.chiffre6.Text = chiffre1b
                        Else
                            Fcalculseul2.chiffre5.Text = chiffre1b
                            Fcalculseul2.chiffre6.Text = chiffre4h
                        End If
                        Fcalculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            Fcalculseul2.chiffre5.Text = chiffre4h
                            Fcalculseul2.chiffre6.Text = chiffre1b
                        Else
                            Fcalculseul2.chiffre5.Text = chiffre1b
                            Fcalculseul2.chiffre6.Text = chiffre4h
                        End If
                        Fcalculseul2.signe3.Text = ":"
                    End If
                End If
                ' The placeholder and disabling rules match those in mode 1, now driven by trd2
                ' and trh2.
                If trd2 = 0 Then
                    Fcalculseul2.chiffre3.Text = "/"
                    Fcalculseul2.chiffre4.Text = "/"
                    Fcalculseul2.resultat2.Text = "/"
                    Fcalculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    Fcalculseul2.chiffre5.Text = "/"
                    Fcalculseul2.chiffre6.Text = "/"
                    Fcalculseul2.resultat3.Text = "/"
                    Fcalculseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    Fcalculseul2.total.Text = "/"
                    Fcalculseul2.total.Enabled = False
                End If
                ' As in mode 1, the labels m3 to m6 are set only for rows that were actually
                ' filled.
                If chiffremultiple = 1 Then
                    Fcalculseul2.m1.Text = nombrechiffre & " x"
                    Fcalculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        Fcalculseul2.m3.Text = nombrechiffre & " x"
                        Fcalculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        Fcalculseul2.m5.Text = nombrechiffre & " x"
                        Fcalculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Attachment above an anchor is tried only after both side attempts failed. The test
        ' requires Top to be about 53 px above the anchor's top and Left to be about equal.
        ' Example: anchor at Top 300, Left 120; a drop at Top 250, Left 125 gives 250 − 300 + 53 =
        ' 3 and 5, both in range, so the tile snaps to Top 247, Left 120.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle33_1.Top - ctrl.Top + 53 <= 10 And triangle33_1.Top - ctrl.Top + 53 >= -10 And triangle33_1.Left - ctrl.Left <= 10 And triangle33_1.Left - ctrl.Left >= -10 Then
                                    ' The anchor's "h" edge colour must be 2 or 4. Its number
                                    ' becomes chiffre2h, which is compared with this tile's
                                    ' chiffre1b.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The tile snaps exactly 53 px above the anchor so that
                                        ' the exact-equality neighbour checks that follow line up.
                                        triangle33_1.Top = ctrl.Top - 53
                                        triangle33_1.Left = ctrl.Left
                                        triangle33_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle33_1.Top = triangle33_2.Top
                                        triangle33_1.Left = triangle33_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' For the raised tile, a neighbour exactly 30 px to the left is accepted when its "d"
            ' colour is 1 or 4. Its number goes into chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle33_1.Left - 30 = ctrl2.Left And triangle33_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle33_1.Top = triangle33_2.Top
                                            triangle33_1.Left = triangle33_2.Left
                                            triangle33_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A neighbour exactly 30 px to the right is accepted when its "g" colour is 3 or 4.
            ' This also sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle33_1.Left + 30 = ctrl3.Left And triangle33_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle33_1.Top = triangle33_2.Top
                                            triangle33_1.Left = triangle33_2.Left
                                            triangle33_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the occupancy check for the raised position. It is also the final check
            ' before a mode-3 window opens.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle33_1.Top = ctrl4.Top And triangle33_1.Left = ctrl4.Left And ctrl4.Name <> "triangle33_1" Then
                                    triangle33_1.Enabled = True
                                    triangle33_1.Top = triangle33_2.Top
                                    triangle33_1.Left = triangle33_2.Left
                                    triangle33_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The window for the above attachment pairs chiffre2h with chiffre1b in its first row.
            ' Its second row pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then
                Dim Fcalculseul3 As New calculseul
                Fcalculseul3.Show()
                If operation = 1 Then
                    Fcalculseul3.chiffre1.Text = chiffre2h
                    Fcalculseul3.chiffre2.Text = chiffre1b
                    Fcalculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        Fcalculseul3.chiffre1.Text = chiffre2h
                        Fcalculseul3.chiffre2.Text = chiffre1b
                    Else
                        Fcalculseul3.chiffre1.Text = chiffre1b
                        Fcalculseul3.chiffre2.Text = chiffre2h
                    End If
                    Fcalculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Fcalculseul3.chiffre1.Text = chiffre2h
                        Fcalculseul3.chiffre2.Text = chiffre1b
                    Else
                        Fcalculseul3.chiffre1.Text = chiffre1b
                        Fcalculseul3.chiffre2.Text = chiffre2h
                    End If
                    Fcalculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        Fcalculseul3.chiffre1.Text = chiffre2h
                        Fcalculseul3.chiffre2.Text = chiffre1b
                    Else
                        Fcalculseul3.chiffre1.Text = chiffre1b
                        Fcalculseul3.chiffre2.Text = chiffre2h
                    End If
                    Fcalculseul3.signe1.Text = ":"
                End If
                ' The row is filled only when trd3 was set by one of the two side searches above.
                If trd3 = 1 Then
                    If operation = 1 Then
                        Fcalculseul3.chiffre3.Text = chiffre3d
                        Fcalculseul3.chiffre4.Text = chiffre1g
                        Fcalculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            Fcalculseul3.chiffre3.Text = chiffre3d
                            Fcalculseul3.chiffre4.Text = chiffre1g
                        Else
                            Fcalculseul3.chiffre3.Text = chiffre1g
                            Fcalculseul3.chiffre4.Text = chiffre3d
                        End If
                        Fcalculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Fcalculseul3.chiffre3.Text = chiffre3d
                            Fcalculseul3.chiffre4.Text = chiffre1g
                        Else
                            Fcalculseul3.chiffre3.Text = chiffre1g
                            Fcalculseul3.chiffre4.Text = chiffre3d
                        End If
                        Fcalculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            Fcalculseul3.chiffre3.Text = chiffre3d
                            Fcalculseul3.chiffre4.Text = chiffre1g
                        Else
                            Fcalculseul3.chiffre3.Text = chiffre1g
                            Fcalculseul3.chiffre4.Text = chiffre3d
                        End If
                        Fcalculseul3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        Fcalculseul3.chiffre5.Text = chiffre4h
                        Fcalculseul3.chiffre6.Text = chiffre1b
                        Fcalculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            Fcalculseul3.chiffre5.Text = chiffre4h
                            Fcalculseul3.chiffre6.Text = chiffre1b
                        Else
                            Fcalculseul3.chiffre5.Text = chiffre1b
                            Fcalculseul3.chiffre6.Text = chiffre4h
                        End If
                        Fcalculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Fcalculseul3.chiffre5.Text = chiffre4h
                            Fcalculseul3.chiffre6.Text = chiffre1b
                        Else
                            Fcalculseul3.chiffre5.Text = chiffre1b
                            Fcalculseul3.chiffre6.Text = chiffre4h
                        End If
                        Fcalculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            Fcalculseul3.chiffre5.Text = chiffre4h
                            Fcalculseul3.chiffre6.Text = chiffre1b
                        Else
                            Fcalculseul3.chiffre5.Text = chiffre1b
                            Fcalculseul3.chiffre6.Text = chiffre4h
                        End If
                        Fcalculseul3.signe3.Text = ":"
                    End If
                End If
                ' The placeholder rules are the same as in the other modes, driven by trd3 and
                ' trh3.
                If trd3 = 0 Then
                    Fcalculseul3.chiffre3.Text = "/"
                    Fcalculseul3.chiffre4.Text = "/"
                    Fcalculseul3.resultat2.Text = "/"
                    Fcalculseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    Fcalculseul3.chiffre5.Text = "/"
                    Fcalculseul3.chiffre6.Text = "/"
                    Fcalculseul3.resultat3.Text = "/"
                    Fcalculseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    Fcalculseul3.total.Text = "/"
                    Fcalculseul3.total.Enabled = False
                End If
                ' The labels follow the same rule as in the other modes: m1 and m2 always, the
                ' rest only for filled rows.
                If chiffremultiple = 1 Then
                    Fcalculseul3.m1.Text = nombrechiffre & " x"
                    Fcalculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        Fcalculseul3.m3.Text = nombrechiffre & " x"
                        Fcalculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        Fcalculseul3.m5.Text = nombrechiffre & " x"
                        Fcalculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The three modes exclude one another, since each runs only while the earlier trg flags
        ' are still 0. So at most one is set, and the counter rises by exactly one per successful
        ' drop. Every rejection exited earlier, so a failed drop never reaches this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            ' The updated count is shown in the compteur control.
            compteur.Text = compteurtriangle
        End If
        ' When no anchor was within range in any mode, the tile returns to triangle33_2's
        ' position. It was never disabled, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle33_1.Top = triangle33_2.Top
            triangle33_1.Left = triangle33_2.Left
        End If
    End Sub

End Class
