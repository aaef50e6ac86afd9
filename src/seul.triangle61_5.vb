' Handles the mouse release on the triangle61_5 piece. A left release tries to snap the piece
' beside an already placed even-numbered triangle, collects the numbers on each touching edge, and
' opens a calculseul form with one arithmetic exercise per touching pair. Three placements are
' tried in turn: to the right of a neighbour (trg1), to its left (trg2), then above it (trg3),
' each only when the earlier ones snapped nothing. Every edge test puts an edge name in
' Module2.couleur1, calls couleur_triangle and reads Module2.couleur. On a match it puts the same
' name in Module2.chiffre, calls chiffrage and reads the edge's number. A rejected colour, or
' landing on a placed odd-numbered triangle, sends the piece back to triangle61_2's position and
' ends the handler.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' e.button carries the mouse button, and only the values 1 and 2 are tested. Control leaves
    ''' this handler in one of two ways: an early Exit Sub that puts the piece back at
    ''' triangle61_2's position, or the end of the method after the exercise form and the counter
    ''' are updated.
    ''' </summary>
    Private Sub triangle61_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle61_5.MouseUpEvent


        ' The right button (2) hides this control and shows triangle61_6 in front. The snap logic
        ' below does not run for triangle61_5 afterwards.
        If (e.button = 2) Then
            Me.triangle61_5.Visible = False
            Me.triangle61_6.Visible = True
            Me.triangle61_6.BringToFront()
            Exit Sub
        End If

        If (e.button = 1) Then
            ' Only a left release clears _mouseDown. A release with any button other than 1 or 2
            ' still runs the whole placement logic below and leaves _mouseDown unchanged.
            _mouseDown = False
        End If

        ' The success flags live in Module2 and would keep their values from the previous drop, so
        ' all nine are cleared first. trgN records that placement N snapped. trdN and trhN record
        ' that placement N also found a second and a third touching edge, which control whether
        ' rows 2 and 3 of the exercise form are filled.
        Module2.trg1 = 0
        Module2.trd1 = 0
        Module2.trh1 = 0
        Module2.trg2 = 0
        Module2.trd2 = 0
        Module2.trh2 = 0
        Module2.trg3 = 0
        Module2.trd3 = 0
        Module2.trh3 = 0
        ' These are the numbers this piece contributes to the exercises. The code pairs chiffre1g
        ' with a neighbour's d edge, chiffre1d with a neighbour's g edge and chiffre1b with a
        ' neighbour's h edge.
        Module2.chiffre1g = 6
        Module2.chiffre1d = 5
        Module2.chiffre1b = 1


        ' First placement: look for a placed triangle whose d edge the piece was dropped against.
        ' Names are built as triangle<a>_<b>, with a from 1 to 61 and b in 2, 4, 6, giving 183
        ' names, and each name is found by a full pass over Panel1.Controls. The counters, the
        ' names and ctrl are Module2 fields, not locals.
        Module2.a = 1
        Do While Module2.a <= 61
            Module2.b = 2
            Do While Module2.b <= 6
                Module2.triangle = "triangle" & Module2.a & "_" & Module2.b
                For Each Module2.ctrl In Panel1.Controls
                    If Module2.ctrl.Name = Module2.triangle Then
                        ' Only disabled controls count as placed pieces. A neighbour must also
                        ' have its Top more than one piece height above socle1: with socle1.Top =
                        ' 500 and a height of 53, ctrl.Top must be below 447.
                        If Module2.ctrl.Enabled = False And Module2.ctrl.Top < Me.socle1.Top - Me.triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-character "triangle" prefix and
                            ' keeps the rest, since 12 characters cover any suffix up to "61_6".
                            ' So triangle12_4 yields coul12_4d, the name of that triangle's d
                            ' edge.
                            Module2.couleur1 = "coul" & Mid(Module2.triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' Loose drop test: the piece must lie within 10 pixels of the slot
                            ' that is 30 pixels right of the neighbour at the same Top. Example: a
                            ' neighbour at Left 200, Top 100 and a piece at Left 235, Top 95 give
                            ' 235 - 230 = 5 and 95 - 100 = -5, both inside, so the piece snaps to
                            ' Left 230, Top 100.
                            If Me.triangle61_5.Top - Module2.ctrl.Top <= 10 And Me.triangle61_5.Top - Module2.ctrl.Top >= -10 And Me.triangle61_5.Left - (Module2.ctrl.Left + 30) <= 10 And Me.triangle61_5.Left - (Module2.ctrl.Left + 30) >= -10 Then
                                ' On a d edge only colour codes 3 and 4 are accepted; any other
                                ' code rejects the drop outright.
                                If Module2.couleur = 3 Or Module2.couleur = 4 Then
                                    ' chiffrage receives the same edge name through chiffre, and
                                    ' its result is read from chiffred and kept as chiffre2d for
                                    ' row 1 of the exercise.
                                    Module2.chiffre = "coul" & Mid(Module2.triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    Module2.chiffre2d = Module2.chiffred
                                    ' The snap copies the neighbour's Top and its Left plus 30
                                    ' exactly. The later neighbour tests use exact equality and
                                    ' depend on this.
                                    Me.triangle61_5.Top = Module2.ctrl.Top
                                    Me.triangle61_5.Left = Module2.ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, the same test the
                                    ' scans use to find neighbours. The scan keeps going after a
                                    ' match, so a later matching neighbour can run this branch
                                    ' again.
                                    Me.triangle61_5.Enabled = False
                                    Module2.trg1 = 1

                                Else
                                    ' Wrong colour: the piece goes back to triangle61_2's position
                                    ' and the handler ends. The counter, the exercise form and the
                                    ' final reset are all skipped.
                                    Me.triangle61_5.Top = Me.triangle61_2.Top
                                    Me.triangle61_5.Left = Me.triangle61_2.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If

                Next

                ' Stepping by 2 keeps b on 2, 4 and 6. Odd-numbered triangles are only looked at
                ' by the overlap scan further down.
                Module2.b = Module2.b + 2
            Loop

            Module2.a = Module2.a + 1
        Loop

        ' Second edge for the first placement: a placed neighbour exactly 30 pixels to the right
        ' of the snapped piece, at the same Top. No tolerance is used because the piece now sits
        ' on the snapped grid.
        If Module2.trg1 = 1 Then
            Module2.c = 1
            Do While Module2.c <= 61
                Module2.d = 2
                Do While Module2.d <= 6
                    Module2.triangle2 = "triangle" & Module2.c & "_" & Module2.d
                    For Each Module2.ctrl2 In Panel1.Controls
                        If Module2.ctrl2.Name = Module2.triangle2 Then
                            If Module2.ctrl2.Enabled = False Then
                                ' The neighbour's g edge faces the piece here, so the g edge name
                                ' is built.
                                Module2.couleur1 = "coul" & Mid(Module2.triangle2, 9, 12) & "g"
                                Call couleur_triangle()

                                If (Me.triangle61_5.Left + 30) = Module2.ctrl2.Left And Me.triangle61_5.Top = Module2.ctrl2.Top Then
                                    ' A g edge accepts codes 2 and 4. The neighbour's number
                                    ' becomes chiffre3g for row 2, and trd1 marks that row as
                                    ' present.
                                    If Module2.couleur = 2 Or Module2.couleur = 4 Then
                                        Module2.chiffre = "coul" & Mid(Module2.triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        Module2.chiffre3g = Module2.chiffreg
                                        Module2.trd1 = 1

                                    Else
                                        ' A mismatching second edge undoes the snap. The piece
                                        ' goes back to triangle61_2's position and is re-enabled,
                                        ' so the scans no longer treat it as placed.
                                        Me.triangle61_5.Top = Me.triangle61_2.Top
                                        Me.triangle61_5.Left = Me.triangle61_2.Left
                                        Me.triangle61_5.Enabled = True
                                        Exit Sub

                                    End If
                                End If

                            End If
                        End If
                    Next
                    Module2.d = Module2.d + 2
                Loop
                Module2.c = Module2.c + 1
            Loop

        End If

        ' Third edge: a placed neighbour whose Top is exactly 53 pixels below the piece, at the
        ' same Left. Its h edge is built into the name.
        If Module2.trg1 = 1 Then
            Module2.f = 1
            Do While Module2.f <= 61
                Module2.g = 2
                Do While Module2.g <= 6
                    Module2.triangle3 = "triangle" & Module2.f & "_" & Module2.g
                    For Each Module2.ctrl3 In Panel1.Controls
                        If Module2.ctrl3.Name = Module2.triangle3 Then
                            If Module2.ctrl3.Enabled = False Then
                                Module2.couleur1 = "coul" & Mid(Module2.triangle3, 9, 12) & "h"
                                Call couleur_triangle()

                                If (Me.triangle61_5.Top + 53) = Module2.ctrl3.Top And Me.triangle61_5.Left = Module2.ctrl3.Left Then
                                    ' On an h edge any code from 1 to 4 is accepted. The number
                                    ' goes to chiffre4h for row 3, and trh1 marks that row as
                                    ' present.
                                    If Module2.couleur = 1 Or Module2.couleur = 2 Or Module2.couleur = 3 Or Module2.couleur = 4 Then
                                        Module2.chiffre = "coul" & Mid(Module2.triangle3, 9, 12) & "h"
                                        chiffrage()
                                        Module2.chiffre4h = Module2.chiffreh
                                        Module2.trh1 = 1

                                    Else
                                        Me.triangle61_5.Top = Me.triangle61_2.Top
                                        Me.triangle61_5.Left = Me.triangle61_2.Left
                                        Me.triangle61_5.Enabled = True
                                        Exit Sub

                                    End If
                                End If

                            End If
                        End If
                    Next
                    Module2.g = Module2.g + 2
                Loop
                Module2.f = Module2.f + 1
            Loop

        End If

        ' Overlap check over the odd-numbered triangles (i = 1, 3, 5), which runs whatever the
        ' first placement found. A placed one at exactly the piece's Top and Left sends the piece
        ' back and ends the handler. The name test matters: once snapped, the piece is itself
        ' disabled and would otherwise match itself.
        Module2.h = 1
        Do While Module2.h <= 61
            Module2.i = 1
            Do While Module2.i <= 5
                Module2.triangle4 = "triangle" & Module2.h & "_" & Module2.i
                For Each Module2.ctrl4 In Panel1.Controls
                    If Module2.ctrl4.Name = Module2.triangle4 Then
                        If Module2.ctrl4.Enabled = False Then
                            If Me.triangle61_5.Top = Module2.ctrl4.Top And Me.triangle61_5.Left = Module2.ctrl4.Left And Module2.ctrl4.Name <> "triangle61_5" Then
                                Me.triangle61_5.Enabled = True
                                Me.triangle61_5.Top = Me.triangle61_2.Top
                                Me.triangle61_5.Left = Me.triangle61_2.Left
                                Me.triangle61_5.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
                Module2.i = Module2.i + 2
            Loop

            Module2.h = Module2.h + 1
        Loop

        ' The first placement succeeded, so a new calculseul window is created and shown for this
        ' drop. Timer2 is started and valide is set to "1" at the same time.
        If Module2.trg1 = 1 Then
            Dim AfficheSeul As New calculseul
            AfficheSeul.Show()
            Me.Timer2.Enabled = True
            Me.valide.Text = "1"

            ' operation selects the exercise. 1 is addition in fixed order, 2 is subtraction and 4
            ' is division with the larger number first, and 3 is multiplication in random order.
            ' Row 1 pairs the neighbour's d number chiffre2d with chiffre1g.
            If Module2.operation = 1 Then
                AfficheSeul.chiffre1.Text = Module2.chiffre2d
                AfficheSeul.chiffre2.Text = Module2.chiffre1g
                AfficheSeul.signe1.Text = "+"

            ElseIf Module2.operation = 2 Then
                ' Example: chiffre2d = 3 and chiffre1g = 6 make the test false, so the row reads 6
                ' - 3 rather than 3 - 6.
                If Module2.chiffre2d > Module2.chiffre1g Then
                    AfficheSeul.chiffre1.Text = Module2.chiffre2d
                    AfficheSeul.chiffre2.Text = Module2.chiffre1g

                Else
                    AfficheSeul.chiffre1.Text = Module2.chiffre1g
                    AfficheSeul.chiffre2.Text = Module2.chiffre2d

                End If
                AfficheSeul.signe1.Text = "-"

            ElseIf Module2.operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with about equal chance. A 1 keeps the neighbour's number first and a 2
                ' swaps the operands.
                Module2.mul = Int((2 * Rnd()) + 1)
                If Module2.mul = 1 Then
                    AfficheSeul.chiffre1.Text = Module2.chiffre2d
                    AfficheSeul.chiffre2.Text = Module2.chiffre1g

                Else
                    AfficheSeul.chiffre1.Text = Module2.chiffre1g
                    AfficheSeul.chiffre2.Text = Module2.chiffre2d

                End If
                AfficheSeul.signe1.Text = "x"

            ElseIf Module2.operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction. Example: 2 and 6
                ' become 6 : 2.
                If Module2.chiffre2d > Module2.chiffre1g Then
                    AfficheSeul.chiffre1.Text = Module2.chiffre2d
                    AfficheSeul.chiffre2.Text = Module2.chiffre1g

                Else
                    AfficheSeul.chiffre1.Text = Module2.chiffre1g
                    AfficheSeul.chiffre2.Text = Module2.chiffre2d

                End If
                AfficheSeul.signe1.Text = ":"

            End If

            ' Row 2 is filled only when a second neighbour was found. It pairs that neighbour's g
            ' number chiffre3g with chiffre1d, using the same per-operation ordering rules.
            If Module2.trd1 = 1 Then
                If Module2.operation = 1 Then
                    AfficheSeul.chiffre3.Text = Module2.chiffre3g
                    AfficheSeul.chiffre4.Text = Module2.chiffre1d
                    AfficheSeul.signe2.Text = "+"

                ElseIf Module2.operation = 2 Then
                    If Module2.chiffre3g > Module2.chiffre1d Then
                        AfficheSeul.chiffre3.Text = Module2.chiffre3g
                        AfficheSeul.chiffre4.Text = Module2.chiffre1d

                    Else
                        AfficheSeul.chiffre3.Text = Module2.chiffre1d
                        AfficheSeul.chiffre4.Text = Module2.chiffre3g

                    End If
                    AfficheSeul.signe2.Text = "-"

                ElseIf Module2.operation = 3 Then
                    ' The order for row 2 is drawn again with its own Rnd call, independent of row
                    ' 1's draw.
                    Randomize()
                    Module2.mul = Int((2 * Rnd()) + 1)
                    If Module2.mul = 1 Then
                        AfficheSeul.chiffre3.Text = Module2.chiffre3g
                        AfficheSeul.chiffre4.Text = Module2.chiffre1d

                    Else
                        AfficheSeul.chiffre3.Text = Module2.chiffre1d
                        AfficheSeul.chiffre4.Text = Module2.chiffre3g

                    End If
                    AfficheSeul.signe2.Text = "x"

                ElseIf Module2.operation = 4 Then
                    If Module2.chiffre3g > Module2.chiffre1d Then
                        AfficheSeul.chiffre3.Text = Module2.chiffre3g
                        AfficheSeul.chiffre4.Text = Module2.chiffre1d

                    Else
                        AfficheSeul.chiffre3.Text = Module2.chiffre1d
                        AfficheSeul.chiffre4.Text = Module2.chiffre3g

                    End If
                    AfficheSeul.signe2.Text = ":"

                End If
            End If

            ' Row 3 pairs the number from the neighbour below, chiffre4h, with chiffre1b.
            If Module2.trh1 = 1 Then
                If Module2.operation = 1 Then
                    AfficheSeul.chiffre5.Text = Module2.chiffre4h
                    AfficheSeul.chiffre6.Text = Module2.chiffre1b
                    AfficheSeul.signe3.Text = "+"

                ElseIf Module2.operation = 2 Then
                    If Module2.chiffre4h > Module2.chiffre1b Then
                        AfficheSeul.chiffre5.Text = Module2.chiffre4h
                        AfficheSeul.chiffre6.Text = Module2.chiffre1b

                    Else
                        AfficheSeul.chiffre5.Text = Module2.chiffre1b
                        AfficheSeul.chiffre6.Text = Module2.chiffre4h

                    End If
                    AfficheSeul.signe3.Text = "-"

                ElseIf Module2.operation = 3 Then
                    Randomize()
                    Module2.mul = Int((2 * Rnd()) + 1)
                    If Module2.mul = 1 Then
                        AfficheSeul.chiffre5.Text = Module2.chiffre4h
                        AfficheSeul.chiffre6.Text = Module2.chiffre1b

                    Else
                        AfficheSeul.chiffre5.Text = Module2.chiffre1b
                        AfficheSeul.chiffre6.Text = Module2.chiffre4h
                    End If
                    AfficheSeul.signe3.Text = "x"

                ElseIf Module2.operation = 4 Then
                    If Module2.chiffre4h > Module2.chiffre1b Then
                        AfficheSeul.chiffre5.Text = Module2.chiffre4h
                        AfficheSeul.chiffre6.Text = Module2.chiffre1b

                    Else
                        AfficheSeul.chiffre5.Text = Module2.chiffre1b
                        AfficheSeul.chiffre6.Text = Module2.chiffre4h

                    End If
                    AfficheSeul.signe3.Text = ":"
                End If
            End If

            ' A row without a neighbour shows "/" in both operand cells and in its result box, and
            ' that result box is disabled.
            If Module2.trd1 = 0 Then
                AfficheSeul.chiffre3.Text = "/"
                AfficheSeul.chiffre4.Text = "/"
                AfficheSeul.resultat2.Text = "/"
                AfficheSeul.resultat2.Enabled = False
            End If

            If Module2.trh1 = 0 Then
                AfficheSeul.chiffre5.Text = "/"
                AfficheSeul.chiffre6.Text = "/"
                AfficheSeul.resultat3.Text = "/"
                AfficheSeul.resultat3.Enabled = False
            End If

            ' When only row 1 is filled, the total box is blanked and disabled as well.
            If Module2.trd1 = 0 And Module2.trh1 = 0 Then
                AfficheSeul.total.Text = "/"
                AfficheSeul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row's m labels show nombrechiffre followed by
            ' " x". Rows marked "/" keep their m labels unchanged.
            If Module2.chiffremultiple = 1 Then
                AfficheSeul.m1.Text = Module2.nombrechiffre & " x"
                AfficheSeul.m2.Text = Module2.nombrechiffre & " x"
                If Module2.trd1 = 1 Then
                    AfficheSeul.m3.Text = Module2.nombrechiffre & " x"
                    AfficheSeul.m4.Text = Module2.nombrechiffre & " x"
                End If
                If Module2.trh1 = 1 Then
                    AfficheSeul.m5.Text = Module2.nombrechiffre & " x"
                    AfficheSeul.m6.Text = Module2.nombrechiffre & " x"

                End If
            End If
        End If

        ' Second placement, tried only when the first did not snap. The piece is dropped against a
        ' neighbour's g edge, so it sits to that neighbour's left. Example: a neighbour at Left
        ' 200 gives 165 - 170 = -5 for a piece dropped at Left 165, and the piece snaps to Left
        ' 170.
        If Module2.trg1 = 0 Then
            Module2.a = 1
            Do While Module2.a <= 61
                Module2.b = 2
                Do While Module2.b <= 6
                    Module2.triangle = "triangle" & Module2.a & "_" & Module2.b
                    For Each Module2.ctrl In Panel1.Controls
                        If Module2.ctrl.Name = Module2.triangle Then
                            ' Same neighbour filter as the first placement: a disabled piece above
                            ' the socle1 line.
                            If Module2.ctrl.Enabled = False And Module2.ctrl.Top < Me.socle1.Top - Me.triangle1_1.Height Then
                                Module2.couleur1 = "coul" & Mid(Module2.triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                If Me.triangle61_5.Top - Module2.ctrl.Top <= 10 And Me.triangle61_5.Top - Module2.ctrl.Top >= -10 And Me.triangle61_5.Left - (Module2.ctrl.Left - 30) <= 10 And Me.triangle61_5.Left - (Module2.ctrl.Left - 30) >= -10 Then
                                    ' A g edge accepts codes 2 and 4. On success the number is
                                    ' kept in chiffre2g, the piece is snapped and disabled, and
                                    ' gauche is set to 1.
                                    If Module2.couleur = 2 Or Module2.couleur = 4 Then
                                        Module2.chiffre = "coul" & Mid(Module2.triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        Module2.chiffre2g = Module2.chiffreg
                                        Me.triangle61_5.Top = Module2.ctrl.Top
                                        Me.triangle61_5.Left = Module2.ctrl.Left - 30
                                        Me.triangle61_5.Enabled = False
                                        Module2.trg2 = 1
                                        Module2.gauche = 1

                                    Else
                                        ' Wrong colour: the piece goes back to triangle61_2's
                                        ' position and the handler ends without a form or a count.
                                        Me.triangle61_5.Top = Me.triangle61_2.Top
                                        Me.triangle61_5.Left = Me.triangle61_2.Left
                                        Exit Sub

                                    End If
                                End If

                            End If
                        End If
                    Next
                    Module2.b = Module2.b + 2
                Loop
                Module2.a = Module2.a + 1
            Loop

            ' Next look for a neighbour exactly 30 pixels to the left of the snapped piece. Its d
            ' edge, with code 3 or 4, gives chiffre3d and sets trd2.
            If Module2.trg2 = 1 Then
                Module2.c = 1
                Do While Module2.c <= 61
                    Module2.d = 2
                    Do While Module2.d <= 6
                        Module2.triangle2 = "triangle" & Module2.c & "_" & Module2.d
                        For Each Module2.ctrl2 In Panel1.Controls
                            If Module2.ctrl2.Name = Module2.triangle2 Then
                                If Module2.ctrl2.Enabled = False Then
                                    Module2.couleur1 = "coul" & Mid(Module2.triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    If (Me.triangle61_5.Left - 30) = Module2.ctrl2.Left And Me.triangle61_5.Top = Module2.ctrl2.Top Then
                                        If Module2.couleur = 3 Or Module2.couleur = 4 Then
                                            Module2.chiffre = "coul" & Mid(Module2.triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            Module2.chiffre3d = Module2.chiffred
                                            Module2.trd2 = 1

                                        Else
                                            ' A mismatch here undoes the snap and re-enables the
                                            ' piece before leaving.
                                            Me.triangle61_5.Top = Me.triangle61_2.Top
                                            Me.triangle61_5.Left = Me.triangle61_2.Left
                                            Me.triangle61_5.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                        Module2.d = Module2.d + 2
                    Loop
                    Module2.c = Module2.c + 1
                Loop
            End If

            ' As in the first placement, a neighbour 53 pixels below with any code from 1 to 4
            ' supplies chiffre4h and sets trh2. chiffre4h is the same Module2 field the first
            ' placement writes.
            If Module2.trg2 = 1 Then
                Module2.f = 1
                Do While Module2.f <= 61
                    Module2.g = 2
                    Do While Module2.g <= 6
                        Module2.triangle3 = "triangle" & Module2.f & "_" & Module2.g
                        For Each Module2.ctrl3 In Panel1.Controls
                            If Module2.ctrl3.Name = Module2.triangle3 Then
                                If Module2.ctrl3.Enabled = False Then
                                    Module2.couleur1 = "coul" & Mid(Module2.triangle3, 9, 12) & "h"
                                    Call couleur_triangle()

                                    If (Me.triangle61_5.Top + 53) = Module2.ctrl3.Top And Me.triangle61_5.Left = Module2.ctrl3.Left Then
                                        If Module2.couleur = 1 Or Module2.couleur = 2 Or Module2.couleur = 3 Or Module2.couleur = 4 Then
                                            Module2.chiffre = "coul" & Mid(Module2.triangle3, 9, 12) & "h"
                                            chiffrage()
                                            Module2.chiffre4h = Module2.chiffreh
                                            Module2.trh2 = 1

                                        Else
                                            Me.triangle61_5.Top = Me.triangle61_2.Top
                                            Me.triangle61_5.Left = Me.triangle61_2.Left
                                            Me.triangle61_5.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                        Module2.g = Module2.g + 2
                    Loop
                    Module2.f = Module2.f + 1
                Loop
            End If


            ' Same overlap check as before. A placed odd-numbered triangle at exactly this
            ' position sends the piece back and ends the handler.
            Module2.h = 1
            Do While Module2.h <= 61
                Module2.i = 1
                Do While Module2.i <= 5
                    Module2.triangle4 = "triangle" & Module2.h & "_" & Module2.i
                    For Each Module2.ctrl4 In Panel1.Controls
                        If Module2.ctrl4.Name = Module2.triangle4 Then
                            If Module2.ctrl4.Enabled = False Then
                                If Me.triangle61_5.Top = Module2.ctrl4.Top And Me.triangle61_5.Left = Module2.ctrl4.Left And Module2.ctrl4.Name <> "triangle61_5" Then
                                    Me.triangle61_5.Enabled = True
                                    Me.triangle61_5.Top = Me.triangle61_2.Top
                                    Me.triangle61_5.Left = Me.triangle61_2.Left
                                    Me.triangle61_5.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                    Module2.i = Module2.i + 2
                Loop
                Module2.h = Module2.h + 1
            Loop

            ' The form is filled as in the first placement, with the sides swapped. Row 1 pairs
            ' chiffre2g with chiffre1d, row 2 pairs chiffre3d with chiffre1g, and row 3 pairs
            ' chiffre4h with chiffre1b.
            If Module2.trg2 = 1 Then
                Dim AfficheSeul As New calculseul
                AfficheSeul.Show()
                Me.Timer2.Enabled = True
                Me.valide.Text = "1"

                If Module2.operation = 1 Then
                    AfficheSeul.chiffre1.Text = Module2.chiffre2g
                    AfficheSeul.chiffre2.Text = Module2.chiffre1d
                    AfficheSeul.signe1.Text = "+"

                ElseIf Module2.operation = 2 Then
                    ' Example: chiffre2g = 10 and chiffre1d = 5 give 10 - 5 for subtraction and 10
                    ' : 5 for division.
                    If Module2.chiffre2g > Module2.chiffre1d Then
                        AfficheSeul.chiffre1.Text = Module2.chiffre2g
                        AfficheSeul.chiffre2.Text = Module2.chiffre1d

                    Else
                        AfficheSeul.chiffre1.Text = Module2.chiffre1d
                        AfficheSeul.chiffre2.Text = Module2.chiffre2g

                    End If
                    AfficheSeul.signe1.Text = "-"

                ElseIf Module2.operation = 3 Then
                    Randomize()
                    Module2.mul = Int((2 * Rnd()) + 1)
                    If Module2.mul = 1 Then
                        AfficheSeul.chiffre1.Text = Module2.chiffre2g
                        AfficheSeul.chiffre2.Text = Module2.chiffre1d

                    Else
                        AfficheSeul.chiffre1.Text = Module2.chiffre1d
                        AfficheSeul.chiffre2.Text = Module2.chiffre2g

                    End If
                    AfficheSeul.signe1.Text = "x"

                ElseIf Module2.operation = 4 Then
                    If Module2.chiffre2g > Module2.chiffre1d Then
                        AfficheSeul.chiffre1.Text = Module2.chiffre2g
                        AfficheSeul.chiffre2.Text = Module2.chiffre1d

                    Else
                        AfficheSeul.chiffre1.Text = Module2.chiffre1d
                        AfficheSeul.chiffre2.Text = Module2.chiffre2g

                    End If
                    AfficheSeul.signe1.Text = ":"

                End If

                ' Row 2 appears only when trd2 was set by the left-hand neighbour test.
                If Module2.trd2 = 1 Then
                    If Module2.operation = 1 Then
                        AfficheSeul.chiffre3.Text = Module2.chiffre3d
                        AfficheSeul.chiffre4.Text = Module2.chiffre1g
                        AfficheSeul.signe2.Text = "+"

                    ElseIf Module2.operation = 2 Then
                        If Module2.chiffre3d > Module2.chiffre1g Then
                            AfficheSeul.chiffre3.Text = Module2.chiffre3d
                            AfficheSeul.chiffre4.Text = Module2.chiffre1g

                        Else
                            AfficheSeul.chiffre3.Text = Module2.chiffre1g
                            AfficheSeul.chiffre4.Text = Module2.chiffre3d

                        End If
                        AfficheSeul.signe2.Text = "-"

                    ElseIf Module2.operation = 3 Then
                        Randomize()
                        Module2.mul = Int((2 * Rnd()) + 1)
                        If Module2.mul = 1 Then
                            AfficheSeul.chiffre3.Text = Module2.chiffre3d
                            AfficheSeul.chiffre4.Text = Module2.chiffre1g

                        Else
                            AfficheSeul.chiffre3.Text = Module2.chiffre1g
                            AfficheSeul.chiffre4.Text = Module2.chiffre3d

                        End If
                        AfficheSeul.signe2.Text = "x"

                    ElseIf Module2.operation = 4 Then
                        If Module2.chiffre3d > Module2.chiffre1g Then
                            AfficheSeul.chiffre3.Text = Module2.chiffre3d
                            AfficheSeul.chiffre4.Text = Module2.chiffre1g

                        Else
                            AfficheSeul.chiffre3.Text = Module2.chiffre1g
                            AfficheSeul.chiffre4.Text = Module2.chiffre3d

                        End If
                        AfficheSeul.signe2.Text = ":"

                    End If
                End If

                If Module2.trh2 = 1 Then
                    If Module2.operation = 1 Then
                        AfficheSeul.chiffre5.Text = Module2.chiffre4h
                        AfficheSeul.chiffre6.Text = Module2.chiffre1b
                        AfficheSeul.signe3.Text = "+"

                    ElseIf Module2.operation = 2 Then
                        If Module2.chiffre4h > Module2.chiffre1b Then
                            AfficheSeul.chiffre5.Text = Module2.chiffre4h
                            AfficheSeul.chiffre6.Text = Module2.chiffre1b

                        Else
                            AfficheSeul.chiffre5.Text = Module2.chiffre1b
                            AfficheSeul.chiffre6.Text = Module2.chiffre4h

                        End If
                        AfficheSeul.signe3.Text = "-"

                    ElseIf Module2.operation = 3 Then
                        Randomize()
                        Module2.mul = Int((2 * Rnd()) + 1)
                        If Module2.mul = 1 Then
                            AfficheSeul.chiffre5.Text = Module2.chiffre4h
                            AfficheSeul.chiffre6.Text = Module2.chiffre1b

                        Else
                            AfficheSeul.chiffre5.Text = Module2.chiffre1b
                            AfficheSeul.chiffre6.Text = Module2.chiffre4h
                        End If
                        AfficheSeul.signe3.Text = "x"

                    ElseIf Module2.operation = 4 Then
                        If Module2.chiffre4h > Module2.chiffre1b Then
                            AfficheSeul.chiffre5.Text = Module2.chiffre4h
                            AfficheSeul.chiffre6.Text = Module2.chiffre1b

                        Else
                            AfficheSeul.chiffre5.Text = Module2.chiffre1b
                            AfficheSeul.chiffre6.Text = Module2.chiffre4h

                        End If
                        AfficheSeul.signe3.Text = ":"
                    End If
                End If

                ' Absent rows are blanked with "/" and their result boxes disabled, and the total
                ' is disabled when both rows are absent.
                If Module2.trd2 = 0 Then
                    AfficheSeul.chiffre3.Text = "/"
                    AfficheSeul.chiffre4.Text = "/"
                    AfficheSeul.resultat2.Text = "/"
                    AfficheSeul.resultat2.Enabled = False
                End If

                If Module2.trh2 = 0 Then
                    AfficheSeul.chiffre5.Text = "/"
                    AfficheSeul.chiffre6.Text = "/"
                    AfficheSeul.resultat3.Text = "/"
                    AfficheSeul.resultat3.Enabled = False

                End If

                If Module2.trd2 = 0 And Module2.trh2 = 0 Then
                    AfficheSeul.total.Text = "/"
                    AfficheSeul.total.Enabled = False
                End If

                ' The m labels get the " x" suffix only for rows that hold a real pair.
                If Module2.chiffremultiple = 1 Then
                    AfficheSeul.m1.Text = Module2.nombrechiffre & " x"
                    AfficheSeul.m2.Text = Module2.nombrechiffre & " x"
                    If Module2.trd2 = 1 Then
                        AfficheSeul.m3.Text = Module2.nombrechiffre & " x"
                        AfficheSeul.m4.Text = Module2.nombrechiffre & " x"

                    End If
                    If Module2.trh2 = 1 Then
                        AfficheSeul.m5.Text = Module2.nombrechiffre & " x"
                        AfficheSeul.m6.Text = Module2.nombrechiffre & " x"

                    End If
                End If
            End If
        End If

        ' Third placement, tried only when neither side placement snapped. The piece is dropped
        ' above a neighbour and snaps 53 pixels higher. Example: a neighbour at Top 200 and a
        ' piece at Top 150 give 150 - 200 + 53 = 3, inside ±10, so Top becomes 147 and Left copies
        ' the neighbour's.
        If Module2.trg1 = 0 And Module2.trg2 = 0 Then
            Module2.a = 1
            Do While Module2.a <= 61
                Module2.b = 2
                Do While Module2.b <= 6
                    Module2.triangle = "triangle" & Module2.a & "_" & Module2.b
                    For Each Module2.ctrl In Panel1.Controls
                        If Module2.ctrl.Name = Module2.triangle Then
                            If Module2.ctrl.Enabled = False And Module2.ctrl.Top < Me.socle1.Top - Me.triangle1_1.Height Then
                                Module2.couleur1 = "coul" & Mid(Module2.triangle, 9, 12) & "h"
                                Call couleur_triangle()
                                If Me.triangle61_5.Top - Module2.ctrl.Top + 53 <= 10 And Me.triangle61_5.Top - Module2.ctrl.Top + 53 >= -10 And Me.triangle61_5.Left - Module2.ctrl.Left <= 10 And Me.triangle61_5.Left - Module2.ctrl.Left >= -10 Then
                                    ' The neighbour's h edge accepts any code from 1 to 4, and its
                                    ' number is kept in chiffre2h for row 1.
                                    If Module2.couleur = 1 Or Module2.couleur = 2 Or Module2.couleur = 3 Or Module2.couleur = 4 Then
                                        Module2.chiffre = "coul" & Mid(Module2.triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        Module2.chiffre2h = Module2.chiffreh
                                        Me.triangle61_5.Top = Module2.ctrl.Top - 53
                                        Me.triangle61_5.Left = Module2.ctrl.Left
                                        Me.triangle61_5.Enabled = False
                                        Module2.trg3 = 1

                                    Else
                                        ' Wrong colour: the piece goes back and the handler ends.
                                        Me.triangle61_5.Top = Me.triangle61_2.Top
                                        Me.triangle61_5.Left = Me.triangle61_2.Left
                                        Exit Sub

                                    End If
                                End If

                            End If
                        End If
                    Next
                    Module2.b = Module2.b + 2
                Loop
                Module2.a = Module2.a + 1
            Loop

            ' With the piece now above its neighbour, a second neighbour exactly 30 pixels to the
            ' left is tested on its d edge with codes 3 or 4. A match fills chiffre3d and sets
            ' trd3.
            If Module2.trg3 = 1 Then
                Module2.c = 1
                Do While Module2.c <= 61
                    Module2.d = 2
                    Do While Module2.d <= 6
                        Module2.triangle2 = "triangle" & Module2.c & "_" & Module2.d
                        For Each Module2.ctrl2 In Panel1.Controls
                            If Module2.ctrl2.Name = Module2.triangle2 Then
                                If Module2.ctrl2.Enabled = False Then
                                    Module2.couleur1 = "coul" & Mid(Module2.triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    If (Me.triangle61_5.Left - 30) = Module2.ctrl2.Left And Me.triangle61_5.Top = Module2.ctrl2.Top Then
                                        If Module2.couleur = 3 Or Module2.couleur = 4 Then
                                            Module2.chiffre = "coul" & Mid(Module2.triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            Module2.chiffre3d = Module2.chiffred
                                            Module2.trd3 = 1

                                        Else
                                            Me.triangle61_5.Top = Me.triangle61_2.Top
                                            Me.triangle61_5.Left = Me.triangle61_2.Left
                                            Me.triangle61_5.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                        Module2.d = Module2.d + 2
                    Loop
                    Module2.c = Module2.c + 1
                Loop
            End If

            ' The second row can also come from a neighbour exactly 30 pixels to the right, tested
            ' on its g edge with codes 2 or 4. That match sets the same trd3 flag and stores into
            ' chiffre3g.
            If Module2.trg3 = 1 Then
                Module2.f = 1
                Do While Module2.f <= 61
                    Module2.g = 2
                    Do While Module2.g <= 6
                        Module2.triangle3 = "triangle" & Module2.f & "_" & Module2.g
                        For Each Module2.ctrl3 In Panel1.Controls
                            If Module2.ctrl3.Name = Module2.triangle3 Then
                                If Module2.ctrl3.Enabled = False Then
                                    Module2.couleur1 = "coul" & Mid(Module2.triangle3, 9, 12) & "g"
                                    Call couleur_triangle()

                                    If (Me.triangle61_5.Left + 30) = Module2.ctrl3.Left And Me.triangle61_5.Top = Module2.ctrl3.Top Then
                                        If Module2.couleur = 2 Or Module2.couleur = 4 Then
                                            Module2.chiffre = "coul" & Mid(Module2.triangle2, 9, 12) & "g"
                                            Call chiffrage()
                                            Module2.chiffre3g = Module2.chiffreg
                                            Module2.trd3 = 1

                                        Else
                                            Me.triangle61_5.Top = Me.triangle61_2.Top
                                            Me.triangle61_5.Left = Me.triangle61_2.Left
                                            Me.triangle61_5.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                        Module2.g = Module2.g + 2
                    Loop
                    Module2.f = Module2.f + 1
                Loop
            End If

            ' Overlap check once more, with the same return to triangle61_2's position.
            Module2.h = 1
            Do While Module2.h <= 61
                Module2.i = 1
                Do While Module2.i <= 5
                    Module2.triangle4 = "triangle" & Module2.h & "_" & Module2.i
                    For Each Module2.ctrl4 In Panel1.Controls
                        If Module2.ctrl4.Name = Module2.triangle4 Then
                            If Module2.ctrl4.Enabled = False Then
                                If Me.triangle61_5.Top = Module2.ctrl4.Top And Me.triangle61_5.Left = Module2.ctrl4.Left And Module2.ctrl4.Name <> "triangle61_5" Then
                                    Me.triangle61_5.Enabled = True
                                    Me.triangle61_5.Top = Me.triangle61_2.Top
                                    Me.triangle61_5.Left = Me.triangle61_2.Left
                                    Me.triangle61_5.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If

                    Next
                    Module2.i = Module2.i + 2
                Loop
                Module2.h = Module2.h + 1
            Loop

            ' A new calculseul window is opened for the third placement. Row 1 pairs the
            ' neighbour's h number chiffre2h with chiffre1b.
            If Module2.trg3 = 1 Then
                Dim AfficheSeul As New calculseul
                AfficheSeul.Show()
                Me.Timer2.Enabled = True
                Me.valide.Text = "1"

                If Module2.operation = 1 Then
                    AfficheSeul.chiffre1.Text = Module2.chiffre2h
                    AfficheSeul.chiffre2.Text = Module2.chiffre1b
                    AfficheSeul.signe1.Text = "+"

                ElseIf Module2.operation = 2 Then
                    If Module2.chiffre2h > Module2.chiffre1b Then
                        AfficheSeul.chiffre1.Text = Module2.chiffre2h
                        AfficheSeul.chiffre2.Text = Module2.chiffre1b

                    Else
                        AfficheSeul.chiffre1.Text = Module2.chiffre1b
                        AfficheSeul.chiffre2.Text = Module2.chiffre2h

                    End If
                    AfficheSeul.signe1.Text = "-"

                ElseIf Module2.operation = 3 Then
                    Randomize()
                    Module2.mul = Int((2 * Rnd()) + 1)
                    If Module2.mul = 1 Then
                        AfficheSeul.chiffre1.Text = Module2.chiffre2h
                        AfficheSeul.chiffre2.Text = Module2.chiffre1b

                    Else
                        AfficheSeul.chiffre1.Text = Module2.chiffre1b
                        AfficheSeul.chiffre2.Text = Module2.chiffre2h

                    End If
                    AfficheSeul.signe1.Text = "x"

                ElseIf Module2.operation = 4 Then
                    If Module2.chiffre2h > Module2.chiffre1b Then
                        AfficheSeul.chiffre1.Text = Module2.chiffre2h
                        AfficheSeul.chiffre2.Text = Module2.chiffre1b

                    Else
                        AfficheSeul.chiffre1.Text = Module2.chiffre1b
                        AfficheSeul.chiffre2.Text = Module2.chiffre2h

                    End If
                    AfficheSeul.signe1.Text = ":"

                End If

                ' Row 2 pairs chiffre3d with chiffre1g under the same per-operation ordering
                ' rules.
                If Module2.trd3 = 1 Then
                    If Module2.operation = 1 Then
                        AfficheSeul.chiffre3.Text = Module2.chiffre3d
                        AfficheSeul.chiffre4.Text = Module2.chiffre1g
                        AfficheSeul.signe2.Text = "+"

                    ElseIf Module2.operation = 2 Then
                        If Module2.chiffre3d > Module2.chiffre1g Then
                            AfficheSeul.chiffre3.Text = Module2.chiffre3d
                            AfficheSeul.chiffre4.Text = Module2.chiffre1g

                        Else
                            AfficheSeul.chiffre3.Text = Module2.chiffre1g
                            AfficheSeul.chiffre4.Text = Module2.chiffre3d

                        End If
                        AfficheSeul.signe2.Text = "-"

                    ElseIf Module2.operation = 3 Then
                        Randomize()
                        Module2.mul = Int((2 * Rnd()) + 1)
                        If Module2.mul = 1 Then
                            AfficheSeul.chiffre3.Text = Module2.chiffre3d
                            AfficheSeul.chiffre4.Text = Module2.chiffre1g

                        Else
                            AfficheSeul.chiffre3.Text = Module2.chiffre1g
                            AfficheSeul.chiffre4.Text = Module2.chiffre3d

                        End If
                        AfficheSeul.signe2.Text = "x"

                    ElseIf Module2.operation = 4 Then
                        If Module2.chiffre3d > Module2.chiffre1g Then
                            AfficheSeul.chiffre3.Text = Module2.chiffre3d
                            AfficheSeul.chiffre4.Text = Module2.chiffre1g

                        Else
                            AfficheSeul.chiffre3.Text = Module2.chiffre1g
                            AfficheSeul.chiffre4.Text = Module2.chiffre3d

                        End If
                        AfficheSeul.signe2.Text = ":"

                    End If
                End If


                ' Row 3 follows the same pattern with chiffre4h and chiffre1b.
                If Module2.trh3 = 1 Then
                    If Module2.operation = 1 Then
                        AfficheSeul.chiffre5.Text = Module2.chiffre4h
                        AfficheSeul.chiffre6.Text = Module2.chiffre1b
                        AfficheSeul.signe3.Text = "+"

                    ElseIf Module2.operation = 2 Then
                        If Module2.chiffre4h > Module2.chiffre1b Then
                            AfficheSeul.chiffre5.Text = Module2.chiffre4h
                            AfficheSeul.chiffre6.Text = Module2.chiffre1b

                        Else
                            AfficheSeul.chiffre5.Text = Module2.chiffre1b
                            AfficheSeul.chiffre6.Text = Module2.chiffre4h

                        End If
                        AfficheSeul.signe3.Text = "-"

                    ElseIf Module2.operation = 3 Then
                        Randomize()
                        Module2.mul = Int((2 * Rnd()) + 1)
                        If Module2.mul = 1 Then
                            AfficheSeul.chiffre5.Text = Module2.chiffre4h
                            AfficheSeul.chiffre6.Text = Module2.chiffre1b

                        Else
                            AfficheSeul.chiffre5.Text = Module2.chiffre1b
                            AfficheSeul.chiffre6.Text = Module2.chiffre4h
                        End If
                        AfficheSeul.signe3.Text = "x"

                    ElseIf Module2.operation = 4 Then
                        If Module2.chiffre4h > Module2.chiffre1b Then
                            AfficheSeul.chiffre5.Text = Module2.chiffre4h
                            AfficheSeul.chiffre6.Text = Module2.chiffre1b

                        Else
                            AfficheSeul.chiffre5.Text = Module2.chiffre1b
                            AfficheSeul.chiffre6.Text = Module2.chiffre4h

                        End If
                        AfficheSeul.signe3.Text = ":"

                    End If
                End If

                ' Missing rows are blanked and disabled as in the other placements.
                If Module2.trd3 = 0 Then
                    AfficheSeul.chiffre3.Text = "/"
                    AfficheSeul.chiffre4.Text = "/"
                    AfficheSeul.resultat2.Text = "/"
                    AfficheSeul.resultat2.Enabled = False
                End If

                If Module2.trh3 = 0 Then
                    AfficheSeul.chiffre5.Text = "/"
                    AfficheSeul.chiffre6.Text = "/"
                    AfficheSeul.resultat3.Text = "/"
                    AfficheSeul.resultat3.Enabled = False
                End If

                If Module2.trd3 = 0 And Module2.trh3 = 0 Then
                    AfficheSeul.total.Text = "/"
                    AfficheSeul.total.Enabled = False
                End If

                ' The m labels follow the same chiffremultiple rule as before.
                If Module2.chiffremultiple = 1 Then
                    AfficheSeul.m1.Text = Module2.nombrechiffre & " x"
                    AfficheSeul.m2.Text = Module2.nombrechiffre & " x"
                    If Module2.trd3 = 1 Then
                        AfficheSeul.m3.Text = Module2.nombrechiffre & " x"
                        AfficheSeul.m4.Text = Module2.nombrechiffre & " x"

                    End If
                    If Module2.trh3 = 1 Then
                        AfficheSeul.m5.Text = Module2.nombrechiffre & " x"
                        AfficheSeul.m6.Text = Module2.nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' compteurtriangle is a Module2 field, so it accumulates over every successful drop. It is
        ' incremented once per drop that snapped, however many rows the exercise has, and is
        ' echoed into the compteur label.
        If Module2.trg1 = 1 Or Module2.trg2 = 1 Or Module2.trg3 = 1 Then
            Module2.compteurtriangle = Module2.compteurtriangle + 1
            Me.compteur.Text = Module2.compteurtriangle
        End If

        ' Reached when no placement snapped and no early exit ran. The piece is sent back to
        ' triangle61_2's position, and its Enabled state is left as it was.
        If Module2.trg1 = 0 And Module2.trg2 = 0 And Module2.trg3 = 0 Then
            Me.triangle61_5.Top = Me.triangle61_2.Top
            Me.triangle61_5.Left = Me.triangle61_2.Left
        End If

    End Sub
End Class
