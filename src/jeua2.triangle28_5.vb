' Handles the release of the draggable triangle28_5 piece on Panel1 and tries to lock it against a
' piece that is already placed. It tries three alignments in turn: to the right of a placed piece,
' then to its left, then above it. Each later alignment runs only if the earlier ones did not
' snap. After a snap it checks the other sides for matching neighbours and refuses the spot if an
' odd-numbered placed piece already sits there. It then opens a calculseul window filled with one
' arithmetic line per matched side. Any refusal or miss sends the piece back to where triangle28_2
' sits.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Called when a mouse button is released over triangle28_5. The handler reads and writes many
    ''' form-level fields (the tr flags, the chiffre values, couleur, couleur1, chiffre, the loop
    ''' strings and compteurtriangle), so their values carry over between releases of any piece that
    ''' shares them. Each Exit Sub below leaves the piece back at triangle28_2's position and skips
    ''' the counter update at the end.
    ''' </summary>
    Private Sub triangle28_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle28_5.MouseUpEvent
        ' Right button (2) hides this piece and shows triangle28_6 in front in its place. The
        ' placement checks below do not run for triangle28_5.
        If e.button = 2 Then
            triangle28_5.Visible = False
            triangle28_6.Visible = True
            triangle28_6.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. Any other button apart from the right one leaves
        ' that flag unchanged but still runs all the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The tr flags are form fields that are read after the loops to decide what to show. They
        ' must be cleared on every release, or a match from an earlier drop would leak into this
        ' one. trgN records a snap by strategy N, trdN records a matched side neighbour and trhN
        ' records a matched piece below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are fixed side values for this piece: 1 on the left edge, 8 on the right and 7 at
        ' the bottom. Each is paired with the facing value of a neighbour to build one line of the
        ' operation window. For example, chiffre1g faces chiffre2d when the piece lands to the
        ' right of another.
        chiffre1g = 1
        chiffre1d = 8
        chiffre1b = 7


        ' This is the first strategy, snapping to the right of a placed piece. Only names with
        ' suffix 2, 4 or 6 are looked up, and each name is searched for across every control in
        ' Panel1. That makes 61 × 3 full scans of the panel.
        For a = 1 To 61
            For b = 2 To 6 Step +2
                ' This builds a candidate name such as "triangle12_4". A name with no matching
                ' control simply never passes the Name test.
                triangle = "triangle" & a & "_" & b
                For Each ctrl As Control In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed. The Top test ignores pieces
                        ' that are not above socle1 by at least one piece height, which excludes
                        ' pieces still resting in the tray.
                        If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' "triangle" is eight characters long, so Mid from position 9 keeps
                            ' the "12_4" suffix. The key becomes "coul12_4d", the right-side
                            ' colour key of that piece, which couleur_triangle uses before couleur
                            ' is tested.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop counts as near when it lands within 10 pixels in both axes
                            ' of the slot 30 pixels right of ctrl. For example, if ctrl sits at
                            ' Left 100 and Top 200 and the piece is dropped at Left 134 and Top
                            ' 195, the offsets are 4 and −5, so it qualifies.
                            If triangle28_5.Top - ctrl.Top <= 10 And triangle28_5.Top - ctrl.Top >= -10 And triangle28_5.Left - (ctrl.Left + 30) <= 10 And triangle28_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' les triangles sont proches et il ya bien un triangle noir à droite
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage is run on the same right-side key and its result
                                    ' is read from chiffred. That value becomes the left operand
                                    ' of the first line.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece snaps exactly into the slot, so the later
                                    ' neighbour checks can use exact equality instead of a
                                    ' tolerance.
                                    triangle28_5.Top = ctrl.Top
                                    triangle28_5.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which is the same
                                    ' state the searches look for on other pieces. The refusal
                                    ' paths further down set Enabled back to True.
                                    triangle28_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A near piece with the wrong colour refuses the drop. The
                                    ' piece returns to triangle28_2's spot and the handler stops
                                    ' before any window is shown or the counter changes.
                                    triangle28_5.Top = triangle28_2.Top
                                    triangle28_5.Left = triangle28_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The piece now sits on the grid. This loop looks for a placed piece exactly 30 pixels to
        ' its right on the same row, whose left-side colour must be 1 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step +2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 As Control In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If Not ctrl2.Enabled Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' This uses exact coordinates with no tolerance, so only a
                                ' neighbour aligned on the same 30-pixel step matches.
                                If triangle28_5.Left + 30 = ctrl2.Left And triangle28_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A clashing neighbour undoes the snap. The piece moves
                                        ' back and is re-enabled so it can be dragged again.
                                        triangle28_5.Top = triangle28_2.Top
                                        triangle28_5.Left = triangle28_2.Left
                                        triangle28_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This looks for a placed piece 53 pixels directly below, the vertical grid step used
        ' throughout. Its upper-side colour must be 2 or 4, and its value goes into chiffre4h for
        ' the third line.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step +2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 As Control In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle28_5.Top + 53 = ctrl3.Top And triangle28_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle28_5.Top = triangle28_2.Top
                                        triangle28_5.Left = triangle28_2.Left
                                        triangle28_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' This is an overlap check against pieces with suffix 1, 3 or 5. If one that is already
        ' placed occupies exactly the same spot, the drop is cancelled even though the colours
        ' matched.
        For h = 1 To 61
            For i = 1 To 5 Step +2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 As Control In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not ctrl4.Enabled Then
                            ' triangle28_5 is itself an odd-suffix piece, so the name test keeps
                            ' it from matching itself.
                            If triangle28_5.Top = ctrl4.Top And triangle28_5.Left = ctrl4.Left And ctrl4.Name <> "triangle28_5" Then


                                ' The checks above may already have disabled the piece. Enabled is
                                ' set before moving it back so the piece remains draggable.
                                triangle28_5.Enabled = (True)
                                triangle28_5.Top = triangle28_2.Top
                                triangle28_5.Left = triangle28_2.Left
                                triangle28_5.Enabled = (True)
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A new calculseul window is created and shown for each successful snap by the first
        ' strategy. Its labels are filled after Show, so they update on a window that is already
        ' visible.
        If trg1 = 1 Then
            Dim fenetre As New calculseul
            fenetre.Show()
            ' operation chooses the sign: 1 adds, 2 subtracts, 3 multiplies and 4 divides. Any
            ' other value leaves the first line's labels unset.
            If operation = 1 Then
                fenetre.chiffre1.Text = chiffre2d
                fenetre.chiffre2.Text = chiffre1g
                fenetre.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, so the result is never negative.
                ' With chiffre2d = 3 and chiffre1g = 1, the line reads 3 − 1. With chiffre2d = 0,
                ' the line reads 1 − 0.
                If chiffre2d > chiffre1g Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If
                fenetre.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 × Rnd + 1) gives 1 or 2. This picks
                ' either order of the two factors at random.
                Randomize()
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If
                fenetre.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division also puts the larger value first, the same ordering used for
                ' subtraction.
                If chiffre2d > chiffre1g Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If
                fenetre.signe1.Text = ":"
            End If

            ' The second line is filled only when a matching right neighbour was found. It pairs
            ' that neighbour's left value with this piece's right value of 8.
            If trd1 = 1 Then
                If operation = 1 Then
                    fenetre.chiffre3.Text = chiffre3g
                    fenetre.chiffre4.Text = chiffre1d
                    fenetre.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        fenetre.chiffre3.Text = chiffre3g
                        fenetre.chiffre4.Text = chiffre1d
                    Else
                        fenetre.chiffre3.Text = chiffre1d
                        fenetre.chiffre4.Text = chiffre3g
                    End If
                    fenetre.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        fenetre.chiffre3.Text = chiffre3g
                        fenetre.chiffre4.Text = chiffre1d
                    Else
                        fenetre.chiffre3.Text = chiffre1d
                        fenetre.chiffre4.Text = chiffre3g
                    End If
                    fenetre.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        fenetre.chiffre3.Text = chiffre3g
                        fenetre.chiffre4.Text = chiffre1d
                    Else
                        fenetre.chiffre3.Text = chiffre1d
                        fenetre.chiffre4.Text = chiffre3g
                    End If
                    fenetre.signe2.Text = ":"
                End If
            End If

            ' The third line is filled only when a matching piece below was found. It pairs that
            ' piece's value with this piece's bottom value of 7.
            If trh1 = 1 Then
                If operation = 1 Then
                    fenetre.chiffre5.Text = chiffre4h
                    fenetre.chiffre6.Text = chiffre1b
                    fenetre.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        fenetre.chiffre5.Text = chiffre4h
                        fenetre.chiffre6.Text = chiffre1b
                    Else
                        fenetre.chiffre5.Text = chiffre1b
                        fenetre.chiffre6.Text = chiffre4h
                    End If
                    fenetre.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        fenetre.chiffre5.Text = chiffre4h
                        fenetre.chiffre6.Text = chiffre1b
                    Else
                        fenetre.chiffre5.Text = chiffre1b
                        fenetre.chiffre6.Text = chiffre4h
                    End If
                    fenetre.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        fenetre.chiffre5.Text = chiffre4h
                        fenetre.chiffre6.Text = chiffre1b
                    Else
                        fenetre.chiffre5.Text = chiffre1b
                        fenetre.chiffre6.Text = chiffre4h
                    End If
                    fenetre.signe3.Text = ":"
                End If
            End If

            ' Lines with no matched neighbour show "/" and their answer boxes are disabled, so the
            ' window only asks for results that exist.
            If trd1 = 0 Then
                fenetre.chiffre3.Text = "/"
                fenetre.chiffre4.Text = "/"
                fenetre.resultat2.Text = "/"
                fenetre.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                fenetre.chiffre5.Text = "/"
                fenetre.chiffre6.Text = "/"
                fenetre.resultat3.Text = "/"
                fenetre.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra lines are missing, which leaves just
            ' the first line to answer.
            If trd1 = 0 And trh1 = 0 Then
                fenetre.total.Text = "/"
                fenetre.total.Enabled = False
            End If

            ' When chiffremultiple is 1, every filled line gets a "nombrechiffre x" prefix on both
            ' operands. The m3 to m6 labels are set only for the lines that were actually filled.
            If chiffremultiple = 1 Then
                fenetre.m1.Text = nombrechiffre & " x"
                fenetre.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    fenetre.m3.Text = nombrechiffre & " x"
                    fenetre.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    fenetre.m5.Text = nombrechiffre & " x"
                    fenetre.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If
        ' This is the second strategy, tried only if the right-side snap did not happen. It snaps
        ' the piece to the left of a placed piece and pairs that piece's left value with this
        ' piece's right value of 8.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step +2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl As Control In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target slot is 30 pixels left of ctrl. For example, with
                                ' ctrl at Left 100, a drop at Left 75 gives an offset of 75 − 70 =
                                ' 5, so it snaps to 70.
                                If triangle28_5.Top - ctrl.Top <= 10 And triangle28_5.Top - ctrl.Top >= -10 And triangle28_5.Left - (ctrl.Left - 30) <= 10 And triangle28_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's left-side value, read through the "g"
                                        ' key, becomes the first operand.
                                        chiffre2g = chiffreg
                                        triangle28_5.Top = ctrl.Top
                                        triangle28_5.Left = ctrl.Left - 30
                                        triangle28_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this strategy. It is not cleared
                                        ' at the start of this handler.
                                        gauche = 1
                                    Else
                                        triangle28_5.Top = triangle28_2.Top
                                        triangle28_5.Left = triangle28_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After snapping, the piece's right side touches ctrl. This check looks at the other
            ' side, a placed piece 30 pixels to the left, whose right-side colour must be 3 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step +2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 As Control In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The neighbour's value goes into chiffre3d and is later
                                    ' paired with this piece's left value of 1.
                                    If triangle28_5.Left - 30 = ctrl2.Left And triangle28_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle28_5.Top = triangle28_2.Top
                                            triangle28_5.Left = triangle28_2.Left
                                            triangle28_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The below-neighbour check is the same as in the first strategy and uses the same
            ' 53-pixel step and colour rule.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step +2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 As Control In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle28_5.Top + 53 = ctrl3.Top And triangle28_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle28_5.Top = triangle28_2.Top
                                            triangle28_5.Left = triangle28_2.Left
                                            triangle28_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This runs the same odd-suffix overlap test as in the first strategy. Even here it
            ' executes before trg2 is consulted, so it also runs when nothing snapped.
            For h = 1 To 61
                For i = 1 To 5 Step +2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 As Control In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle28_5.Top = ctrl4.Top And triangle28_5.Left = ctrl4.Left And ctrl4.Name <> "triangle28_5" Then


                                    triangle28_5.Enabled = (True)
                                    triangle28_5.Top = triangle28_2.Top
                                    triangle28_5.Left = triangle28_2.Left
                                    triangle28_5.Enabled = (True)
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The window is built exactly as in the first strategy, but with the neighbour values
            ' read from the opposite sides.
            If trg2 = 1 Then
                Dim fenetre As New calculseul
                fenetre.Show()
                If operation = 1 Then
                    ' For the second strategy, the first line pairs the neighbour's left value
                    ' with this piece's right value of 8. For example, with chiffre2g = 5 and
                    ' subtraction, the line reads 8 − 5.
                    fenetre.chiffre1.Text = chiffre2g
                    fenetre.chiffre2.Text = chiffre1d
                    fenetre.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        fenetre.chiffre1.Text = chiffre2g
                        fenetre.chiffre2.Text = chiffre1d
                    Else
                        fenetre.chiffre1.Text = chiffre1d
                        fenetre.chiffre2.Text = chiffre2g
                    End If
                    fenetre.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        fenetre.chiffre1.Text = chiffre2g
                        fenetre.chiffre2.Text = chiffre1d
                    Else
                        fenetre.chiffre1.Text = chiffre1d
                        fenetre.chiffre2.Text = chiffre2g
                    End If
                    fenetre.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        fenetre.chiffre1.Text = chiffre2g
                        fenetre.chiffre2.Text = chiffre1d
                    Else
                        fenetre.chiffre1.Text = chiffre1d
                        fenetre.chiffre2.Text = chiffre2g
                    End If
                    fenetre.signe1.Text = ":"
                End If

                ' The second line uses the left-hand neighbour's right value against this piece's
                ' left value of 1.
                If trd2 = 1 Then
                    If operation = 1 Then
                        fenetre.chiffre3.Text = chiffre3d
                        fenetre.chiffre4.Text = chiffre1g
                        fenetre.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        fenetre.chiffre5.Text = chiffre4h
                        fenetre.chiffre6.Text = chiffre1b
                        fenetre.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            fenetre.chiffre5.Text = chiffre4h
                            fenetre.chiffre6.Text = chiffre1b
                        Else
                            fenetre.chiffre5.Text = chiffre1b
                            fenetre.chiffre6.Text = chiffre4h
                        End If
                        fenetre.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            fenetre.chiffre5.Text = chiffre4h
                            fenetre.chiffre6.Text = chiffre1b
                        Else
                            fenetre.chiffre5.Text = chiffre1b
                            fenetre.chiffre6.Text = chiffre4h
                        End If
                        fenetre.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            fenetre.chiffre5.Text = chiffre4h
                            fenetre.chiffre6.Text = chiffre1b
                        Else
                            fenetre.chiffre5.Text = chiffre1b
                            fenetre.chiffre6.Text = chiffre4h
                        End If
                        fenetre.signe3.Text = ":"
                    End If
                End If

                ' The "/" filling and disabling of missing lines follows the same rules as in the
                ' first strategy.
                If trd2 = 0 Then
                    fenetre.chiffre3.Text = "/"
                    fenetre.chiffre4.Text = "/"
                    fenetre.resultat2.Text = "/"
                    fenetre.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    fenetre.chiffre5.Text = "/"
                    fenetre.chiffre6.Text = "/"
                    fenetre.resultat3.Text = "/"
                    fenetre.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    fenetre.total.Text = "/"
                    fenetre.total.Enabled = False
                End If

                ' The same multiplier prefix rule applies, here keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    fenetre.m1.Text = nombrechiffre & " x"
                    fenetre.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        fenetre.m3.Text = nombrechiffre & " x"
                        fenetre.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        fenetre.m5.Text = nombrechiffre & " x"
                        fenetre.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If

        ' This is the third strategy, tried only when neither horizontal snap happened. It places
        ' the piece directly above a placed piece and pairs that piece's upper value with this
        ' piece's bottom value of 7.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step +2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl As Control In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not ctrl.Enabled And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The sum Top − ctrl.Top + 53 measures the distance from the slot
                                ' 53 pixels above ctrl. For example, with ctrl at Top 200, a drop
                                ' at Top 150 gives 3, so the piece snaps to Top 147.
                                If triangle28_5.Top - ctrl.Top + 53 <= 10 And triangle28_5.Top - ctrl.Top + 53 >= -10 And triangle28_5.Left - ctrl.Left <= 10 And triangle28_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The piece is placed exactly one vertical step above the
                                        ' target and in the same column.
                                        triangle28_5.Top = ctrl.Top - 53
                                        triangle28_5.Left = ctrl.Left
                                        triangle28_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle28_5.Top = triangle28_2.Top
                                        triangle28_5.Left = triangle28_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This looks for a placed neighbour 30 pixels to the left whose right-side colour is 3
            ' or 4. On a match it fills chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step +2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 As Control In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not ctrl2.Enabled Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle28_5.Left - 30 = ctrl2.Left And triangle28_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle28_5.Top = triangle28_2.Top
                                            triangle28_5.Left = triangle28_2.Left
                                            triangle28_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' This looks for a placed neighbour 30 pixels to the right whose left-side colour is 1
            ' or 4. It sets the same trd3 flag as the left-side check, storing its value in
            ' chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step +2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 As Control In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not ctrl3.Enabled Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle28_5.Left + 30 = ctrl3.Left And triangle28_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle28_5.Top = triangle28_2.Top
                                            triangle28_5.Left = triangle28_2.Left
                                            triangle28_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This runs the same overlap test against placed odd-suffix pieces before any window
            ' is opened for this strategy.
            For h = 1 To 61
                For i = 1 To 5 Step +2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 As Control In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not ctrl4.Enabled Then
                                If triangle28_5.Top = ctrl4.Top And triangle28_5.Left = ctrl4.Left And ctrl4.Name <> "triangle28_5" Then
                                    triangle28_5.Enabled = (True)
                                    triangle28_5.Top = triangle28_2.Top
                                    triangle28_5.Left = triangle28_2.Left
                                    triangle28_5.Enabled = (True)
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The window for the third strategy takes its first line from the piece below against
            ' the bottom value of 7.
            If trg3 = 1 Then
                Dim fenetre As New calculseul
                fenetre.Show()
                If operation = 1 Then
                    ' For example, with chiffre2h = 4 and addition, the first line reads 4 + 7.
                    fenetre.chiffre1.Text = chiffre2h
                    fenetre.chiffre2.Text = chiffre1b
                    fenetre.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        fenetre.chiffre1.Text = chiffre2h
                        fenetre.chiffre2.Text = chiffre1b
                    Else
                        fenetre.chiffre1.Text = chiffre1b
                        fenetre.chiffre2.Text = chiffre2h
                    End If
                    fenetre.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        fenetre.chiffre1.Text = chiffre2h
                        fenetre.chiffre2.Text = chiffre1b
                    Else
                        fenetre.chiffre1.Text = chiffre1b
                        fenetre.chiffre2.Text = chiffre2h
                    End If
                    fenetre.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        fenetre.chiffre1.Text = chiffre2h
                        fenetre.chiffre2.Text = chiffre1b
                    Else
                        fenetre.chiffre1.Text = chiffre1b
                        fenetre.chiffre2.Text = chiffre2h
                    End If
                    fenetre.signe1.Text = ":"
                End If

                ' When trd3 is set, the second line pairs chiffre3d with this piece's left value
                ' of 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        fenetre.chiffre3.Text = chiffre3d
                        fenetre.chiffre4.Text = chiffre1g
                        fenetre.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        fenetre.chiffre5.Text = chiffre4h
                        fenetre.chiffre6.Text = chiffre1b
                        fenetre.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            fenetre.chiffre5.Text = chiffre4h
                            fenetre.chiffre6.Text = chiffre1b
                        Else
                            fenetre.chiffre5.Text = chiffre1b
                            fenetre.chiffre6.Text = chiffre4h
                        End If
                        fenetre.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            fenetre.chiffre5.Text = chiffre4h
                            fenetre.chiffre6.Text = chiffre1b
                        Else
                            fenetre.chiffre5.Text = chiffre1b
                            fenetre.chiffre6.Text = chiffre4h
                        End If
                        fenetre.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            fenetre.chiffre5.Text = chiffre4h
                            fenetre.chiffre6.Text = chiffre1b
                        Else
                            fenetre.chiffre5.Text = chiffre1b
                            fenetre.chiffre6.Text = chiffre4h
                        End If
                        fenetre.signe3.Text = ":"
                    End If
                End If

                ' Missing lines are shown as "/" and disabled, under the same rules as in the two
                ' other strategies.
                If trd3 = 0 Then
                    fenetre.chiffre3.Text = "/"
                    fenetre.chiffre4.Text = "/"
                    fenetre.resultat2.Text = "/"
                    fenetre.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    fenetre.chiffre5.Text = "/"
                    fenetre.chiffre6.Text = "/"
                    fenetre.resultat3.Text = "/"
                    fenetre.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    fenetre.total.Text = "/"
                    fenetre.total.Enabled = False
                End If


                If chiffremultiple = 1 Then
                    fenetre.m1.Text = nombrechiffre & " x"
                    fenetre.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        fenetre.m3.Text = nombrechiffre & " x"
                        fenetre.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        fenetre.m5.Text = nombrechiffre & " x"
                        fenetre.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Any successful snap increments compteurtriangle and shows it in compteur. Refusals never
        ' reach this point because they leave through Exit Sub.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no strategy found a near piece, the drop is simply discarded and the piece goes
        ' back to triangle28_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle28_5.Top = triangle28_2.Top
            triangle28_5.Left = triangle28_2.Left
        End If
    End Sub
End Class
