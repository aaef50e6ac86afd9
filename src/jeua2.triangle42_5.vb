' Handles the release of the draggable piece triangle42_5 on the board in Panel1. On release it
' tries to snap the piece next to a piece already placed, reads the values on the edges that
' touch, and opens a calculseul form with one operation row per matched edge. Three attachment
' modes are tried in a fixed order: the placed anchor on the left (flag trg1), on the right
' (trg2), then below (trg3). A later mode runs only when the earlier ones did not attach. Within a
' mode, the anchor search snaps the piece, extra searches record neighbours at exact offsets, and
' a final search undoes the drop if another piece already fills that slot. Edge values come from
' the shared helpers couleur_triangle and chiffrage: the code sets couleur1 or chiffre to a name
' such as coul12_4d before each call and reads couleur, chiffred, chiffreg or chiffreh after it.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The three calculseul references are declared here. Every other variable it uses (flags,
    ''' operands, loop counters, control references) is not declared in this handler, so it is
    ''' shared with the rest of the form and is reset or overwritten on each release. The result of
    ''' a drop shows up in four places: triangle42_5's position and Enabled state, the calculseul
    ''' form that may open, the compteur label, and the shared operand fields.
    ''' </summary>
    Private Sub triangle42_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle42_5.MouseUpEvent
        ' A right-click swaps in triangle42_6 at its own position. The handler leaves here, so the
        ' placement checks below do not run for triangle42_5.
        If e.button = 2 Then

            triangle42_5.Visible = False
            Me.triangle42_6.Visible = True
            ' BringToFront raises triangle42_6 to the top of the stacking order, so already placed
            ' pieces cannot hide it at the shared position.
            triangle42_6.BringToFront()
            Exit Sub

        End If
        ' The left-button release ends the drag. Placement is checked for every button but the right
        ' one.
        If e.button = 1 Then

            ' Any button value other than 1 or 2 leaves _mouseDown unchanged but still continues
            ' into the placement checks below.
            _mouseDown = False
        End If

        ' Each form is created only inside the mode that attached. Later modes are skipped once an
        ' earlier one has attached, so at most one of these forms opens per release.
        Dim triangle42gauche As calculseul

        Dim triangle42droite As calculseul

        Dim triangle42bas As calculseul

        ' All nine flags must start at zero on every release. The later mode blocks test them
        ' (trg1 = 0, then trg1 = 0 And trg2 = 0), and the counter test at the end reads them, so
        ' stale values from the previous drop would misroute this one. In each name, g marks the
        ' anchor, d a side neighbour and h a lower neighbour; the digit is the mode.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own operands. Each form row pairs one of them with a neighbour's
        ' edge value: chiffre1g with a value read from a d edge, chiffre1d with a value read from
        ' a g edge, and chiffre1b with a value read from an h edge.
        chiffre1g = 7
        chiffre1d = 7
        chiffre1b = 3

        ' Mode 1 anchor search. Only even suffixes 2, 4 and 6 are tried for numbers 1 to 61, which
        ' gives 183 names, and every name is compared with every control in Panel1. The loops do
        ' not stop at a match. A later anchor in scan order that also lies within reach snaps the
        ' piece again and overwrites chiffre2d.
        For a = 1 To 61 Step 1

            For b = 2 To 6 Step 2

                ' The name is built from the two counters, for example a = 12 and b = 4 give
                ' triangle12_4.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' This handler marks a snapped piece by disabling it (see
                        ' triangle42_5.Enabled = False below). Only such disabled pieces whose top
                        ' lies above socle1.Top - triangle1_1.Height can act as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the 8-character prefix "triangle" and
                            ' returns the rest, because 12 is more than what remains. triangle12_4
                            ' gives 12_4, so couleur1 becomes coul12_4d. The trailing d is the
                            ' letter used for the anchor edge that faces 42_5's left side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The snap window lets 42_5 sit up to 10 pixels either way from the
                            ' spot 30 pixels right of the anchor at the same top. Example: anchor
                            ' at Left 200, Top 100, drop at Left 236, Top 96. Then 236 - 230 = 6
                            ' and 96 - 100 = -4, both within the window, so the piece snaps to
                            ' Left 230, Top 100.
                            If triangle42_5.Top - ctrl.Top <= 10 And triangle42_5.Top - ctrl.Top >= -10 And triangle42_5.Left - (ctrl.Left + 30) <= 10 And triangle42_5.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only couleur 2 or 4 accepts this contact. Any other value
                                ' rejects the whole drop, not just this anchor.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    ' chiffrage is given the same coul…d name through chiffre. Its
                                    ' result is read from chiffred and kept in chiffre2d, which
                                    ' becomes the first operand of row 1.
                                    chiffrage()

                                    chiffre2d = chiffred

                                    ' The exact snapped position matters because the neighbour
                                    ' searches below use exact equality rather than the ±10
                                    ' window. Setting Enabled = False gives the piece the same
                                    ' placed state the anchor search requires of other pieces.
                                    triangle42_5.Top = ctrl.Top
                                    triangle42_5.Left = ctrl.Left + 30
                                    triangle42_5.Enabled = False

                                    trg1 = 1

                                Else

                                    ' On rejection the piece returns to triangle42_2's position.
                                    ' Leaving here also skips the form and the counter at the end.
                                    triangle42_5.Top = triangle42_2.Top
                                    triangle42_5.Left = triangle42_2.Left

                                    Exit Sub

                                End If

                            End If

                        End If

                    End If

                Next

            Next

        Next

        ' Mode 1 right-neighbour search. A placed even-suffix piece that touches 42_5's right side
        ' has its g edge read.
        If trg1 = 1 Then

            For c = 1 To 61 Step 1

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact offsets are required: after a snap to Left 230, Top 100,
                                ' only a piece at Left 260, Top 100 qualifies.
                                If triangle42_5.Left + 30 = ctrl2.Left And triangle42_5.Top = ctrl2.Top Then

                                    ' A g edge accepts couleur 1 or 4, whereas a d edge accepts 2
                                    ' or 4.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()

                                        ' chiffre3g becomes the row 2 operand and is paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else

                                        ' Enabled = True undoes the disable from the snap, so the
                                        ' returned piece can be dragged again.
                                        triangle42_5.Top = triangle42_2.Top
                                        triangle42_5.Left = triangle42_2.Left
                                        triangle42_5.Enabled = True

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If

        ' Mode 1 lower-neighbour search. It looks for a placed even-suffix piece at the same left
        ' and 53 pixels lower. Any couleur from 1 to 4 is accepted, and a value outside that range
        ' rejects the drop.
        If trg1 = 1 Then

            For f = 1 To 61 Step 1

                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"

                                couleur_triangle()

                                ' Example: with 42_5 at Left 230, Top 100, the neighbour must be
                                ' exactly at Left 230, Top 153.
                                If triangle42_5.Top + 53 = ctrl3.Top And triangle42_5.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()

                                        ' chiffre4h is also written by mode 2's lower search, in
                                        ' the same way.
                                        chiffre4h = chiffreh

                                        trh1 = 1

                                    Else

                                        triangle42_5.Top = triangle42_2.Top
                                        triangle42_5.Left = triangle42_2.Left
                                        triangle42_5.Enabled = True

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If

        ' Occupancy check over the odd suffixes 1, 3 and 5, the family triangle42_5 itself belongs
        ' to. If a placed piece sits at exactly 42_5's position, the slot is taken and the drop is
        ' undone. The name test is needed because a snapped 42_5 is disabled and sits at its own
        ' position, so it would always match itself. This check runs after the neighbour searches,
        ' so flags may already be set, but leaving here skips the form and the counter.
        For h = 1 To 61 Step 1

            ' Step 2 from 1 to 5 visits 1, 3 and 5.
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            If triangle42_5.Top = ctrl4.Top And triangle42_5.Left = ctrl4.Left And ctrl4.Name <> "triangle42_5" Then
                                triangle42_5.Enabled = True

                                triangle42_5.Top = triangle42_2.Top
                                triangle42_5.Left = triangle42_2.Left
                                triangle42_5.Enabled = True

                                Exit Sub

                            End If

                        End If

                    End If

                Next

            Next

        Next

        ' Mode 1 form. Row 1 is always filled, and rows 2 and 3 depend on trd1 and trh1. The
        ' symbol follows operation: 1 "+", 2 "-", 3 "x", 4 ":".
        If trg1 = 1 Then

            triangle42gauche = New calculseul
            triangle42gauche.Show()

            ' Operand order by operation: "+" puts the neighbour value first, "-" and ":" put the
            ' larger value first, and "x" picks an order at random. Example: operation 2,
            ' chiffre2d 4, chiffre1g 7. The test 4 > 7 is false, so the row reads 7 - 4. Equal
            ' values take the Else branch, which shows the same two numbers.
            If operation = 1 Then

                triangle42gauche.chiffre1.Text = chiffre2d

                triangle42gauche.chiffre2.Text = chiffre1g

                triangle42gauche.signe1.Text = "+"
            ElseIf operation = 2 Then

                If chiffre2d > chiffre1g Then

                    triangle42gauche.chiffre1.Text = chiffre2d

                    triangle42gauche.chiffre2.Text = chiffre1g

                Else

                    triangle42gauche.chiffre1.Text = chiffre1g

                    triangle42gauche.chiffre2.Text = chiffre2d

                End If
                triangle42gauche.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Randomize reseeds from the system timer. Int(2 * Rnd() + 1) maps Rnd's range [0,
                ' 1) to 1 or 2: Rnd 0.3 gives 1.6 and so 1, while Rnd 0.7 gives 2.4 and so 2. With
                ' mul 1 the neighbour value comes first.
                Randomize()

                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then


                    triangle42gauche.chiffre1.Text = chiffre2d

                    triangle42gauche.chiffre2.Text = chiffre1g

                Else

                    triangle42gauche.chiffre1.Text = chiffre1g

                    triangle42gauche.chiffre2.Text = chiffre2d

                End If
                triangle42gauche.signe1.Text = "x"
            ElseIf operation = 4 Then

                If chiffre2d > chiffre1g Then

                    triangle42gauche.chiffre1.Text = chiffre2d

                    triangle42gauche.chiffre2.Text = chiffre1g

                Else

                    triangle42gauche.chiffre1.Text = chiffre1g

                    triangle42gauche.chiffre2.Text = chiffre2d

                End If
                triangle42gauche.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right neighbour matched, and row 3 only when the lower
            ' neighbour matched. Each uses the same per-operation ordering as row 1.
            If trd1 = 1 Then

                If operation = 1 Then

                    triangle42gauche.chiffre3.Text = chiffre3g

                    triangle42gauche.chiffre4.Text = chiffre1d

                    triangle42gauche.signe2.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        triangle42gauche.chiffre3.Text = chiffre3g
                        triangle42gauche.chiffre4.Text = chiffre1d

                    Else

                        triangle42gauche.chiffre3.Text = chiffre1d
                        triangle42gauche.chiffre4.Text = chiffre3g

                    End If

                    triangle42gauche.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        triangle42gauche.chiffre3.Text = chiffre3g
                        triangle42gauche.chiffre4.Text = chiffre1d

                    Else

                        triangle42gauche.chiffre3.Text = chiffre1d
                        triangle42gauche.chiffre4.Text = chiffre3g

                    End If

                    triangle42gauche.signe2.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        triangle42gauche.chiffre3.Text = chiffre3g
                        triangle42gauche.chiffre4.Text = chiffre1d

                    Else
                        triangle42gauche.chiffre3.Text = chiffre1d
                        triangle42gauche.chiffre4.Text = chiffre3g


                    End If
                    triangle42gauche.signe2.Text = ":"
                End If
            End If

            If trh1 = 1 Then

                If operation = 1 Then

                    triangle42gauche.chiffre5.Text = chiffre4h
                    triangle42gauche.chiffre6.Text = chiffre1b
                    triangle42gauche.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then

                        triangle42gauche.chiffre5.Text = chiffre4h
                        triangle42gauche.chiffre6.Text = chiffre1b
                    Else

                        triangle42gauche.chiffre5.Text = chiffre1b
                        triangle42gauche.chiffre6.Text = chiffre4h

                    End If
                    triangle42gauche.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        triangle42gauche.chiffre5.Text = chiffre4h
                        triangle42gauche.chiffre6.Text = chiffre1b
                    Else
                        triangle42gauche.chiffre5.Text = chiffre1b
                        triangle42gauche.chiffre6.Text = chiffre4h
                    End If
                    triangle42gauche.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then

                        triangle42gauche.chiffre5.Text = chiffre4h
                        triangle42gauche.chiffre6.Text = chiffre1b
                    Else

                        triangle42gauche.chiffre5.Text = chiffre1b
                        triangle42gauche.chiffre6.Text = chiffre4h
                    End If
                    triangle42gauche.signe3.Text = ":"
                End If
            End If

            ' A row without a neighbour shows "/" in both operands and in its answer box, and that
            ' box is disabled. When both extra rows are missing, the total box is also set to "/"
            ' and disabled, leaving a one-row calculation.
            If trd1 = 0 Then

                triangle42gauche.chiffre3.Text = "/"
                triangle42gauche.chiffre4.Text = "/"

                triangle42gauche.resultat2.Text = "/"
                triangle42gauche.resultat2.Enabled = False
            End If

            If trh1 = 0 Then

                triangle42gauche.chiffre5.Text = "/"
                triangle42gauche.chiffre6.Text = "/"

                triangle42gauche.resultat3.Text = "/"
                triangle42gauche.resultat3.Enabled = False
            End If

            If trd1 = 0 And trh1 = 0 Then

                triangle42gauche.total.Text = "/"
                triangle42gauche.total.Enabled = False

            End If
            ' When chiffremultiple is 1, each operand of a filled row gets the label nombrechiffre
            ' & " x", so nombrechiffre 3 shows "3 x". Rows shown as "/" keep their m labels
            ' untouched.
            If chiffremultiple = 1 Then

                triangle42gauche.m1.Text = nombrechiffre & " " & "x"
                triangle42gauche.m2.Text = nombrechiffre & " " & "x"

                If trd1 = 1 Then
                    triangle42gauche.m3.Text = nombrechiffre & " " & "x"
                    triangle42gauche.m4.Text = nombrechiffre & " " & "x"
                End If

                If trh1 = 1 Then
                    triangle42gauche.m5.Text = nombrechiffre & " " & "x"
                    triangle42gauche.m6.Text = nombrechiffre & " " & "x"

                End If
            End If
        End If

        ' Mode 2 runs only when mode 1 did not attach. The anchor lies to the right of 42_5, so
        ' the target spot is 30 pixels left of the anchor, and the anchor's g edge is read.
        If trg1 = 0 Then


            For a = 1 To 61 Step 1

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: anchor at Left 260, Top 100, drop at Left 225, Top 103.
                                ' Then 225 - 230 = -5 and 103 - 100 = 3, both within the window,
                                ' so the piece snaps to Left 230, Top 100.
                                If triangle42_5.Top - ctrl.Top <= 10 And triangle42_5.Top - ctrl.Top >= -10 And triangle42_5.Left - (ctrl.Left - 30) <= 10 And triangle42_5.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()

                                        chiffre2g = chiffreg

                                        triangle42_5.Top = ctrl.Top
                                        triangle42_5.Left = ctrl.Left - 30
                                        triangle42_5.Enabled = False

                                        trg2 = 1

                                        ' gauche is set only in this mode and is not read anywhere
                                        ' in this handler.
                                        gauche = 1

                                    Else

                                        triangle42_5.Top = triangle42_2.Top
                                        triangle42_5.Left = triangle42_2.Left

                                        Exit Sub


                                    End If
                                End If

                            End If
                        End If

                    Next

                Next

            Next

            ' Mode 2 side search. It looks exactly 30 pixels left of the snapped piece for a d
            ' edge with couleur 2 or 4, which gives chiffre3d for row 2.
            If trg2 = 1 Then

                For c = 1 To 61 Step 1

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle42_5.Left - 30 = ctrl2.Left And triangle42_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else

                                            triangle42_5.Top = triangle42_2.Top
                                            triangle42_5.Left = triangle42_2.Left
                                            triangle42_5.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' Mode 2 lower search. It works like mode 1's, at the same left and 53 pixels lower,
            ' and sets trh2.
            If trg2 = 1 Then


                For f = 1 To 61 Step 1

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle42_5.Top + 53 = ctrl3.Top And triangle42_5.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"

                                            chiffrage()

                                            chiffre4h = chiffreh

                                            trh2 = 1

                                        Else

                                            triangle42_5.Top = triangle42_2.Top
                                            triangle42_5.Left = triangle42_2.Left
                                            triangle42_5.Enabled = True

                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next

                Next

            End If

            ' The occupancy check is repeated here because mode 2 may have moved the piece to a
            ' new slot.
            For h = 1 To 61 Step 1

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle42_5.Top = ctrl4.Top And triangle42_5.Left = ctrl4.Left And ctrl4.Name <> "triangle42_5" Then
                                    triangle42_5.Enabled = True

                                    triangle42_5.Top = triangle42_2.Top
                                    triangle42_5.Left = triangle42_2.Left
                                    triangle42_5.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                Next

            Next
            ' The triangle42droite pairs mirror mode 1: chiffre2g with chiffre1d, chiffre3d with
            ' chiffre1g, and chiffre4h with chiffre1b. The ordering rules per operation are
            ' unchanged.
            If trg2 = 1 Then

                triangle42droite = New calculseul
                triangle42droite.Show()

                If operation = 1 Then

                    triangle42droite.chiffre1.Text = chiffre2g

                    triangle42droite.chiffre2.Text = chiffre1d

                    triangle42droite.signe1.Text = "+"

                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then

                        triangle42droite.chiffre1.Text = chiffre2g

                        triangle42droite.chiffre2.Text = chiffre1d

                    Else

                        triangle42droite.chiffre1.Text = chiffre1d
                        triangle42droite.chiffre2.Text = chiffre2g

                    End If

                    triangle42droite.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then

                        triangle42droite.chiffre1.Text = chiffre2g

                        triangle42droite.chiffre2.Text = chiffre1d

                    Else
                        triangle42droite.chiffre1.Text = chiffre1d
                        triangle42droite.chiffre2.Text = chiffre2g

                    End If

                    triangle42droite.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        triangle42droite.chiffre1.Text = chiffre2g
                        triangle42droite.chiffre2.Text = chiffre1d

                    Else

                        triangle42droite.chiffre1.Text = chiffre1d
                        triangle42droite.chiffre2.Text = chiffre2g

                    End If
                    triangle42droite.signe1.Text = ":"
                End If

                If trd2 = 1 Then

                    If operation = 1 Then

                        triangle42droite.chiffre3.Text = chiffre3d

                        triangle42droite.chiffre4.Text = chiffre1g

                        triangle42droite.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            triangle42droite.chiffre3.Text = chiffre3d

                            triangle42droite.chiffre4.Text = chiffre1g
                        Else
                            triangle42droite.chiffre3.Text = chiffre1g

                            triangle42droite.chiffre4.Text = chiffre3d

                        End If
                        triangle42droite.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            triangle42droite.chiffre3.Text = chiffre3d

                            triangle42droite.chiffre4.Text = chiffre1g
                        Else
                            triangle42droite.chiffre3.Text = chiffre1g

                            triangle42droite.chiffre4.Text = chiffre3d

                        End If
                        triangle42droite.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            triangle42droite.chiffre3.Text = chiffre3d

                            triangle42droite.chiffre4.Text = chiffre1g
                        Else

                            triangle42droite.chiffre3.Text = chiffre1g

                            triangle42droite.chiffre4.Text = chiffre3d

                        End If

                        triangle42droite.signe2.Text = ":"
                    End If
                End If


                If trh2 = 1 Then

                    If operation = 1 Then

                        triangle42droite.chiffre5.Text = chiffre4h

                        triangle42droite.chiffre6.Text = chiffre1b

                        triangle42droite.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then

                            triangle42droite.chiffre5.Text = chiffre4h

                            triangle42droite.chiffre6.Text = chiffre1b

                        Else
                            triangle42droite.chiffre5.Text = chiffre1b

                            triangle42droite.chiffre6.Text = chiffre4h
                        End If
                        triangle42droite.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            triangle42droite.chiffre5.Text = chiffre4h
                            triangle42droite.chiffre6.Text = chiffre1b
                        Else
                            triangle42droite.chiffre5.Text = chiffre1b
                            triangle42droite.chiffre6.Text = chiffre4h

                        End If
                        triangle42droite.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            triangle42droite.chiffre5.Text = chiffre4h
                            triangle42droite.chiffre6.Text = chiffre1b
                        Else
                            triangle42droite.chiffre5.Text = chiffre1b
                            triangle42droite.chiffre6.Text = chiffre4h
                        End If
                        triangle42droite.signe3.Text = ":"

                    End If
                End If

                If trd2 = 0 Then

                    triangle42droite.chiffre3.Text = "/"
                    triangle42droite.chiffre4.Text = "/"
                    triangle42droite.resultat2.Text = "/"

                    triangle42droite.resultat2.Enabled = False

                End If

                If trh2 = 0 Then
                    triangle42droite.chiffre5.Text = "/"
                    triangle42droite.chiffre6.Text = "/"
                    triangle42droite.resultat3.Text = "/"

                    triangle42droite.resultat3.Enabled = False

                End If

                If trd2 = 0 And trh2 = 0 Then
                    triangle42droite.total.Text = "/"
                    triangle42droite.total.Enabled = False

                End If

                If chiffremultiple = 1 Then
                    triangle42droite.m1.Text = nombrechiffre & " " & "x"
                    triangle42droite.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        triangle42droite.m3.Text = nombrechiffre & " " & "x"
                        triangle42droite.m4.Text = nombrechiffre & " " & "x"
                    End If

                    If trh2 = 1 Then
                        triangle42droite.m5.Text = nombrechiffre & " " & "x"
                        triangle42droite.m6.Text = nombrechiffre & " " & "x"
                    End If

                End If


            End If

        End If

        ' Mode 3 runs only when neither side mode attached. The anchor lies below, 42_5 snaps 53
        ' pixels above it at the same left, and the anchor's h edge accepts any couleur from 1 to
        ' 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' The test keeps 42_5.Top within 10 of ctrl.Top - 53. Example:
                                ' anchor Top 200, drop Top 150 gives 150 - 200 + 53 = 3, within
                                ' range, so with Left also within 10 the piece snaps to Top 147.
                                If triangle42_5.Top - ctrl.Top + 53 <= 10 And triangle42_5.Top - ctrl.Top + 53 >= -10 And triangle42_5.Left - ctrl.Left <= 10 And triangle42_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"

                                        chiffrage()

                                        chiffre2h = chiffreh

                                        ' The snap puts the piece exactly 53 above the anchor,
                                        ' which is the same vertical offset the lower searches of
                                        ' modes 1 and 2 expect.
                                        triangle42_5.Top = ctrl.Top - 53
                                        triangle42_5.Left = ctrl.Left
                                        triangle42_5.Enabled = False


                                        trg3 = 1

                                    Else

                                        triangle42_5.Top = triangle42_2.Top
                                        triangle42_5.Left = triangle42_2.Left

                                        Exit Sub

                                    End If
                                End If

                            End If


                        End If
                    Next

                Next

            Next

            ' Mode 3 left-side search. It looks exactly 30 pixels left of the snapped piece for a
            ' d edge with couleur 2 or 4, recording chiffre3d and trd3.
            If trg3 = 1 Then

                For c = 1 To 61 Step 1

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()

                                    If triangle42_5.Left - 30 = ctrl2.Left And triangle42_5.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else

                                            triangle42_5.Top = triangle42_2.Top
                                            triangle42_5.Left = triangle42_2.Left
                                            triangle42_5.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If
                            End If

                        Next

                    Next

                Next
            End If

            If trg3 = 1 Then

                For f = 1 To 61 Step 1

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then


                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()

                                    If triangle42_5.Left + 30 = ctrl3.Left And triangle42_5.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            chiffrage()

                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else

                                            triangle42_5.Top = triangle42_2.Top
                                            triangle42_5.Left = triangle42_2.Left
                                            triangle42_5.Enabled = True

                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next

                Next

            End If
            ' The occupancy check is run again for mode 3's snapped position, with the same
            ' self-exclusion by name.
            For h = 1 To 61 Step 1

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle42_5.Top = ctrl4.Top And triangle42_5.Left = ctrl4.Left And ctrl4.Name <> "triangle42_5" Then
                                    triangle42_5.Enabled = True

                                    triangle42_5.Top = triangle42_2.Top
                                    triangle42_5.Left = triangle42_2.Left
                                    triangle42_5.Enabled = True

                                    Exit Sub

                                End If

                            End If

                        End If

                    Next

                Next

            Next
            ' triangle42bas row 1 pairs the lower anchor's chiffre2h with chiffre1b, and row 2
            ' pairs chiffre3d with chiffre1g. The operand order follows the same rules as the
            ' other two forms.
            If trg3 = 1 Then

                triangle42bas = New calculseul
                triangle42bas.Show()

                If operation = 1 Then

                    triangle42bas.chiffre1.Text = chiffre2h
                    triangle42bas.chiffre2.Text = chiffre1b

                    triangle42bas.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then

                        triangle42bas.chiffre1.Text = chiffre2h
                        triangle42bas.chiffre2.Text = chiffre1b

                    Else

                        triangle42bas.chiffre1.Text = chiffre1b
                        triangle42bas.chiffre2.Text = chiffre2h

                    End If

                    triangle42bas.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then

                        triangle42bas.chiffre1.Text = chiffre2h
                        triangle42bas.chiffre2.Text = chiffre1b

                    Else

                        triangle42bas.chiffre1.Text = chiffre1b
                        triangle42bas.chiffre2.Text = chiffre2h

                    End If

                    triangle42bas.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then

                        triangle42bas.chiffre1.Text = chiffre2h
                        triangle42bas.chiffre2.Text = chiffre1b
                    Else

                        triangle42bas.chiffre1.Text = chiffre1b
                        triangle42bas.chiffre2.Text = chiffre2h
                    End If

                    triangle42bas.signe1.Text = ":"
                End If

                If trd3 = 1 Then

                    If operation = 1 Then

                        triangle42bas.chiffre3.Text = chiffre3d
                        triangle42bas.chiffre4.Text = chiffre1g

                        triangle42bas.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then

                            triangle42bas.chiffre3.Text = chiffre3d
                            triangle42bas.chiffre4.Text = chiffre1g

                        Else
                            triangle42bas.chiffre3.Text = chiffre1g
                            triangle42bas.chiffre4.Text = chiffre3d

                        End If
                        triangle42bas.signe2.Text = "-"
                    ElseIf operation = 3 Then


                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            triangle42bas.chiffre3.Text = chiffre3d
                            triangle42bas.chiffre4.Text = chiffre1g

                        Else

                            triangle42bas.chiffre3.Text = chiffre1g
                            triangle42bas.chiffre4.Text = chiffre3d

                        End If

                        triangle42bas.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then

                            triangle42bas.chiffre3.Text = chiffre3d
                            triangle42bas.chiffre4.Text = chiffre1g

                        Else
                            triangle42bas.chiffre3.Text = chiffre1g
                            triangle42bas.chiffre4.Text = chiffre3d

                        End If
                        triangle42bas.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then

                    If operation = 1 Then

                        triangle42bas.chiffre5.Text = chiffre4h
                        triangle42bas.chiffre6.Text = chiffre1b

                        triangle42bas.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then

                            triangle42bas.chiffre5.Text = chiffre4h
                            triangle42bas.chiffre6.Text = chiffre1b

                        Else

                            triangle42bas.chiffre5.Text = chiffre1b
                            triangle42bas.chiffre6.Text = chiffre4h

                        End If

                        triangle42bas.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then

                            triangle42bas.chiffre5.Text = chiffre4h
                            triangle42bas.chiffre6.Text = chiffre1b

                        Else

                            triangle42bas.chiffre5.Text = chiffre1b
                            triangle42bas.chiffre6.Text = chiffre4h

                        End If

                        triangle42bas.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then

                            triangle42bas.chiffre5.Text = chiffre4h
                            triangle42bas.chiffre6.Text = chiffre1b
                        Else

                            triangle42bas.chiffre5.Text = chiffre1b
                            triangle42bas.chiffre6.Text = chiffre4h

                        End If

                        triangle42bas.signe3.Text = ":"
                    End If
                End If

                ' These fill-ins follow the same pattern as the other forms: a missing row shows
                ' "/" and its answer box is disabled.
                If trd3 = 0 Then

                    triangle42bas.chiffre3.Text = "/"
                    triangle42bas.chiffre4.Text = "/"
                    triangle42bas.resultat2.Text = "/"

                    triangle42bas.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    triangle42bas.chiffre5.Text = "/"
                    triangle42bas.chiffre6.Text = "/"
                    triangle42bas.resultat3.Text = "/"

                    triangle42bas.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then

                    triangle42bas.total.Text = "/"

                    triangle42bas.total.Enabled = False

                End If

                If chiffremultiple = 1 Then

                    triangle42bas.m1.Text = nombrechiffre & " " & "x"
                    triangle42bas.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        triangle42bas.m3.Text = nombrechiffre & " " & "x"
                        triangle42bas.m4.Text = nombrechiffre & " " & "x"
                    End If

                    If trh3 = 1 Then
                        triangle42bas.m5.Text = nombrechiffre & " " & "x"
                        triangle42bas.m6.Text = nombrechiffre & " " & "x"
                    End If

                End If

            End If

        End If

        ' The counter goes up once per accepted drop, whichever mode attached. Rejected drops have
        ' already left the handler, and a drop that found nothing leaves every flag at its reset
        ' value of zero.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If


        ' No mode found an anchor in reach, so the piece returns to triangle42_2's position
        ' without opening a form or changing the counter.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then


            triangle42_5.Top = triangle42_2.Top
            triangle42_5.Left = triangle42_2.Left
        End If


    End Sub

End Class
