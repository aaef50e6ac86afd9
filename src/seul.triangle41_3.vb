' Decides where the tile triangle41_3 lands when the mouse is released over Panel1, and whether
' that spot is accepted. Right-clicking swaps it for triangle41_4. Otherwise it tries up to three
' placements in order: to the right of a placed tile, to its left, then above it. A later attempt
' runs only if the earlier ones found no anchor. Each attempt snaps the tile, checks the edge
' codes of its other neighbours, and rejects the spot if a placed tile already sits there. On
' success it opens a calculseul window with one arithmetic row per touching edge and bumps the
' counter. A rejection sends the tile back to triangle41_2's position, and all the steps share
' their state through class-level variables.
Partial Public Class seul
    Private Sub triangle41_3_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle41_3.MouseUpEvent
        ' Button 2 is the right button: this tile is hidden and triangle41_4 is shown on top in
        ' its place. The placement checks below do not run for this tile.
        If e.button = 2 Then
            triangle41_3.Visible = False
            triangle41_4.Visible = True
            triangle41_4.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. A release with any button other than 1 or 2 still
        ' runs the placement checks below, with the flag left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The letter flags record what the last drop found, and they live outside this method, so
        ' each release starts them at zero. trg1, trg2 and trg3 mark a snap in the first, second
        ' and third attempt. The trd* and trh* flags mark a second and a third matching neighbour
        ' for that attempt. The result window later shows exactly one row per flag that is 1.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this tile's own edge numbers: left 1, right 1, bottom 5. Each one is paired
        ' with the number on the neighbour edge it touches. For example, in the first attempt the
        ' anchor's right-edge number is paired with chiffre1g.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1b = 5


        ' The first attempt looks for an anchor. It builds every name triangle1_2 … triangle61_6
        ' with suffix 2, 4 or 6 (183 names) and scans all of Panel1's controls for each one. A
        ' name with no matching control simply finds nothing.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' "triangle" is eight characters, so Mid from position 9 returns the rest of the
                ' name. For example, "triangle12_4" gives "12_4", which turns couleur1 into
                ' "coul12_4d". The length of 12 just covers any suffix.
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False is how a tile is marked as placed throughout this
                        ' handler. Only placed tiles whose Top is more than one tile height
                        ' (triangle1_1.Height) above socle1's Top can act as anchors here.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur_triangle takes no arguments. couleur1 is set just before the
                            ' call and couleur is tested just after it, so these three steps must
                            ' stay in this order.
                            couleur_triangle()
                            ' The drop is accepted within 10 pixels of the spot 30 pixels right of
                            ' the anchor, at the same Top. Example: an anchor at Top 100, Left 200
                            ' and a drop at Top 105, Left 235 give differences of 5 and 5. The
                            ' tile then snaps to Top 100, Left 230.
                            If triangle41_3.Top - ctrl.Top <= 10 And triangle41_3.Top - ctrl.Top >= -10 And triangle41_3.Left - (ctrl.Left + 30) <= 10 And triangle41_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this path the anchor's right ("d") edge accepts only codes 1
                                ' and 4. Any other code sends the tile back at once, before any
                                ' other anchor or check is looked at.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage is driven the same way as couleur_triangle:
                                    ' chiffre names the same edge, and chiffred is read right
                                    ' after the call. That edge number becomes chiffre2d, the left
                                    ' operand of the first result row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile snaps exactly onto the offset and is marked placed.
                                    ' The loops keep running, so any later anchor is compared
                                    ' against this snapped position rather than the original drop
                                    ' point.
                                    triangle41_3.Top = ctrl.Top
                                    triangle41_3.Left = ctrl.Left + 30
                                    triangle41_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Sending the tile back to triangle41_2's position and leaving
                                    ' the method here means no result window opens and
                                    ' compteurtriangle does not change.
                                    triangle41_3.Top = triangle41_2.Top
                                    triangle41_3.Left = triangle41_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' This step checks for a neighbour on the tile's right after a successful snap. Placed
        ' tiles sit at exact offsets, so this test uses exact equality instead of the 10-pixel
        ' tolerance. There is no socle1 filter here either.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' The neighbour must lie 30 pixels to the right at the same Top.
                                ' Example: a snapped tile at Left 230 matches a placed tile at
                                ' Left 260. That tile's left ("g") edge then touches this tile's
                                ' right edge.
                                If triangle41_3.Left + 30 = ctrl2.Left And triangle41_3.Top = ctrl2.Top Then
                                    ' A left edge accepts codes 1 through 4, a wider set than the
                                    ' right-edge test uses.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The tile was disabled when it snapped, so it must be
                                        ' enabled again when rejected. Otherwise it would still
                                        ' count as a placed tile at triangle41_2's position in
                                        ' later scans.
                                        triangle41_3.Top = triangle41_2.Top
                                        triangle41_3.Left = triangle41_2.Left
                                        triangle41_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This step checks for a tile directly below. Rows are 53 pixels apart at the same Left,
        ' and that tile's "h" edge is paired with this tile's bottom number chiffre1b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                If triangle41_3.Top + 53 = ctrl3.Top And triangle41_3.Left = ctrl3.Left Then
                                    ' On this path a bottom-neighbour edge accepts only codes 2
                                    ' and 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle41_3.Top = triangle41_2.Top
                                        triangle41_3.Left = triangle41_2.Left
                                        triangle41_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' The overlap check covers placed tiles with suffix 1, 3 or 5. A tile at exactly the
        ' snapped position makes the spot invalid, even if every edge matched.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' This tile's own name has an odd suffix, so it would match itself
                            ' once snapped and disabled. Excluding its name prevents that
                            ' self-match.
                            If triangle41_3.Top = ctrl4.Top And triangle41_3.Left = ctrl4.Left And ctrl4.Name <> "triangle41_3" Then
                                ' This check runs after the snap, so the tile is enabled and moved
                                ' back here. Exiting skips both the result window and the counter
                                ' update.
                                triangle41_3.Enabled = True
                                triangle41_3.Top = triangle41_2.Top
                                triangle41_3.Left = triangle41_2.Left
                                triangle41_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Each accepted drop gets a new calculseul window, and the window's rows are filled in
        ' after it is shown. Timer2 is started and valide is set to "1" on every successful path.
        If trg1 = 1 Then
            Dim result As New calculseul
            result.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the sign written to signe1: 1 gives "+", 2 gives "-", 3 gives "x"
            ' and 4 gives ":". Any other value leaves row one's operands and sign unset.
            If operation = 1 Then
                result.chiffre1.Text = chiffre2d
                result.chiffre2.Text = chiffre1g
                result.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the operand that compares greater goes first. Example: chiffre2d
                ' 4 against chiffre1g 1 writes 4 - 1, and 1 against 4 is reordered the same way.
                If chiffre2d > chiffre1g Then
                    result.chiffre1.Text = chiffre2d
                    result.chiffre2.Text = chiffre1g
                Else
                    result.chiffre1.Text = chiffre1g
                    result.chiffre2.Text = chiffre2d
                End If
                result.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value from 0 up to but not including 1, so 2*Rnd()+1 lies in [1,
                ' 3) and Int gives 1 or 2. That randomly chooses which operand is written first
                ' for multiplication.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    result.chiffre1.Text = chiffre2d
                    result.chiffre2.Text = chiffre1g
                Else
                    result.chiffre1.Text = chiffre1g
                    result.chiffre2.Text = chiffre2d
                End If
                result.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division puts the operand that compares greater first, in the same way as
                ' subtraction.
                If chiffre2d > chiffre1g Then
                    result.chiffre1.Text = chiffre2d
                    result.chiffre2.Text = chiffre1g
                Else
                    result.chiffre1.Text = chiffre1g
                    result.chiffre2.Text = chiffre2d
                End If
                result.signe1.Text = ":"
            End If


            ' Row two pairs the right neighbour's left-edge number (chiffre3g) with this tile's
            ' right-edge number chiffre1d. It uses the same ordering rules per operation as row
            ' one.
            If trd1 = 1 Then
                If operation = 1 Then
                    result.chiffre3.Text = chiffre3g
                    result.chiffre4.Text = chiffre1d
                    result.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        result.chiffre3.Text = chiffre3g
                        result.chiffre4.Text = chiffre1d
                    Else
                        result.chiffre3.Text = chiffre1d
                        result.chiffre4.Text = chiffre3g
                    End If
                    result.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        result.chiffre3.Text = chiffre3g
                        result.chiffre4.Text = chiffre1d
                    Else
                        result.chiffre3.Text = chiffre1d
                        result.chiffre4.Text = chiffre3g
                    End If
                    result.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        result.chiffre3.Text = chiffre3g
                        result.chiffre4.Text = chiffre1d
                    Else
                        result.chiffre3.Text = chiffre1d
                        result.chiffre4.Text = chiffre3g
                    End If
                    result.signe2.Text = ":"
                End If
            End If

            ' Row three pairs the lower neighbour's number chiffre4h with this tile's bottom
            ' number chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    result.chiffre5.Text = chiffre4h
                    result.chiffre6.Text = chiffre1b
                    result.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        result.chiffre5.Text = chiffre4h
                        result.chiffre6.Text = chiffre1b
                    Else
                        result.chiffre5.Text = chiffre1b
                        result.chiffre6.Text = chiffre4h
                    End If
                    result.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        result.chiffre5.Text = chiffre4h
                        result.chiffre6.Text = chiffre1b
                    Else
                        result.chiffre5.Text = chiffre1b
                        result.chiffre6.Text = chiffre4h
                    End If
                    result.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        result.chiffre5.Text = chiffre4h
                        result.chiffre6.Text = chiffre1b
                    Else
                        result.chiffre5.Text = chiffre1b
                        result.chiffre6.Text = chiffre4h
                    End If
                    result.signe3.Text = ":"
                End If
            End If

            ' A missing neighbour fills its row with "/" and disables the matching resultat box,
            ' so that row takes no answer.
            If trd1 = 0 Then
                result.chiffre3.Text = "/"
                result.chiffre4.Text = "/"
                result.resultat2.Text = "/"
                result.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                result.chiffre5.Text = "/"
                result.chiffre6.Text = "/"
                result.resultat3.Text = "/"
                result.resultat3.Enabled = False
            End If
            ' When only row one exists, total is also shown as "/" and disabled. A total is
            ' offered only when at least two rows are present.
            If trd1 = 0 And trh1 = 0 Then
                result.total.Text = "/"
                result.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand shown gets the prefix nombrechiffre & " x".
            ' For example, nombrechiffre 3 writes "3 x" into m1 and m2, and into m3 to m6 only for
            ' the rows that exist.
            If chiffremultiple = 1 Then
                result.m1.Text = nombrechiffre & " x"
                result.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    result.m3.Text = nombrechiffre & " x"
                    result.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    result.m5.Text = nombrechiffre & " x"
                    result.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' The second attempt runs only when the first found no anchor, and it mirrors the first
        ' with the tile on the anchor's left. A matching anchor's left ("g") edge touches this
        ' tile's right edge.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Here the target is 30 pixels left of the anchor. Example: an
                                ' anchor at Left 200 accepts drops with Left 160 to 180 (within 10
                                ' of 170), and the tile snaps to Left 170.
                                If triangle41_3.Top - ctrl.Top <= 10 And triangle41_3.Top - ctrl.Top >= -10 And triangle41_3.Left - (ctrl.Left - 30) <= 10 And triangle41_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle41_3.Top = ctrl.Top
                                        triangle41_3.Left = ctrl.Left - 30
                                        triangle41_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, when the tile
                                        ' snaps to an anchor's left.
                                        gauche = 1
                                    Else
                                        triangle41_3.Top = triangle41_2.Top
                                        triangle41_3.Left = triangle41_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This step looks for a placed tile 30 pixels further left. That tile's right ("d")
            ' edge touches this tile's left edge and must carry code 1 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle41_3.Left - 30 = ctrl2.Left And triangle41_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle41_3.Top = triangle41_2.Top
                                            triangle41_3.Left = triangle41_2.Left
                                            triangle41_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the bottom-neighbour check, the same as in the first attempt. It stores
            ' chiffre4h and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle41_3.Top + 53 = ctrl3.Top And triangle41_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle41_3.Top = triangle41_2.Top
                                            triangle41_3.Left = triangle41_2.Left
                                            triangle41_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' This is the overlap check after the second attempt's snap. A rejection here again
            ' leaves before the window and the counter.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle41_3.Top = ctrl4.Top And triangle41_3.Left = ctrl4.Left And ctrl4.Name <> "triangle41_3" Then
                                    triangle41_3.Enabled = True
                                    triangle41_3.Top = triangle41_2.Top
                                    triangle41_3.Left = triangle41_2.Left
                                    triangle41_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The window for the second attempt is built with the same layout as the first, but
            ' with the mirrored pairings.
            If trg2 = 1 Then
                Dim result2 As New calculseul
                result2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    ' Row one pairs the anchor's left-edge number chiffre2g with this tile's
                    ' right-edge number chiffre1d, because those two edges touch.
                    result2.chiffre1.Text = chiffre2g
                    result2.chiffre2.Text = chiffre1d
                    result2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        result2.chiffre1.Text = chiffre2g
                        result2.chiffre2.Text = chiffre1d
                    Else
                        result2.chiffre1.Text = chiffre1d
                        result2.chiffre2.Text = chiffre2g
                    End If
                    result2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        result2.chiffre1.Text = chiffre2g
                        result2.chiffre2.Text = chiffre1d
                    Else
                        result2.chiffre1.Text = chiffre1d
                        result2.chiffre2.Text = chiffre2g
                    End If
                    result2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        result2.chiffre1.Text = chiffre2g
                        result2.chiffre2.Text = chiffre1d
                    Else
                        result2.chiffre1.Text = chiffre1d
                        result2.chiffre2.Text = chiffre2g
                    End If
                    result2.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        ' Row two pairs the left neighbour's right-edge number chiffre3d with this
                        ' tile's left-edge number chiffre1g.
                        result2.chiffre3.Text = chiffre3d
                        result2.chiffre4.Text = chiffre1g
                        result2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            result2.chiffre3.Text = chiffre3d
                            result2.chiffre4.Text = chiffre1g
                        Else
                            result2.chiffre3.Text = chiffre1g
                            result2.chiffre4.Text = chiffre3d
                        End If
                        result2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            result2.chiffre3.Text = chiffre3d
                            result2.chiffre4.Text = chiffre1g
                        Else
                            result2.chiffre3.Text = chiffre1g
                            result2.chiffre4.Text = chiffre3d
                        End If
                        result2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            result2.chiffre3.Text = chiffre3d
                            result2.chiffre4.Text = chiffre1g
                        Else
                            result2.chiffre3.Text = chiffre1g
                            result2.chiffre4.Text = chiffre3d
                        End If
                        result2.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        ' Row three pairs the lower neighbour's number with this tile's bottom
                        ' number. It is the same pairing as in the first attempt.
                        result2.chiffre5.Text = chiffre4h
                        result2.chiffre6.Text = chiffre1b
                        result2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            result2.chiffre5.Text = chiffre4h
                            result2.chiffre6.Text = chiffre1b
                        Else
                            result2.chiffre5.Text = chiffre1b
                            result2.chiffre6.Text = chiffre4h
                        End If
                        result2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            result2.chiffre5.Text = chiffre4h
                            result2.chiffre6.Text = chiffre1b
                        Else
                            result2.chiffre5.Text = chiffre1b
                            result2.chiffre6.Text = chiffre4h
                        End If
                        result2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            result2.chiffre5.Text = chiffre4h
                            result2.chiffre6.Text = chiffre1b
                        Else
                            result2.chiffre5.Text = chiffre1b
                            result2.chiffre6.Text = chiffre4h
                        End If
                        result2.signe3.Text = ":"
                    End If
                End If

                ' These are the "/" placeholders for missing rows, following the same rules as the
                ' first window.
                If trd2 = 0 Then
                    result2.chiffre3.Text = "/"
                    result2.chiffre4.Text = "/"
                    result2.resultat2.Text = "/"
                    result2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    result2.chiffre5.Text = "/"
                    result2.chiffre6.Text = "/"
                    result2.resultat3.Text = "/"
                    result2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    result2.total.Text = "/"
                    result2.total.Enabled = False
                End If


                ' The multiplier prefixes are applied only to rows that exist, as in the first
                ' window.
                If chiffremultiple = 1 Then
                    result2.m1.Text = nombrechiffre & " x"
                    result2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        result2.m3.Text = nombrechiffre & " x"
                        result2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        result2.m5.Text = nombrechiffre & " x"
                        result2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The third attempt runs only when neither side attempt found an anchor, and it places the
        ' tile on top of a placed tile. The anchor's "h" edge then meets this tile's bottom edge,
        ' and only codes 2 and 4 are accepted.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' The test accepts a Top within 10 pixels of 53 above the anchor,
                                ' at the same Left within 10. Example: an anchor at Top 300 and a
                                ' drop at Top 250 gives 250 - 300 + 53 = 3. The tile then snaps to
                                ' Top 247.
                                If triangle41_3.Top - ctrl.Top + 53 <= 10 And triangle41_3.Top - ctrl.Top + 53 >= -10 And triangle41_3.Left - ctrl.Left <= 10 And triangle41_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The tile snaps one row height above the anchor and is
                                        ' marked placed. The neighbour and overlap tests below
                                        ' then measure from this position.
                                        triangle41_3.Top = ctrl.Top - 53
                                        triangle41_3.Left = ctrl.Left
                                        triangle41_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle41_3.Top = triangle41_2.Top
                                        triangle41_3.Left = triangle41_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' This is the left-neighbour check for the raised tile, using the neighbour's right
            ' ("d") edge and codes 1 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle41_3.Left - 30 = ctrl2.Left And triangle41_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle41_3.Top = triangle41_2.Top
                                            triangle41_3.Left = triangle41_2.Left
                                            triangle41_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the right-neighbour check for the raised tile, using the neighbour's left
            ' ("g") edge and codes 1 through 4. A mismatch sends the tile back like the other
            ' checks.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle41_3.Left + 30 = ctrl3.Left And triangle41_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle41_3.Top = triangle41_2.Top
                                            triangle41_3.Left = triangle41_2.Left
                                            triangle41_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' This is the overlap check after the third attempt's snap. Rejection here also skips
            ' the counter.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle41_3.Top = ctrl4.Top And triangle41_3.Left = ctrl4.Left And ctrl4.Name <> "triangle41_3" Then
                                    triangle41_3.Enabled = True
                                    triangle41_3.Top = triangle41_2.Top
                                    triangle41_3.Left = triangle41_2.Left
                                    triangle41_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row one of the third window pairs the anchor's top-edge number chiffre2h with this
            ' tile's bottom number chiffre1b.
            If trg3 = 1 Then
                Dim result3 As New calculseul
                result3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    result3.chiffre1.Text = chiffre2h
                    result3.chiffre2.Text = chiffre1b
                    result3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        result3.chiffre1.Text = chiffre2h
                        result3.chiffre2.Text = chiffre1b
                    Else
                        result3.chiffre1.Text = chiffre1b
                        result3.chiffre2.Text = chiffre2h
                    End If
                    result3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        result3.chiffre1.Text = chiffre2h
                        result3.chiffre2.Text = chiffre1b
                    Else
                        result3.chiffre1.Text = chiffre1b
                        result3.chiffre2.Text = chiffre2h
                    End If
                    result3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        result3.chiffre1.Text = chiffre2h
                        result3.chiffre2.Text = chiffre1b
                    Else
                        result3.chiffre1.Text = chiffre1b
                        result3.chiffre2.Text = chiffre2h
                    End If
                    result3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        ' Row two pairs the left neighbour's right-edge number chiffre3d with this
                        ' tile's left-edge number chiffre1g.
                        result3.chiffre3.Text = chiffre3d
                        result3.chiffre4.Text = chiffre1g
                        result3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            result3.chiffre3.Text = chiffre3d
                            result3.chiffre4.Text = chiffre1g
                        Else
                            result3.chiffre3.Text = chiffre1g
                            result3.chiffre4.Text = chiffre3d
                        End If
                        result3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            result3.chiffre3.Text = chiffre3d
                            result3.chiffre4.Text = chiffre1g
                        Else
                            result3.chiffre3.Text = chiffre1g
                            result3.chiffre4.Text = chiffre3d
                        End If
                        result3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            result3.chiffre3.Text = chiffre3d
                            result3.chiffre4.Text = chiffre1g
                        Else
                            result3.chiffre3.Text = chiffre1g
                            result3.chiffre4.Text = chiffre3d
                        End If
                        result3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        result3.chiffre5.Text = chiffre4h
                        result3.chiffre6.Text = chiffre1b
                        result3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            result3.chiffre5.Text = chiffre4h
                            result3.chiffre6.Text = chiffre1b
                        Else
                            result3.chiffre5.Text = chiffre1b
                            result3.chiffre6.Text = chiffre4h
                        End If
                        result3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            result3.chiffre5.Text = chiffre4h
                            result3.chiffre6.Text = chiffre1b
                        Else
                            result3.chiffre5.Text = chiffre1b
                            result3.chiffre6.Text = chiffre4h
                        End If
                        result3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            result3.chiffre5.Text = chiffre4h
                            result3.chiffre6.Text = chiffre1b
                        Else
                            result3.chiffre5.Text = chiffre1b
                            result3.chiffre6.Text = chiffre4h
                        End If
                        result3.signe3.Text = ":"
                    End If
                End If

                ' The "/" placeholders and disabled answer boxes follow the same rule as the other
                ' two windows.
                If trd3 = 0 Then
                    result3.chiffre3.Text = "/"
                    result3.chiffre4.Text = "/"
                    result3.resultat2.Text = "/"
                    result3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    result3.chiffre5.Text = "/"
                    result3.chiffre6.Text = "/"
                    result3.resultat3.Text = "/"
                    result3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    result3.total.Text = "/"
                    result3.total.Enabled = False
                End If


                ' The multiplier prefixes follow the same rule as the other two windows.
                If chiffremultiple = 1 Then
                    result3.m1.Text = nombrechiffre & " x"
                    result3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        result3.m3.Text = nombrechiffre & " x"
                        result3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        result3.m5.Text = nombrechiffre & " x"
                        result3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' The counter grows only when a snap survived every check. All rejections after a snap
        ' leave through Exit Sub before reaching this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' When no attempt found an anchor within tolerance, the tile returns to triangle41_2's
        ' position. Its Enabled state is not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle41_3.Top = triangle41_2.Top
            triangle41_3.Left = triangle41_2.Left
        End If
    End Sub
End Class
