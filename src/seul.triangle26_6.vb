' Handles the release of the draggable tile triangle26_6 on Panel1. It tries to lock the tile
' against a tile already placed (disabled) on the board and checks through couleur_triangle that
' the touching edges agree. On success it opens a calculseul window holding one to three
' arithmetic exercises built from the edge numbers. Three placements are tried in priority order:
' to the right of an anchor, to its left, then below it, and each one then looks for at most two
' further neighbours. The helper routines share fields with this code: couleur1 is set before
' couleur_triangle() and couleur is read after it, and chiffre is set before chiffrage() and
' chiffreg, chiffred or chiffreb is read after it.
Partial Public Class seul

    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Runs when a mouse button is released over triangle26_6. The outcome depends only on the
    ''' tile's current Top and Left and on which other tiles are disabled; the event's coordinates
    ''' are never used.
    ''' </summary>
    Private Sub triangle26_6_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle26_6.MouseUpEvent
        ' A right-click swaps this tile for triangle26_1 and brings that one to the front. The
        ' matching below does not run afterwards.
        If e.button = 2 Then
            triangle26_6.Visible = False
            triangle26_1.Visible = True
            triangle26_1.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown. Any button other than 1 or 2 leaves that
        ' state unchanged but still runs the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are not declared in this sub, so they keep their values between releases and
        ' must be cleared first. trg1, trg2 and trg3 say which placement found an anchor, and the
        ' trd and trh flags with the same digit say whether that placement's second and third
        ' neighbour matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed edge numbers of this tile. Each exercise pairs one of them with a neighbour's edge
        ' number; for example, a placement to the right of an anchor pairs the anchor's "d" number
        ' with 8.
        chiffre1g = 8
        chiffre1d = 4
        chiffre1h = 5
        ' First placement. For every name triangleA_B with A from 1 to 61 and B odd (1, 3, 5), all
        ' Panel1 controls are walked to find a control with that name. Names that match no control
        ' are simply skipped.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only tiles already placed (Enabled = False) can serve as anchors, and
                        ' only while this tile's top is above socle1's top minus one triangle1_1
                        ' height. A drop lower than that finds no anchor in any of the three
                        ' placements.
                        If ctrl.Enabled = False And triangle26_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle", so for an
                            ' anchor named triangle12_3 couleur1 becomes "coul12_3d". The colour
                            ' is fetched for every disabled candidate, before the distance test
                            ' below.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The tile counts as lying to the right of the anchor when its top is
                            ' within 10 px of the anchor's top and its left is within 10 px of
                            ' anchor.Left + 30. Example: anchor at Left 100, Top 200 and tile
                            ' dropped at Left 137, Top 195 give 137 - 130 = 7 and 195 - 200 = -5,
                            ' both inside ±10, so it matches.
                            If (triangle26_6.Top - ctrl.Top) <= 10 And (triangle26_6.Top - ctrl.Top) >= -10 And (triangle26_6.Left - (ctrl.Left + 30)) <= 10 And (triangle26_6.Left - (ctrl.Left + 30)) >= -10 Then
                                ' Only colour codes 2 and 4 accept this side. Any other code
                                ' rejects the drop outright even though the tile is in range.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre gets the same edge name as couleur1, and the number
                                    ' chiffrage() leaves in chiffred becomes the first operand of
                                    ' the first exercise.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates matters, because the neighbour
                                    ' searches and the overlap check that follow compare positions
                                    ' with = and no tolerance.
                                    triangle26_6.Top = ctrl.Top
                                    triangle26_6.Left = ctrl.Left + 30
                                    ' Disabling marks this tile as placed, the same state that
                                    ' identifies anchors here. That is also why the overlap check
                                    ' further down has to exclude this tile's own name.
                                    triangle26_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch sends the tile back to triangle26_1's
                                    ' position and leaves at once, so no window opens and nothing
                                    ' is counted.
                                    triangle26_6.Top = triangle26_1.Top
                                    triangle26_6.Left = triangle26_1.Left
                                    Exit Sub
                                End If
                            End If

                        End If

                    End If
                Next
            Next
        Next

        ' Second neighbour for the right-hand placement: a placed tile exactly 30 px further right
        ' on the same row, whose "g" edge must carry colour 1 or 4.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact equality works because the tile was just snapped. With the
                                ' tile at Left 130 after snapping, only a placed tile at Left 160
                                ' and the same Top qualifies.
                                If (triangle26_6.Left + 30) = ctrl2.Left And triangle26_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is later paired with this tile's chiffre1d (4)
                                        ' in the second exercise.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A rejection here must also undo the earlier snap: the
                                        ' tile returns to triangle26_1's position and is
                                        ' re-enabled so it can be dragged again. trg1 stays 1, but
                                        ' the exit skips the window and the counter.
                                        triangle26_6.Top = triangle26_1.Top
                                        triangle26_6.Left = triangle26_1.Left
                                        triangle26_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If


                    Next
                Next
            Next
        End If

        ' Third neighbour: a placed tile directly above, 53 px higher at the same Left, whose "b"
        ' edge must have colour 3 or 4. Its number is later paired with chiffre1h (5).
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' With the tile snapped at Top 200, only a placed tile at Top 147
                                ' with identical Left matches.
                                If (triangle26_6.Top - 53) = ctrl3.Top And triangle26_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' Same rollback as for the second neighbour: position
                                        ' restored, Enabled set back to True, and the window and
                                        ' counter skipped.
                                        triangle26_6.Top = triangle26_1.Top
                                        triangle26_6.Left = triangle26_1.Left
                                        triangle26_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check: a placed tile with an even suffix (2, 4, 6) at exactly this tile's
        ' coordinates means the slot is taken, so the drop is undone. This check runs whether or
        ' not an anchor was found.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then


                            ' The name test is needed because triangle26_6 itself has an even
                            ' suffix. Once disabled by the snap above, it would otherwise always
                            ' match its own position.
                            If (triangle26_6.Top = ctrl4.Top And triangle26_6.Left = ctrl4.Left) And ctrl4.Name <> "triangle26_6" Then
                                triangle26_6.Enabled = True
                                triangle26_6.Top = triangle26_1.Top
                                triangle26_6.Left = triangle26_1.Left
                                triangle26_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Success path for the right-hand placement. A new calculseul window is created for each
        ' accepted drop and filled row by row. Row 1 is always filled; rows 2 and 3 are filled
        ' only if trd1 and trh1 are set.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' Timer2 is started and valide set to "1" for every accepted drop, before the window's
            ' fields are filled.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation selects the exercise type, as the sign text shows: 1 addition, 2
            ' subtraction, 3 multiplication, 4 division. Any other value leaves this row's
            ' operands and sign unset.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, so the difference is not negative.
                ' For example, chiffre2d = 3 gives "8 - 3" rather than "3 - 8"; on a tie the else
                ' branch puts chiffre1g first, which reads the same.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the order is picked at random instead. Rnd() lies in [0, 1),
                ' so Int(2 * Rnd() + 1) is 1 or 2; for example, Rnd() = 0.7 gives Int(2.4) = 2,
                ' and this tile's own number goes first. Randomize() reseeds from the system timer
                ' on each call.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first; for example, 8 and 4 give "8 : 4".
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If


            ' Row 2 is built only when the second neighbour matched. It pairs chiffre3g with
            ' chiffre1d using the same ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If

                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If

                    calcul.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the upper neighbour's chiffre4b with chiffre1h under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If
            ' Rows whose neighbour did not match are shown as "/" and their result boxes disabled,
            ' so a drop with a single match shows one live exercise.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' The total box stays enabled only when row 2 or row 3 is present.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand of a shown row gets a "nombrechiffre x"
            ' label. Labels of rows shown as "/" are left untouched.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If


        ' Second placement, tried only when the first found no anchor. The tile is taken as lying
        ' to the left of an anchor, about 30 px left of it, and the anchor's "g" edge must have
        ' colour 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle26_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: with an anchor at Left 100 and the tile dropped at Left
                                ' 64, 64 - (100 - 30) = -6 is inside ±10, so the tile snaps to
                                ' Left 70.
                                If (triangle26_6.Top - ctrl.Top) <= 10 And (triangle26_6.Top - ctrl.Top) >= -10 And (triangle26_6.Left - (ctrl.Left - 30)) <= 10 And (triangle26_6.Left - (ctrl.Left - 30)) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle26_6.Top = ctrl.Top
                                        triangle26_6.Left = ctrl.Left - 30
                                        triangle26_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this placement. Nothing in this
                                        ' sub reads it, and it is not cleared with the other flags
                                        ' at the start.
                                        gauche = 1
                                    Else
                                        triangle26_6.Top = triangle26_1.Top
                                        triangle26_6.Left = triangle26_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The second neighbour here is a placed tile another 30 px further left (with the tile
            ' snapped at Left 70, one at Left 40). Its "d" edge must have colour 2 or 4, and
            ' chiffre3d is later paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle26_6.Left - 30) = ctrl2.Left And triangle26_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle26_6.Top = triangle26_1.Top
                                            triangle26_6.Left = triangle26_1.Left
                                            triangle26_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If


                        Next
                    Next
                Next
            End If

            ' The upper-neighbour check is the same as in the first placement but sets trh2.
            ' chiffre4b is the same field the first placement uses; only one placement reaches the
            ' window per release.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If (triangle26_6.Top - 53) = ctrl3.Top And triangle26_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle26_6.Top = triangle26_1.Top
                                            triangle26_6.Left = triangle26_1.Left
                                            triangle26_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap check as above, now against the left-hand snapped position.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If (triangle26_6.Top = ctrl4.Top And triangle26_6.Left = ctrl4.Left) And ctrl4.Name <> "triangle26_6" Then
                                    triangle26_6.Enabled = True
                                    triangle26_6.Top = triangle26_1.Top
                                    triangle26_6.Left = triangle26_1.Left
                                    triangle26_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Exercise window for the left-hand placement. Row 1 pairs chiffre2g with chiffre1d
            ' (4), row 2 pairs chiffre3d with chiffre1g (8), and row 3 pairs chiffre4b with
            ' chiffre1h (5), with the same ordering rules for each operation.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2g = 6 with operation 2 shows "6 - 4".
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If

                        calcul.signe3.Text = ":"
                    End If
                End If

                ' Same "/" placeholders and disabled boxes for rows whose neighbour did not match.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' Third placement, tried only when neither side placement found an anchor. The tile is
        ' taken as lying directly below an anchor, 53 px lower at the same Left, and the anchor's
        ' "b" edge must have colour 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle26_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: anchor at Left 100, Top 200 and tile dropped at Left
                                ' 104, Top 250 give 250 - 200 - 53 = -3 and 104 - 100 = 4, both
                                ' within ±10. The tile therefore snaps to Top 253, Left 100.
                                If (triangle26_6.Top - ctrl.Top - 53) <= 10 And (triangle26_6.Top - ctrl.Top - 53) >= -10 And (triangle26_6.Left - ctrl.Left) <= 10 And (triangle26_6.Left - ctrl.Left) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle26_6.Top = ctrl.Top + 53
                                        triangle26_6.Left = ctrl.Left
                                        triangle26_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle26_6.Top = triangle26_1.Top
                                        triangle26_6.Left = triangle26_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' A placed tile 30 px to the left on the new row must show colour 2 or 4 on its "d"
            ' edge. Its number goes to chiffre3d and is later paired with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If (triangle26_6.Left - 30) = ctrl2.Left And triangle26_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle26_6.Top = triangle26_1.Top
                                            triangle26_6.Left = triangle26_1.Left
                                            triangle26_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If


                        Next
                    Next
                Next
            End If

            ' A placed tile 30 px to the right must show colour 1 or 4 on its "g" edge. Its number
            ' goes to chiffre4g and is later paired with chiffre1d, so here the trh flag and row 3
            ' stand for a side neighbour, not an upper one.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If (triangle26_6.Left + 30) = ctrl3.Left And triangle26_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle26_6.Top = triangle26_1.Top
                                            triangle26_6.Left = triangle26_1.Left
                                            triangle26_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check, now against the position just below the anchor.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then


                                If (triangle26_6.Top = ctrl4.Top And triangle26_6.Left = ctrl4.Left) And ctrl4.Name <> "triangle26_6" Then
                                    triangle26_6.Enabled = True
                                    triangle26_6.Top = triangle26_1.Top
                                    triangle26_6.Left = triangle26_1.Left
                                    triangle26_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Exercise window for the lower placement. Row 1 pairs the anchor's chiffre2b with
            ' chiffre1h (5), row 2 pairs chiffre3d with chiffre1g (8), and row 3 pairs chiffre4g
            ' with chiffre1d (4).
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    ' For example, chiffre2b = 7 with operation 1 shows "7 + 5".
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If

                ' Placeholders for unmatched rows, as in the other two placements.
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' When no placement found an anchor, the tile returns to triangle26_1's position. Enabled
        ' is left alone because each branch disables the tile only in the same step that sets its
        ' trg flag.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle26_6.Top = triangle26_1.Top
            triangle26_6.Left = triangle26_1.Left
        End If

        ' Only a drop that found an anchor and passed every check without an early exit is
        ' counted. compteurtriangle is not local, so the count accumulates across releases, and
        ' compteur displays it.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
