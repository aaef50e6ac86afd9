' Handles the release of the draggable piece triangle15_2 on Panel1. A right-button release swaps
' it for triangle15_3, and other releases try to snap it onto the grid next to an already placed
' piece. Three placements are tried in a fixed order: to the right of a neighbour, then to its
' left, then below it. For each placement, every touching edge is checked through
' couleur_triangle, and the neighbour's edge number is read through chiffrage. A colour mismatch,
' or landing where another placed piece already sits, sends the piece back to triangle15_1's
' position and ends the handler. A successful placement opens a calculseul window with one
' exercise per touching edge, built according to the shared operation value, and increments
' compteurtriangle.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over the piece, and e.button carries the ActiveX event's button
    ''' code. The body is a chain of checks that each end with Exit Sub, so the exercise window and
    ''' the counter are only reached when every check has passed.
    ''' </summary>
    Private Sub triangle15_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle15_2.MouseUpEvent
        ' Button code 2 does not try to place the piece. It hides this piece, shows triangle15_3
        ' instead and brings that control to the front, and no placement test runs.
        If e.button = 2 Then
            triangle15_2.Visible = False
            triangle15_3.Visible = True
            triangle15_3.BringToFront()
            Exit Sub
        End If
        ' Only button code 1 clears _mouseDown. Any other code that is not 2 still falls through
        ' to the placement tests with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine flags record, for each placement mode (1 right of, 2 left of, 3 below a
        ' neighbour), whether the main contact (trg), the second side (trd) and the third side
        ' (trh) matched. They are not declared in this method, so they must be cleared on every
        ' release before the blocks below test them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own edge numbers, one each for the g, d and h keys. Each one is
        ' paired below with the number read from the touching neighbour edge. Example: with
        ' operation 1 and a neighbour number of 7 in mode 1, the first row reads 7 + 4.
        chiffre1g = 4
        chiffre1d = 5
        chiffre1h = 4
        ' Builds every odd-suffixed name from triangle1_1 to triangle61_5 (suffixes 1, 3 and 5),
        ' 183 names in all. For each name it scans all of Panel1.Controls, so the cost grows with
        ' both the name range and the number of controls. Only a name that matches a control on
        ' the panel does any work.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is treated as a piece already placed. The height test
                        ' only allows snapping while the dropped piece's Top is more than one
                        ' triangle height above socle1's Top. A drop lower than that matches no
                        ' control in this search.
                        If ctrl.Enabled = False And triangle15_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the eight letters of "triangle", so
                            ' triangle7_3 gives the key coul7_3d, and the trailing letter selects
                            ' which edge of the neighbour is examined. couleur1 has to be set
                            ' before couleur_triangle is called, and couleur is only tested after
                            ' that call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The piece qualifies when it lies within 10 pixels, on both axes, of
                            ' the spot 30 pixels right of the neighbour. Example: a neighbour at
                            ' Left 100, Top 200 and a drop at Left 137, Top 195 give differences
                            ' of 7 and -5, both inside -10..10.
                            If triangle15_2.Top - ctrl.Top <= 10 And triangle15_2.Top - ctrl.Top >= -10 And triangle15_2.Left - (ctrl.Left + 30) <= 10 And triangle15_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' This edge accepts only colour codes 2 and 4. A piece close
                                ' enough to snap but with any other code sends the dropped piece
                                ' back to triangle15_1 and ends the handler.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage runs after chiffre is set, and its result is read
                                    ' back from chiffred. That value becomes the neighbour operand
                                    ' of row 1.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snaps the piece to the exact grid offset: plus 30
                                    ' horizontally, same Top. The exact-equality searches that
                                    ' follow depend on this alignment. Disabling the piece marks
                                    ' it as placed, which is the same test used to recognise
                                    ' neighbours.
                                    triangle15_2.Top = ctrl.Top
                                    triangle15_2.Left = ctrl.Left + 30
                                    triangle15_2.Enabled = False
                                    ' The loops keep running after a match. Any other placed piece
                                    ' that also falls inside the window is tested too, and it can
                                    ' still trigger the rejection branch.
                                    trg1 = 1
                                Else
                                    ' This is the rejection path. The piece returns to
                                    ' triangle15_1's coordinates before the handler exits.
                                    triangle15_2.Top = triangle15_1.Top
                                    triangle15_2.Left = triangle15_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The second side is searched only after a snap. It looks for a placed odd piece exactly
        ' 30 pixels further right at the same Top, whose g-keyed edge must carry colour code 3 or
        ' 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' There is no tolerance here. Both pieces already sit on snapped
                                ' grid positions, so plain equality is enough.
                                If triangle15_2.Left + 30 = ctrl2.Left And triangle15_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour number for row 2 is taken from chiffreg
                                        ' after chiffrage.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' On a mismatch the piece goes back to triangle15_1's
                                        ' position. It is re-enabled because the snap above had
                                        ' already disabled it, and this lets it be dragged again.
                                        triangle15_2.Top = triangle15_1.Top
                                        triangle15_2.Left = triangle15_1.Left
                                        triangle15_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The third side is a placed odd piece exactly 53 pixels higher at the same Left. Its
        ' b-keyed edge must be colour code 1 or 4, and its number, stored in chiffre4b, becomes
        ' the row 3 operand.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle15_2.Top - 53 = ctrl3.Top And triangle15_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle15_2.Top = triangle15_1.Top
                                        triangle15_2.Left = triangle15_1.Left
                                        triangle15_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Occupancy check over even-suffixed names (2, 4 and 6). A placed piece from that group at
        ' exactly this position means the spot is taken, so the piece returns to triangle15_1 and
        ' the handler stops. This check runs whether or not a snap happened.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is required because triangle15_2 itself has an even
                            ' suffix and is disabled after snapping. Without it, the piece would
                            ' always collide with itself.
                            If triangle15_2.Top = ctrl4.Top And triangle15_2.Left = ctrl4.Left And ctrl4.Name <> "triangle15_2" Then
                                triangle15_2.Enabled = True
                                triangle15_2.Top = triangle15_1.Top
                                triangle15_2.Left = triangle15_1.Left
                                triangle15_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' All rejection checks are finished at this point, so a calculseul window is only created
        ' for a placement that passed them. Row 1 is always filled. Rows 2 and 3 are filled only
        ' when trd1 or trh1 matched.
        If trg1 = 1 Then
            Dim nouv As New calculseul
            nouv.Show()
            ' operation selects the exercise: 1 gives '+', 2 gives '-', 3 gives 'x' and 4 gives
            ' ':'. Any other value leaves the row's operand and sign fields as the new form
            ' created them.
            If operation = 1 Then
                ' For '+' the neighbour number is always placed first, before this piece's own
                ' number.
                nouv.chiffre1.Text = chiffre2d
                nouv.chiffre2.Text = chiffre1g
                nouv.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' The value that compares greater with > goes first. Example: chiffre2d 2
                    ' against chiffre1g 4 fails the test, so the row reads 4 - 2. On a tie the
                    ' piece's own number comes first, which shows the same figures either way.
                    If chiffre2d > chiffre1g Then
                        nouv.chiffre1.Text = chiffre2d
                        nouv.chiffre2.Text = chiffre1g
                    Else
                        nouv.chiffre1.Text = chiffre1g
                        nouv.chiffre2.Text = chiffre2d
                    End If
                    nouv.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Randomize reseeds from the system timer. Rnd() lies in [0, 1), so 2 *
                        ' Rnd() + 1 lies in [1, 3) and Int yields 1 or 2. Example: Rnd 0.73 gives
                        ' 2.46, Int gives 2, and the piece's own number is shown first.
                        Randomize()
                        mul = (Int((2 * Rnd()) + 1))
                        If mul = 1 Then
                            nouv.chiffre1.Text = chiffre2d
                            nouv.chiffre2.Text = chiffre1g
                        Else
                            nouv.chiffre1.Text = chiffre1g
                            nouv.chiffre2.Text = chiffre2d
                        End If
                        nouv.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            ' Division uses the same greater-first ordering as subtraction, with
                            ' ':' as the sign.
                            If chiffre2d > chiffre1g Then
                                nouv.chiffre1.Text = chiffre2d
                                nouv.chiffre2.Text = chiffre1g
                            Else
                                nouv.chiffre1.Text = chiffre1g
                                nouv.chiffre2.Text = chiffre2d
                            End If
                            nouv.signe1.Text = ":"

                        End If
                    End If
                End If
            End If
            ' Row 2 pairs the right neighbour's chiffre3g with this piece's chiffre1d. Each
            ' operation follows the same ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    nouv.chiffre3.Text = chiffre3g
                    nouv.chiffre4.Text = chiffre1d
                    nouv.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            nouv.chiffre3.Text = chiffre3g
                            nouv.chiffre4.Text = chiffre1d
                        Else
                            nouv.chiffre3.Text = chiffre1d
                            nouv.chiffre4.Text = chiffre3g
                        End If
                        nouv.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            ' The order of the two factors is drawn separately for each row, so
                            ' rows in the same window can show different orders.
                            Randomize()
                            mul = (Int((2 * Rnd()) + 1))
                            If mul = 1 Then
                                nouv.chiffre3.Text = chiffre3g
                                nouv.chiffre4.Text = chiffre1d
                            Else
                                nouv.chiffre3.Text = chiffre1d
                                nouv.chiffre4.Text = chiffre3g
                            End If
                            nouv.signe2.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    nouv.chiffre3.Text = chiffre3g
                                    nouv.chiffre4.Text = chiffre1d
                                Else
                                    nouv.chiffre3.Text = chiffre1d
                                    nouv.chiffre4.Text = chiffre3g
                                End If
                                nouv.signe2.Text = ":"

                            End If
                        End If
                    End If
                End If
            End If
            ' Row 3 pairs the upper neighbour's chiffre4b with chiffre1h, using the same
            ' per-operation rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    nouv.chiffre5.Text = chiffre4b
                    nouv.chiffre6.Text = chiffre1h
                    nouv.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            nouv.chiffre5.Text = chiffre4b
                            nouv.chiffre6.Text = chiffre1h
                        Else
                            nouv.chiffre5.Text = chiffre1h
                            nouv.chiffre6.Text = chiffre4b
                        End If
                        nouv.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = (Int((2 * Rnd()) + 1))
                            If mul = 1 Then
                                nouv.chiffre5.Text = chiffre4b
                                nouv.chiffre6.Text = chiffre1h
                            Else
                                nouv.chiffre5.Text = chiffre1h
                                nouv.chiffre6.Text = chiffre4b
                            End If
                            nouv.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    nouv.chiffre5.Text = chiffre4b
                                    nouv.chiffre6.Text = chiffre1h
                                Else
                                    nouv.chiffre5.Text = chiffre1h
                                    nouv.chiffre6.Text = chiffre4b
                                End If
                                nouv.signe3.Text = ":"

                            End If
                        End If
                    End If
                End If
            End If
            ' A row without a matched side shows '/' in both operands and in its result box, and
            ' that result box is disabled.
            If trd1 = 0 Then
                nouv.chiffre3.Text = "/"
                nouv.chiffre4.Text = "/"
                nouv.resultat2.Text = "/"
                nouv.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                nouv.chiffre5.Text = "/"
                nouv.chiffre6.Text = "/"
                nouv.resultat3.Text = "/"
                nouv.resultat3.Enabled = False
            End If
            ' When only row 1 exists, the total box is also set to '/' and disabled.
            If trd1 = 0 And trh1 = 0 Then
                nouv.total.Text = "/"
                nouv.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of each filled row show nombrechiffre
            ' followed by ' x'. Rows that were set to '/' get no m label text from this block.
            If chiffremultiple = 1 Then
                nouv.m1.Text = nombrechiffre & " " & "x"
                nouv.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    nouv.m3.Text = nombrechiffre & " " & "x"
                    nouv.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    nouv.m5.Text = nombrechiffre & " " & "x"
                    nouv.m6.Text = nombrechiffre & " " & "x"
                End If

            End If
        End If
        ' Mode 2 is tried only when no right-of placement matched. It snaps the piece 30 pixels
        ' left of a placed odd piece whose g-keyed edge is colour code 3 or 4, and that
        ' neighbour's number is paired with chiffre1d.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle15_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This uses the same 10 pixel window as mode 1, centred on
                                ' ctrl.Left - 30. Example: a neighbour at Left 100 gives a target
                                ' of 70, so a drop at Left 62 (difference -8) qualifies and one at
                                ' Left 58 (difference -12) does not.
                                If triangle15_2.Top - ctrl.Top <= 10 And triangle15_2.Top - ctrl.Top >= -10 And triangle15_2.Left - (ctrl.Left - 30) <= 10 And triangle15_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle15_2.Top = ctrl.Top
                                        triangle15_2.Left = ctrl.Left - 30
                                        triangle15_2.Enabled = False
                                        trg2 = 1
                                        ' Within this method, gauche is set only by this mode.
                                        gauche = 1
                                    Else
                                        triangle15_2.Top = triangle15_1.Top
                                        triangle15_2.Left = triangle15_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The other side in mode 2 is a placed odd piece exactly 30 pixels further left. Its
            ' d-keyed edge must be colour code 2 or 4, and its number, stored in chiffre3d, pairs
            ' with chiffre1g in row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle15_2.Left - 30 = ctrl2.Left And triangle15_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' As in mode 1, the snapped piece is re-enabled when
                                            ' it is sent back, so it stays draggable.
                                            triangle15_2.Top = triangle15_1.Top
                                            triangle15_2.Left = triangle15_1.Left
                                            triangle15_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The upper side in mode 2 is checked exactly as in mode 1: 53 pixels up, same Left,
            ' b-keyed colour code 1 or 4. Its number goes into the shared chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle15_2.Top - 53 = ctrl3.Top And triangle15_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle15_2.Top = triangle15_1.Top
                                            triangle15_2.Left = triangle15_1.Left
                                            triangle15_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The occupancy check is repeated here because the piece now sits at the new position
            ' chosen by mode 2.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle15_2.Top = ctrl4.Top And triangle15_2.Left = ctrl4.Left And ctrl4.Name <> "triangle15_2" Then
                                    triangle15_2.Enabled = True
                                    triangle15_2.Top = triangle15_1.Top
                                    triangle15_2.Left = triangle15_1.Left
                                    triangle15_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In mode 2, row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d with
            ' chiffre1g, and row 3 pairs chiffre4b with chiffre1h. Each row applies the same
            ' operation rules as mode 1.
            If trg2 = 1 Then
                Dim nouv As New calculseul
                nouv.Show()
                If operation = 1 Then
                    nouv.chiffre1.Text = chiffre2g
                    nouv.chiffre2.Text = chiffre1d
                    nouv.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            nouv.chiffre1.Text = chiffre2g
                            nouv.chiffre2.Text = chiffre1d
                        Else
                            nouv.chiffre1.Text = chiffre1d
                            nouv.chiffre2.Text = chiffre2g
                        End If
                        nouv.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = (Int((2 * Rnd()) + 1))
                            If mul = 1 Then
                                nouv.chiffre1.Text = chiffre2g
                                nouv.chiffre2.Text = chiffre1d
                            Else
                                nouv.chiffre1.Text = chiffre1d
                                nouv.chiffre2.Text = chiffre2g
                            End If
                            nouv.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    nouv.chiffre1.Text = chiffre2g
                                    nouv.chiffre2.Text = chiffre1d
                                Else
                                    nouv.chiffre1.Text = chiffre1d
                                    nouv.chiffre2.Text = chiffre2g
                                End If
                                nouv.signe1.Text = ":"

                            End If
                        End If
                    End If
                End If
                ' Row 2 is filled only if the left-hand neighbour in mode 2 matched.
                If trd2 = 1 Then
                    If operation = 1 Then
                        nouv.chiffre3.Text = chiffre3d
                        nouv.chiffre4.Text = chiffre1g
                        nouv.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                nouv.chiffre3.Text = chiffre3d
                                nouv.chiffre4.Text = chiffre1g
                            Else
                                nouv.chiffre3.Text = chiffre1g
                                nouv.chiffre4.Text = chiffre3d
                            End If
                            nouv.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = (Int((2 * Rnd()) + 1))
                                If mul = 1 Then
                                    nouv.chiffre3.Text = chiffre3d
                                    nouv.chiffre4.Text = chiffre1g
                                Else
                                    nouv.chiffre3.Text = chiffre1g
                                    nouv.chiffre4.Text = chiffre3d
                                End If
                                nouv.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        nouv.chiffre3.Text = chiffre3d
                                        nouv.chiffre4.Text = chiffre1g
                                    Else
                                        nouv.chiffre3.Text = chiffre1g
                                        nouv.chiffre4.Text = chiffre3d
                                    End If
                                    nouv.signe2.Text = ":"

                                End If
                            End If
                        End If
                    End If
                End If
                ' Row 3 is filled only if the upper neighbour in mode 2 matched.
                If trh2 = 1 Then
                    If operation = 1 Then
                        nouv.chiffre5.Text = chiffre4b
                        nouv.chiffre6.Text = chiffre1h
                        nouv.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                nouv.chiffre5.Text = chiffre4b
                                nouv.chiffre6.Text = chiffre1h
                            Else
                                nouv.chiffre5.Text = chiffre1h
                                nouv.chiffre6.Text = chiffre4b
                            End If
                            nouv.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = (Int((2 * Rnd()) + 1))
                                If mul = 1 Then
                                    nouv.chiffre5.Text = chiffre4b
                                    nouv.chiffre6.Text = chiffre1h
                                Else
                                    nouv.chiffre5.Text = chiffre1h
                                    nouv.chiffre6.Text = chiffre4b
                                End If
                                nouv.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        nouv.chiffre5.Text = chiffre4b
                                        nouv.chiffre6.Text = chiffre1h
                                    Else
                                        nouv.chiffre5.Text = chiffre1h
                                        nouv.chiffre6.Text = chiffre4b
                                    End If
                                    nouv.signe3.Text = ":"

                                End If
                            End If
                        End If
                    End If
                End If
                ' The '/' filling for missing rows follows mode 2's own flags, trd2 and trh2.
                If trd2 = 0 Then
                    nouv.chiffre3.Text = "/"
                    nouv.chiffre4.Text = "/"
                    nouv.resultat2.Text = "/"
                    nouv.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    nouv.chiffre5.Text = "/"
                    nouv.chiffre6.Text = "/"
                    nouv.resultat3.Text = "/"
                    nouv.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    nouv.total.Text = "/"
                    nouv.total.Enabled = False
                End If

                ' The m labels follow the same rule as mode 1, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    nouv.m1.Text = nombrechiffre & " " & "x"
                    nouv.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        nouv.m3.Text = nombrechiffre & " " & "x"
                        nouv.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        nouv.m5.Text = nombrechiffre & " " & "x"
                        nouv.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If
        End If
        ' Mode 3 is tried only when neither side placement matched. It snaps the piece 53 pixels
        ' below a placed odd piece whose b-keyed edge is colour code 1 or 4, and that neighbour's
        ' number is paired with chiffre1h.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle15_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Subtracting the extra 53 centres the window on ctrl.Top + 53.
                                ' Example: a neighbour at Top 200 gives a target of 253, and a
                                ' drop at Top 260 yields 260 - 200 - 53 = 7, which is inside the
                                ' window.
                                If triangle15_2.Top - ctrl.Top - 53 <= 10 And triangle15_2.Top - ctrl.Top - 53 >= -10 And triangle15_2.Left - ctrl.Left <= 10 And triangle15_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snap uses the same 53 pixel step that the
                                        ' above-neighbour checks in modes 1 and 2 compare against.
                                        triangle15_2.Top = ctrl.Top + 53
                                        triangle15_2.Left = ctrl.Left
                                        triangle15_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle15_2.Top = triangle15_1.Top
                                        triangle15_2.Left = triangle15_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The left side in mode 3 is a placed odd piece exactly 30 pixels to the left, with
            ' d-keyed colour code 2 or 4. Its number goes to chiffre3d for row 2, against
            ' chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle15_2.Left - 30 = ctrl2.Left And triangle15_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle15_2.Top = triangle15_1.Top
                                            triangle15_2.Left = triangle15_1.Left
                                            triangle15_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right side in mode 3 is exactly 30 pixels to the right, with g-keyed colour code
            ' 3 or 4. Its number goes to chiffre4g and is paired with chiffre1d in row 3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle15_2.Left + 30 = ctrl3.Left And triangle15_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle15_2.Top = triangle15_1.Top
                                            triangle15_2.Left = triangle15_1.Left
                                            triangle15_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This occupancy check covers the position chosen in mode 3.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle15_2.Top = ctrl4.Top And triangle15_2.Left = ctrl4.Left And ctrl4.Name <> "triangle15_2" Then
                                    triangle15_2.Enabled = True
                                    triangle15_2.Top = triangle15_1.Top
                                    triangle15_2.Left = triangle15_1.Left
                                    triangle15_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In mode 3, row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d with
            ' chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim nouv As New calculseul
                nouv.Show()
                If operation = 1 Then
                    nouv.chiffre1.Text = chiffre2b
                    nouv.chiffre2.Text = chiffre1h
                    nouv.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            nouv.chiffre1.Text = chiffre2b
                            nouv.chiffre2.Text = chiffre1h
                        Else
                            nouv.chiffre1.Text = chiffre1h
                            nouv.chiffre2.Text = chiffre2b
                        End If
                        nouv.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = (Int((2 * Rnd()) + 1))
                            If mul = 1 Then
                                nouv.chiffre1.Text = chiffre2b
                                nouv.chiffre2.Text = chiffre1h
                            Else
                                nouv.chiffre1.Text = chiffre1h
                                nouv.chiffre2.Text = chiffre2b
                            End If
                            nouv.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    nouv.chiffre1.Text = chiffre2b
                                    nouv.chiffre2.Text = chiffre1h
                                Else
                                    nouv.chiffre1.Text = chiffre1h
                                    nouv.chiffre2.Text = chiffre2b
                                End If
                                nouv.signe1.Text = ":"

                            End If
                        End If
                    End If
                End If
                ' Row 2 is filled only when the left-hand neighbour in mode 3 matched.
                If trd3 = 1 Then
                    If operation = 1 Then
                        nouv.chiffre3.Text = chiffre3d
                        nouv.chiffre4.Text = chiffre1g
                        nouv.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                nouv.chiffre3.Text = chiffre3d
                                nouv.chiffre4.Text = chiffre1g
                            Else
                                nouv.chiffre3.Text = chiffre1g
                                nouv.chiffre4.Text = chiffre3d
                            End If
                            nouv.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = (Int((2 * Rnd()) + 1))
                                If mul = 1 Then
                                    nouv.chiffre3.Text = chiffre3d
                                    nouv.chiffre4.Text = chiffre1g
                                Else
                                    nouv.chiffre3.Text = chiffre1g
                                    nouv.chiffre4.Text = chiffre3d
                                End If
                                nouv.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        nouv.chiffre3.Text = chiffre3d
                                        nouv.chiffre4.Text = chiffre1g
                                    Else
                                        nouv.chiffre3.Text = chiffre1g
                                        nouv.chiffre4.Text = chiffre3d
                                    End If
                                    nouv.signe2.Text = ":"

                                End If
                            End If
                        End If
                    End If
                End If
                ' Row 3 is filled only when the right-hand neighbour in mode 3 matched.
                If trh3 = 1 Then
                    If operation = 1 Then
                        nouv.chiffre5.Text = chiffre4g
                        nouv.chiffre6.Text = chiffre1d
                        nouv.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                nouv.chiffre5.Text = chiffre4g
                                nouv.chiffre6.Text = chiffre1d
                            Else
                                nouv.chiffre5.Text = chiffre1d
                                nouv.chiffre6.Text = chiffre4g
                            End If
                            nouv.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = (Int((2 * Rnd()) + 1))
                                If mul = 1 Then
                                    nouv.chiffre5.Text = chiffre4g
                                    nouv.chiffre6.Text = chiffre1d
                                Else
                                    nouv.chiffre5.Text = chiffre1d
                                    nouv.chiffre6.Text = chiffre4g
                                End If
                                nouv.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        nouv.chiffre5.Text = chiffre4g
                                        nouv.chiffre6.Text = chiffre1d
                                    Else
                                        nouv.chiffre5.Text = chiffre1d
                                        nouv.chiffre6.Text = chiffre4g
                                    End If
                                    nouv.signe3.Text = ":"

                                End If
                            End If
                        End If
                    End If
                End If
                ' The '/' filling for missing rows follows trd3 and trh3.
                If trd3 = 0 Then
                    nouv.chiffre3.Text = "/"
                    nouv.chiffre4.Text = "/"
                    nouv.resultat2.Text = "/"
                    nouv.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    nouv.chiffre5.Text = "/"
                    nouv.chiffre6.Text = "/"
                    nouv.resultat3.Text = "/"
                    nouv.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    nouv.total.Text = "/"
                    nouv.total.Enabled = False
                End If

                ' The m labels for mode 3 are keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    nouv.m1.Text = nombrechiffre & " " & "x"
                    nouv.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        nouv.m3.Text = nombrechiffre & " " & "x"
                        nouv.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        nouv.m5.Text = nombrechiffre & " " & "x"
                        nouv.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If
        End If
        ' When no mode matched, the piece is returned to triangle15_1's position. It was never
        ' disabled on this path, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle15_2.Top = triangle15_1.Top
            triangle15_2.Left = triangle15_1.Left
        End If
        ' Only a completed placement increments compteurtriangle, and compteur shows the new
        ' count. Rejected drops have already left through Exit Sub and never reach this step.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
