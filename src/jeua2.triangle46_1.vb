' Handles the release of the draggable piece triangle46_1 on a form that builds a board of
' triangular pieces inside Panel1. A drop is tried as up to three placements in turn: to the right
' of a fixed piece, to the left of one, then on top of one. Each placement is accepted only when
' couleur_triangle reports a fitting colour code for the touching edge, and chiffrage then
' supplies that edge's number. Once attached, the piece's other sides are checked the same way, a
' fixed piece at the very same spot cancels the drop, and a new calculseul window is filled with
' one to three exercises built from the paired edge numbers. All steps share variables declared
' outside this method: couleur1 must be set before couleur_triangle runs and chiffre before
' chiffrage runs, and any rejection sends the piece back to triangle46_2's position.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The right button hides this piece and shows triangle46_2 in its place, and the left button
    ''' ends the drag. The snapping code below does not run after a right click, so the hidden piece
    ''' is not moved to triangle46_2's position.
    ''' </summary>
    Private Sub triangle46_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle46_1.MouseUpEvent
        If e.button = 2 Then
            triangle46_1.Visible = False
            triangle46_2.Visible = True
            triangle46_2.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown; since only button value 2 leaves early, any
        ' other button value still runs the snapping code below.
        If e.button = 1 Then
            _mouseDown = False

        End If

        ' The nine flags record, for each of the three placement modes (1 = host on the left, 2 =
        ' host on the right, 3 = host underneath), whether the attachment (g), a side neighbour
        ' (d) and a piece below (h) matched. They must start at zero on every release, because
        ' every later block branches on them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The numbers this piece contributes on its left (g), right (d) and bottom (b) sides. Each
        ' one is the second operand paired with a neighbour's edge number in the calculseul rows.
        chiffre1g = 2
        chiffre1d = 6
        chiffre1b = 3
        ' First mode: look for a fixed piece that the drop should sit just to the right of. A name
        ' is built for each row a from 1 to 61 with the even suffixes 2, 4 and 6, and the whole
        ' Panel1 control list is walked for every name, so only even-suffixed pieces can act as
        ' hosts here.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is one already fixed on the board. The height test
                        ' keeps only pieces whose top lies more than one piece height
                        ' (triangle1_1.Height) above socle1's top; lower pieces never serve as
                        ' hosts, though the later neighbour checks have no such limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-letter prefix "triangle", so
                            ' triangle12_4 gives the key coul12_4d; the trailing letter selects
                            ' which edge of that piece is asked about, here the side facing the
                            ' drop.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle reads couleur1, and its answer is read back from
                            ' couleur, so the key has to be assigned before this call.
                            couleur_triangle()
                            ' Accepts a drop within 10 pixels either way of the spot 30 pixels
                            ' right of the host at the same height. Example: a host at Top 200,
                            ' Left 100 and a drop at Top 205, Left 137 give offsets 5 and 7, so
                            ' the piece snaps; a drop at Left 141 is 11 off and is ignored.
                            If triangle46_1.Top - ctrl.Top <= 10 And triangle46_1.Top - ctrl.Top >= -10 And (triangle46_1.Left - (ctrl.Left + 30)) <= 10 And (triangle46_1.Left - (ctrl.Left + 30)) >= -10 Then
                                ' Any of the codes 1 to 4 fits against a host's right edge; any
                                ' other code rejects the drop at once.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffrage takes the same key through chiffre, and chiffred
                                    ' is copied right after the call so later chiffrage calls
                                    ' cannot replace it before the window is filled.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates matters, because every later
                                    ' neighbour and overlap test compares positions with = and no
                                    ' tolerance.
                                    triangle46_1.Top = ctrl.Top
                                    triangle46_1.Left = ctrl.Left + 30
                                    ' Disabled is the same marker every loop in this handler uses
                                    ' to recognise a fixed piece.
                                    triangle46_1.Enabled = False
                                    trg1 = 1
                                Else


                                    ' A colour clash sends the piece back to triangle46_2's
                                    ' position. It was never disabled in this branch, so it stays
                                    ' draggable, and Exit Sub skips the remaining modes and the
                                    ' counter.
                                    triangle46_1.Top = triangle46_2.Top
                                    triangle46_1.Left = triangle46_2.Left

                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next

        Next
        ' Other side for mode 1: a fixed even-suffixed piece exactly 30 pixels to the right at the
        ' same Top. Its left edge key (g) is tested, and only codes 2 or 4 fit there.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact equality works because the piece was already snapped; with
                                ' the host at Left 100 the piece sits at 130, so this neighbour
                                ' must be at exactly 160.
                                If triangle46_1.Left + 30 = ctrl2.Left And triangle46_1.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' After snapping, a rejection also restores Enabled,
                                        ' undoing the fixed marker set during attachment. trg1
                                        ' stays 1, but Exit Sub stops the calculseul window from
                                        ' opening and the counter from moving.
                                        triangle46_1.Top = triangle46_2.Top
                                        triangle46_1.Left = triangle46_2.Left
                                        triangle46_1.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next


                Next

            Next
        End If
        ' Underside check: a fixed piece exactly 53 pixels lower in the same column, e.g. the
        ' piece at Top 200 needs a neighbour at Top 253.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle46_1.Top + 53 = ctrl3.Top And triangle46_1.Left = ctrl3.Left Then
                                    ' Only codes 1 or 4 fit against the lower piece's h edge; its
                                    ' number, chiffre4h, is later paired with this piece's bottom
                                    ' number chiffre1b.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else
                                        triangle46_1.Top = triangle46_2.Top
                                        triangle46_1.Left = triangle46_2.Left
                                        triangle46_1.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next
        End If
        ' Overlap guard: a fixed piece with an odd suffix 1, 3 or 5 at exactly this Top and Left
        ' means the spot is taken, so the drop is undone. It runs even when mode 1 attached
        ' nothing, and its Exit Sub then also skips modes 2 and 3.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle46_1 itself has an odd suffix and, once snapped, is disabled
                            ' at this very position, so the name test is what keeps it from
                            ' matching itself.
                            If triangle46_1.Top = ctrl4.Top And triangle46_1.Left = ctrl4.Left And ctrl4.Name <> "triangle46_1" Then
                                triangle46_1.Enabled = True
                                triangle46_1.Top = triangle46_2.Top
                                triangle46_1.Left = triangle46_2.Left
                                triangle46_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next

        Next
        ' A new calculseul window is created for every successful attachment. Row 1 always holds
        ' the attachment pair, rows 2 and 3 only when trd1 or trh1 matched.
        If trg1 = 1 Then
            Dim calculereussi As New calculseul
            ' Show does not wait for the window to close, so the assignments below land on the
            ' window while it is already visible.
            calculereussi.Show()
            ' operation selects the exercise: 1 is addition, 2 subtraction and 4 division, the
            ' last two putting the larger number first, so 2 and 6 become 6 - 2 or 6 : 2; 3 is
            ' multiplication in random order. Any other value writes nothing to this row.
            If operation = 1 Then
                calculereussi.chiffre1.Text = chiffre2d
                calculereussi.chiffre2.Text = chiffre1g
                calculereussi.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calculereussi.chiffre1.Text = chiffre2d
                    calculereussi.chiffre2.Text = chiffre1g
                Else
                    calculereussi.chiffre1.Text = chiffre1g
                    calculereussi.chiffre2.Text = chiffre2d
                End If
                calculereussi.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer, and since Rnd lies in [0, 1), Int(2 *
                ' Rnd() + 1) yields 1 or 2 with about equal odds, deciding which number comes
                ' first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculereussi.chiffre1.Text = chiffre2d
                    calculereussi.chiffre2.Text = chiffre1g
                Else
                    calculereussi.chiffre1.Text = chiffre1g
                    calculereussi.chiffre2.Text = chiffre2d
                End If
                calculereussi.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculereussi.chiffre1.Text = chiffre2d
                    calculereussi.chiffre2.Text = chiffre1g
                Else
                    calculereussi.chiffre1.Text = chiffre1g
                    calculereussi.chiffre2.Text = chiffre2d
                End If
                calculereussi.signe1.Text = ":"
            End If

            ' Second row: the right neighbour's left number chiffre3g paired with this piece's
            ' right number chiffre1d, with the same ordering rules as row 1.
            If trd1 = 1 Then

                If operation = 1 Then
                    calculereussi.chiffre3.Text = chiffre3g
                    calculereussi.chiffre4.Text = chiffre1d
                    calculereussi.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculereussi.chiffre3.Text = chiffre3g
                        calculereussi.chiffre4.Text = chiffre1d
                    Else
                        calculereussi.chiffre3.Text = chiffre1d
                        calculereussi.chiffre4.Text = chiffre3g
                    End If
                    calculereussi.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculereussi.chiffre3.Text = chiffre3g
                        calculereussi.chiffre4.Text = chiffre1d
                    Else
                        calculereussi.chiffre3.Text = chiffre1d
                        calculereussi.chiffre4.Text = chiffre3g
                    End If
                    calculereussi.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculereussi.chiffre3.Text = chiffre3g
                        calculereussi.chiffre4.Text = chiffre1d
                    Else
                        calculereussi.chiffre3.Text = chiffre1d
                        calculereussi.chiffre4.Text = chiffre3g

                    End If
                    calculereussi.signe2.Text = ":"
                End If

            End If
            ' Third row: the lower piece's number chiffre4h with this piece's bottom number
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculereussi.chiffre5.Text = chiffre4h
                    calculereussi.chiffre6.Text = chiffre1b
                    calculereussi.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculereussi.chiffre5.Text = chiffre4h
                        calculereussi.chiffre6.Text = chiffre1b
                    Else
                        calculereussi.chiffre5.Text = chiffre1b
                        calculereussi.chiffre6.Text = chiffre4h
                    End If
                    calculereussi.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculereussi.chiffre5.Text = chiffre4h
                        calculereussi.chiffre6.Text = chiffre1b
                    Else
                        calculereussi.chiffre5.Text = chiffre1b
                        calculereussi.chiffre6.Text = chiffre4h
                    End If
                    calculereussi.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculereussi.chiffre5.Text = chiffre4h
                        calculereussi.chiffre6.Text = chiffre1b
                    Else
                        calculereussi.chiffre5.Text = chiffre1b
                        calculereussi.chiffre6.Text = chiffre4h
                    End If
                    calculereussi.signe3.Text = ":"
                End If

            End If
            ' A row whose neighbour was not found shows / in every cell and has its answer box
            ' disabled, so only matched rows can be answered.
            If trd1 = 0 Then
                calculereussi.chiffre3.Text = "/"
                calculereussi.chiffre4.Text = "/"
                calculereussi.resultat2.Text = "/"
                calculereussi.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculereussi.chiffre5.Text = "/"
                calculereussi.chiffre6.Text = "/"
                calculereussi.resultat3.Text = "/"
                calculereussi.resultat3.Enabled = False

            End If
            ' With neither extra row matched, the total box is disabled as well, leaving row 1 as
            ' the only exercise.
            If trd1 = 0 And trh1 = 0 Then
                calculereussi.total.Text = "/"
                calculereussi.total.Enabled = False

            End If

            ' When chiffremultiple is 1, the m labels of each filled row get nombrechiffre
            ' followed by x; rows left as / get no prefix.
            If chiffremultiple = 1 Then
                calculereussi.m1.Text = nombrechiffre & " x"
                calculereussi.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculereussi.m3.Text = nombrechiffre & " x"
                    calculereussi.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculereussi.m5.Text = nombrechiffre & " x"
                    calculereussi.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If
        ' Second mode, tried only when mode 1 attached nothing: the piece goes just left of a
        ' host, so the target is 30 pixels left of the host and the host's left edge (g) is the
        ' touching one.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: a host at Left 100 and a drop at Left 65 give 65 - 70 =
                                ' -5, inside the 10-pixel window, so the piece snaps to Left 70 at
                                ' the host's Top.
                                If triangle46_1.Top - ctrl.Top <= 10 And triangle46_1.Top - ctrl.Top >= -10 And triangle46_1.Left - (ctrl.Left - 30) <= 10 And triangle46_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Only codes 2 or 4 fit against a host's left edge, matching
                                    ' the rule used for the right-hand neighbour in mode 1.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle46_1.Top = ctrl.Top
                                        triangle46_1.Left = ctrl.Left - 30
                                        triangle46_1.Enabled = False

                                        trg2 = 1

                                        ' gauche records that the piece attached on a host's left
                                        ' side; nothing in this handler reads or resets it.
                                        gauche = 1
                                    Else
                                        ' This revert happens before the piece is disabled, so
                                        ' Enabled is left as it was.
                                        triangle46_1.Top = triangle46_2.Top
                                        triangle46_1.Left = triangle46_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next


                Next

            Next
            ' Other side for mode 2: a fixed piece exactly 30 pixels to the left, whose right edge
            ' (d) accepts any code 1 to 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' With the host at Left 100 the piece now sits at 70, so this
                                    ' neighbour must be at exactly 40 and at the same Top.
                                    If triangle46_1.Left - 30 = ctrl2.Left And triangle46_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle46_1.Top = triangle46_2.Top
                                            triangle46_1.Left = triangle46_2.Left
                                            triangle46_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next


                    Next

                Next
            End If
            ' The underside check is the same as in mode 1, writing chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle46_1.Top + 53 = ctrl3.Top And triangle46_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else
                                            triangle46_1.Top = triangle46_2.Top
                                            triangle46_1.Left = triangle46_2.Left
                                            triangle46_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next


                    Next

                Next
            End If
            ' Same overlap guard as after mode 1, now against the position mode 2 snapped to.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle46_1.Top = ctrl4.Top And triangle46_1.Left = ctrl4.Left And ctrl4.Name <> "triangle46_1" Then
                                    triangle46_1.Enabled = True
                                    triangle46_1.Top = triangle46_2.Top
                                    triangle46_1.Left = triangle46_2.Left
                                    triangle46_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next

            Next
            ' Same window layout as mode 1, but row 1 pairs the host's left number chiffre2g with
            ' this piece's right number chiffre1d.
            If trg2 = 1 Then
                Dim calculereussi As New calculseul
                calculereussi.Show()
                If operation = 1 Then
                    calculereussi.chiffre1.Text = chiffre2g
                    calculereussi.chiffre2.Text = chiffre1d
                    calculereussi.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculereussi.chiffre1.Text = chiffre2g
                        calculereussi.chiffre2.Text = chiffre1d
                    Else
                        calculereussi.chiffre1.Text = chiffre1d
                        calculereussi.chiffre2.Text = chiffre2g
                    End If
                    calculereussi.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculereussi.chiffre1.Text = chiffre2g
                        calculereussi.chiffre2.Text = chiffre1d
                    Else
                        calculereussi.chiffre1.Text = chiffre1d
                        calculereussi.chiffre2.Text = chiffre2g
                    End If
                    calculereussi.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculereussi.chiffre1.Text = chiffre2g
                        calculereussi.chiffre2.Text = chiffre1d
                    Else
                        calculereussi.chiffre1.Text = chiffre1d
                        calculereussi.chiffre2.Text = chiffre2g
                    End If
                    calculereussi.signe1.Text = ":"
                End If

                ' Row 2 pairs the left neighbour's number chiffre3d with this piece's left number
                ' chiffre1g.
                If trd2 = 1 Then

                    If operation = 1 Then
                        calculereussi.chiffre3.Text = chiffre3d
                        calculereussi.chiffre4.Text = chiffre1g
                        calculereussi.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculereussi.chiffre3.Text = chiffre3d
                            calculereussi.chiffre4.Text = chiffre1g
                        Else
                            calculereussi.chiffre3.Text = chiffre1g
                            calculereussi.chiffre4.Text = chiffre3d
                        End If
                        calculereussi.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculereussi.chiffre3.Text = chiffre3d
                            calculereussi.chiffre4.Text = chiffre1g
                        Else
                            calculereussi.chiffre3.Text = chiffre1g
                            calculereussi.chiffre4.Text = chiffre3d
                        End If
                        calculereussi.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculereussi.chiffre3.Text = chiffre3d
                            calculereussi.chiffre4.Text = chiffre1g
                        Else
                            calculereussi.chiffre3.Text = chiffre1g
                            calculereussi.chiffre4.Text = chiffre3d


                        End If
                        calculereussi.signe2.Text = ":"
                    End If

                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculereussi.chiffre5.Text = chiffre4h
                        calculereussi.chiffre6.Text = chiffre1b
                        calculereussi.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculereussi.chiffre5.Text = chiffre4h
                            calculereussi.chiffre6.Text = chiffre1b
                        Else
                            calculereussi.chiffre5.Text = chiffre1b
                            calculereussi.chiffre6.Text = chiffre4h

                        End If
                        calculereussi.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculereussi.chiffre5.Text = chiffre4h
                            calculereussi.chiffre6.Text = chiffre1b
                        Else
                            calculereussi.chiffre5.Text = chiffre1b
                            calculereussi.chiffre6.Text = chiffre4h
                        End If
                        calculereussi.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculereussi.chiffre5.Text = chiffre4h
                            calculereussi.chiffre6.Text = chiffre1b
                        Else
                            calculereussi.chiffre5.Text = chiffre1b
                            calculereussi.chiffre6.Text = chiffre4h

                        End If
                        calculereussi.signe3.Text = ":"
                    End If

                End If
                ' As in mode 1, unmatched rows show / and lose their answer boxes.
                If trd2 = 0 Then
                    calculereussi.chiffre3.Text = "/"
                    calculereussi.chiffre4.Text = "/"
                    calculereussi.resultat2.Text = "/"
                    calculereussi.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculereussi.chiffre5.Text = "/"
                    calculereussi.chiffre6.Text = "/"
                    calculereussi.resultat3.Text = "/"
                    calculereussi.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculereussi.total.Text = "/"
                    calculereussi.total.Enabled = False

                End If

                If chiffremultiple = 1 Then
                    calculereussi.m1.Text = nombrechiffre & " x"
                    calculereussi.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculereussi.m3.Text = nombrechiffre & " x"
                        calculereussi.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculereussi.m5.Text = nombrechiffre & " x"
                        calculereussi.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        ' Third mode, tried only when neither side attachment worked: the piece rests on top of a
        ' host, 53 pixels above it in the same column, and the host's h edge must carry code 1 or
        ' 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()

                                ' Example: a host at Top 300, Left 100 and a drop at Top 250, Left
                                ' 95 give 250 - 300 + 53 = 3 and 95 - 100 = -5, both within 10, so
                                ' the piece snaps to Top 247, Left 100.
                                If triangle46_1.Top - ctrl.Top + 53 <= 10 And triangle46_1.Top - ctrl.Top + 53 >= -10 And triangle46_1.Left - ctrl.Left <= 10 And triangle46_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle46_1.Top = ctrl.Top - 53
                                        triangle46_1.Left = ctrl.Left
                                        triangle46_1.Enabled = False
                                        trg3 = 1
                                    Else


                                        ' The piece has not been disabled yet in this branch, so
                                        ' only its position is restored.
                                        triangle46_1.Top = triangle46_2.Top
                                        triangle46_1.Left = triangle46_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next


                Next

            Next
            ' With the piece on its host, both side neighbours are looked for, starting with a
            ' fixed piece 30 pixels left whose d edge accepts codes 1 to 4 and fills chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Example: with the piece at Left 100, this neighbour must be
                                    ' at exactly 70, and the one checked next at exactly 130.
                                    If triangle46_1.Left - 30 = ctrl2.Left And triangle46_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else


                                            triangle46_1.Top = triangle46_2.Top
                                            triangle46_1.Left = triangle46_2.Left
                                            triangle46_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next


                    Next

                Next
            End If
            ' Then a fixed piece 30 pixels right, whose g edge accepts only codes 2 or 4; it fills
            ' chiffre3g and sets the same trd3 flag, so a match on either side turns on row 2.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle46_1.Left + 30 = ctrl3.Left And triangle46_1.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle46_1.Top = triangle46_2.Top
                                            triangle46_1.Left = triangle46_2.Left
                                            triangle46_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next


                    Next

                Next
            End If
            ' Same overlap guard again, run against the position mode 3 snapped to.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle46_1.Top = ctrl4.Top And triangle46_1.Left = ctrl4.Left And ctrl4.Name <> "triangle46_1" Then
                                    triangle46_1.Enabled = True
                                    triangle46_1.Top = triangle46_2.Top
                                    triangle46_1.Left = triangle46_2.Left
                                    triangle46_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next

            Next
            ' Row 1 pairs the host's number chiffre2h with this piece's bottom number chiffre1b,
            ' using the same operation rules as the other modes.
            If trg3 = 1 Then
                Dim calculereussi As New calculseul
                calculereussi.Show()
                If operation = 1 Then
                    calculereussi.chiffre1.Text = chiffre2h
                    calculereussi.chiffre2.Text = chiffre1b
                    calculereussi.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculereussi.chiffre1.Text = chiffre2h
                        calculereussi.chiffre2.Text = chiffre1b
                    Else
                        calculereussi.chiffre1.Text = chiffre1b
                        calculereussi.chiffre2.Text = chiffre2h
                    End If
                    calculereussi.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculereussi.chiffre1.Text = chiffre2h
                        calculereussi.chiffre2.Text = chiffre1b
                    Else
                        calculereussi.chiffre1.Text = chiffre1b
                        calculereussi.chiffre2.Text = chiffre2h
                    End If
                    calculereussi.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculereussi.chiffre1.Text = chiffre2h
                        calculereussi.chiffre2.Text = chiffre1b
                    Else
                        calculereussi.chiffre1.Text = chiffre1b
                        calculereussi.chiffre2.Text = chiffre2h
                    End If
                    calculereussi.signe1.Text = ":"
                End If

                ' Row 2 is filled from chiffre3d and chiffre1g whenever trd3 is 1.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculereussi.chiffre3.Text = chiffre3d
                        calculereussi.chiffre4.Text = chiffre1g
                        calculereussi.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculereussi.chiffre3.Text = chiffre3d
                            calculereussi.chiffre4.Text = chiffre1g
                        Else
                            calculereussi.chiffre3.Text = chiffre1g
                            calculereussi.chiffre4.Text = chiffre3d
                        End If
                        calculereussi.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculereussi.chiffre3.Text = chiffre3d
                            calculereussi.chiffre4.Text = chiffre1g
                        Else
                            calculereussi.chiffre3.Text = chiffre1g
                            calculereussi.chiffre4.Text = chiffre3d
                        End If
                        calculereussi.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculereussi.chiffre3.Text = chiffre3d
                            calculereussi.chiffre4.Text = chiffre1g
                        Else
                            calculereussi.chiffre3.Text = chiffre1g
                            calculereussi.chiffre4.Text = chiffre3d


                        End If
                        calculereussi.signe2.Text = ":"
                    End If

                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculereussi.chiffre5.Text = chiffre4h
                        calculereussi.chiffre6.Text = chiffre1b
                        calculereussi.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculereussi.chiffre5.Text = chiffre4h
                            calculereussi.chiffre6.Text = chiffre1b
                        Else
                            calculereussi.chiffre5.Text = chiffre1b
                            calculereussi.chiffre6.Text = chiffre4h

                        End If
                        calculereussi.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculereussi.chiffre5.Text = chiffre4h
                            calculereussi.chiffre6.Text = chiffre1b
                        Else
                            calculereussi.chiffre5.Text = chiffre1b
                            calculereussi.chiffre6.Text = chiffre4h
                        End If
                        calculereussi.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculereussi.chiffre5.Text = chiffre4h
                            calculereussi.chiffre6.Text = chiffre1b
                        Else
                            calculereussi.chiffre5.Text = chiffre1b
                            calculereussi.chiffre6.Text = chiffre4h

                        End If
                        calculereussi.signe3.Text = ":"
                    End If

                End If
                If trd3 = 0 Then
                    calculereussi.chiffre3.Text = "/"
                    calculereussi.chiffre4.Text = "/"
                    calculereussi.resultat2.Text = "/"
                    calculereussi.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculereussi.chiffre5.Text = "/"
                    calculereussi.chiffre6.Text = "/"
                    calculereussi.resultat3.Text = "/"
                    calculereussi.resultat3.Enabled = False

                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculereussi.total.Text = "/"
                    calculereussi.total.Enabled = False

                End If

                ' The m labels follow the same rule as in the other two modes.
                If chiffremultiple = 1 Then
                    calculereussi.m1.Text = nombrechiffre & " x"
                    calculereussi.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculereussi.m3.Text = nombrechiffre & " x"
                        calculereussi.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculereussi.m5.Text = nombrechiffre & " x"
                        calculereussi.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        ' Each successful attachment adds one to compteurtriangle and shows the running total in
        ' compteur; this handler never lowers or resets it.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' A drop that matched no host in any mode returns to triangle46_2's position, still
        ' enabled for another try.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle46_1.Top = triangle46_2.Top
            triangle46_1.Left = triangle46_2.Left
        End If
    End Sub

End Class
