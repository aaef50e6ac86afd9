' Handles the mouse release on the draggable piece triangle43_6. A right release swaps it for
' triangle43_1. Any other release tries to snap it against a placed piece in Panel1, where a
' disabled control counts as placed, in one of three ways: to the right of that piece, to its
' left, or 53 pixels below it. Each later way runs only when the earlier ones snapped nothing. For
' the snap and the two other neighbours of the new spot, the handler sets couleur1 before calling
' couleur_triangle and reads couleur afterwards, then sets chiffre before calling chiffrage and
' reads its result. The number pairs found, with the sign chosen by operation, fill one new
' calculseul window and raise the placed-piece counter, while any colour clash or overlap sends
' the piece back to triangle43_1's spot.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Every exchange with couleur_triangle and chiffrage goes through shared form fields: couleur1
    ''' or chiffre is set just before the call, and couleur, chiffred, chiffreg or chiffreb is read
    ''' just after it. Those assignments must stay directly around their calls, or a value from an
    ''' earlier search step would be read instead.
    ''' </summary>
    Private Sub triangle43_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle43_6.MouseUpEvent
        ' At most one of these three windows is created per release, because the second placement
        ' runs only when trg1 is 0 and the third only when trg1 and trg2 are both 0.
        Dim Frmcalc As calculseul
        Dim Frmcalc2 As calculseul
        Dim Frmcalc3 As calculseul
        ' Right button (2) hides this piece and brings triangle43_1 to the front. Placement is not
        ' tried below after a right release.
        If e.button = 2 Then
            triangle43_6.Visible = False
            triangle43_1.Visible = True
            triangle43_1.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; a release with any other button except the right
        ' one leaves the flag alone but still goes through the placement checks below.
        If e.button = 1 Then _mouseDown = False

        ' All nine flags are cleared on every release. trg1, trg2 and trg3 record which placement
        ' snapped, and the matching trd and trh flags record whether the two other neighbours of
        ' that placement were found, so stale values would fill or blank the wrong window rows.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers this piece brings to each pairing: chiffre1g meets the piece on its left,
        ' chiffre1d the piece on its right, and chiffre1h the piece exactly 53 pixels above, as
        ' every window below pairs them.
        chiffre1g = 3
        chiffre1d = 3
        chiffre1h = 4

        ' First placement: look for a placed piece that this one can sit 30 pixels to the right
        ' of. Only names with suffix 1, 3 or 5 in rows 1 to 61 are searched; even suffixes are
        ' only tested for overlap further down.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' The name is rebuilt for each a and b and every control in Panel1 is scanned for
                ' it, so the work grows as 61 x 3 x the control count; a name no control carries
                ' simply matches nothing.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Snapping is only tried while this piece's Top is more than one
                        ' triangle1_1 height above socle1's Top; a release at or below that line
                        ' finds nothing and the final check sends the piece back.
                        If ctrl.Enabled = False And triangle43_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the eight letters of "triangle" and keeps
                            ' the suffix, so triangle12_3 gives "coul12_3d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window of 10 pixels each way around the spot 30 pixels right of
                            ' ctrl at ctrl's Top. Example: ctrl at Left 100, Top 200 and this
                            ' piece released at Left 137, Top 195 give 137 - 130 = 7 and 195 - 200
                            ' = -5, both inside, so it snaps to Left 130, Top 200.
                            If triangle43_6.Top - ctrl.Top <= 10 And triangle43_6.Top - ctrl.Top >= -10 _
                            And triangle43_6.Left - (ctrl.Left + 30) <= 10 And triangle43_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' A d side accepts any couleur from 1 to 4; any other value is a
                                ' clash, and the piece goes back to triangle43_1's spot with no
                                ' window and no count.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffre2d keeps the touched piece's number for the first row
                                    ' of the window; it is the value paired with chiffre1g.
                                    chiffre2d = chiffred
                                    ' The exact snapped position matters: the neighbour and
                                    ' overlap checks below compare Top and Left for equality, not
                                    ' within a tolerance.
                                    triangle43_6.Top = ctrl.Top
                                    triangle43_6.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed in the same sense this
                                    ' handler's own searches use, Enabled = False.
                                    triangle43_6.Enabled = False
                                    ' The search does not stop after a match, so a later control
                                    ' whose window also contains the new position would move the
                                    ' piece again and overwrite chiffre2d.
                                    trg1 = 1
                                Else
                                    ' On a clash the handler ends here, skipping the neighbour
                                    ' checks, the window and the counter.
                                    triangle43_6.Top = triangle43_1.Top
                                    triangle43_6.Left = triangle43_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Right-hand neighbour check, run only after a first-placement snap, since it compares
        ' against the snapped Left and Top exactly.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's g value is wanted here, because its left side
                                ' faces this piece's right side and is paired later with
                                ' chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Only a placed piece exactly 30 pixels to the right at the same
                                ' Top counts; none there leaves trd1 at 0, which later blanks the
                                ' second row of the window.
                                If triangle43_6.Left + 30 = ctrl2.Left And triangle43_6.Top = ctrl2.Top Then
                                    ' A g side accepts only couleur 1 or 4, fewer values than a d
                                    ' side accepts.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A clash with a neighbour undoes the snap: the piece
                                        ' returns to triangle43_1's spot and is enabled again so
                                        ' it can be dragged, and no window or count follows.
                                        triangle43_6.Top = triangle43_1.Top
                                        triangle43_6.Left = triangle43_1.Left
                                        triangle43_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Upper neighbour check: a placed piece exactly 53 pixels above at the same Left, whose b
        ' value is later paired with chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle43_6.Top - 53 = ctrl3.Top And triangle43_6.Left = ctrl3.Left Then
                                    ' A b side accepts only couleur 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is written by the second placement as well;
                                        ' since the placements exclude each other, only one of
                                        ' them sets it in any release.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle43_6.Top = triangle43_1.Top
                                        triangle43_6.Left = triangle43_1.Left
                                        triangle43_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check over pieces with suffix 2, 4 or 6, which the snap searches never look at.
        ' It runs whether or not a snap happened, and an exact Top and Left match with any
        ' disabled one sends the piece back before any window opens.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test skips this piece itself, which is disabled after a
                            ' snap and would otherwise always match its own position.
                            If triangle43_6.Top = ctrl4.Top And triangle43_6.Left = ctrl4.Left And ctrl4.Name <> "triangle43_6" Then
                                ' Enabled is set twice in this block; the net effect is that the
                                ' returned piece can be dragged again.
                                triangle43_6.Enabled = True
                                triangle43_6.Top = triangle43_1.Top
                                triangle43_6.Left = triangle43_1.Left
                                triangle43_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Window for the first placement. Show is non-modal, so the fields can still be filled
        ' after it, and Frmcalc is local to this handler.
        If trg1 = 1 Then
            Frmcalc = New calculseul
            Frmcalc.Show()

            ' Each row pairs a neighbour's number with this piece's number. operation 1 writes "+"
            ' with the neighbour first, 2 writes "-" and 4 writes ":" with the larger number
            ' first, and 3 writes "x" in random order; any other value leaves the row's numbers
            ' and sign unset.
            If operation = 1 Then
                Frmcalc.chiffre1.Text = chiffre2d
                Frmcalc.chiffre2.Text = chiffre1g
                Frmcalc.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Larger number first: with numeric values chiffre2d = 5 and chiffre1g = 3 the row
                ' reads 5 - 3; with equal values the else branch puts chiffre1g first, which reads
                ' the same.
                If chiffre2d > chiffre1g Then
                    Frmcalc.chiffre1.Text = chiffre2d
                    Frmcalc.chiffre2.Text = chiffre1g
                Else
                    Frmcalc.chiffre1.Text = chiffre1g
                    Frmcalc.chiffre2.Text = chiffre2d
                End If
                Frmcalc.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer, and Int(2 * Rnd() + 1) is 1 or 2
                ' because Rnd is at least 0 and below 1. For example, Rnd = 0.73 gives Int(2.46) =
                ' 2, so chiffre1g comes first.
                Call Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    Frmcalc.chiffre1.Text = chiffre2d
                    Frmcalc.chiffre2.Text = chiffre1g
                Else
                    Frmcalc.chiffre1.Text = chiffre1g
                    Frmcalc.chiffre2.Text = chiffre2d
                End If
                Frmcalc.signe1.Text = "x"

            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    Frmcalc.chiffre1.Text = chiffre2d
                    Frmcalc.chiffre2.Text = chiffre1g
                Else
                    Frmcalc.chiffre1.Text = chiffre1g
                    Frmcalc.chiffre2.Text = chiffre2d
                End If
                Frmcalc.signe1.Text = ":"
            End If

            ' The second row exists only when the right-hand neighbour matched; it pairs chiffre3g
            ' with chiffre1d under the same sign rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    Frmcalc.chiffre3.Text = chiffre3g
                    Frmcalc.chiffre4.Text = chiffre1d
                    Frmcalc.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        Frmcalc.chiffre3.Text = chiffre3g
                        Frmcalc.chiffre4.Text = chiffre1d
                    Else
                        Frmcalc.chiffre3.Text = chiffre1d
                        Frmcalc.chiffre4.Text = chiffre3g
                    End If
                    Frmcalc.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Call Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Frmcalc.chiffre3.Text = chiffre3g
                        Frmcalc.chiffre4.Text = chiffre1d
                    Else
                        Frmcalc.chiffre3.Text = chiffre1d
                        Frmcalc.chiffre4.Text = chiffre3g
                    End If
                    Frmcalc.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        Frmcalc.chiffre3.Text = chiffre3g
                        Frmcalc.chiffre4.Text = chiffre1d
                    Else
                        Frmcalc.chiffre3.Text = chiffre1d
                        Frmcalc.chiffre4.Text = chiffre3g
                    End If
                    Frmcalc.signe2.Text = ":"
                End If
            End If

            ' The third row exists only when the upper neighbour matched; it pairs chiffre4b with
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    Frmcalc.chiffre5.Text = chiffre4b
                    Frmcalc.chiffre6.Text = chiffre1h
                    Frmcalc.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        Frmcalc.chiffre5.Text = chiffre4b
                        Frmcalc.chiffre6.Text = chiffre1h
                    Else
                        Frmcalc.chiffre5.Text = chiffre1h
                        Frmcalc.chiffre6.Text = chiffre4b
                    End If
                    Frmcalc.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Call Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Frmcalc.chiffre5.Text = chiffre4b
                        Frmcalc.chiffre6.Text = chiffre1h
                    Else
                        Frmcalc.chiffre5.Text = chiffre1h
                        Frmcalc.chiffre6.Text = chiffre4b
                    End If
                    Frmcalc.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        Frmcalc.chiffre5.Text = chiffre4b
                        Frmcalc.chiffre6.Text = chiffre1h
                    Else
                        Frmcalc.chiffre5.Text = chiffre1h
                        Frmcalc.chiffre6.Text = chiffre4b
                    End If
                    Frmcalc.signe3.Text = ":"
                End If
            End If

            ' A row with no neighbour shows "/" in both numbers and the answer box, and the box is
            ' disabled so it cannot be answered.
            If trd1 = 0 Then
                Frmcalc.chiffre3.Text = "/"
                Frmcalc.chiffre4.Text = "/"
                Frmcalc.resultat2.Text = "/"
                Frmcalc.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                Frmcalc.chiffre5.Text = "/"
                Frmcalc.chiffre6.Text = "/"
                Frmcalc.resultat3.Text = "/"
                Frmcalc.resultat3.Enabled = False
            End If

            ' When only the first row exists, the total box is shown as "/" and disabled too.
            If trd1 = 0 And trh1 = 0 Then
                Frmcalc.total.Text = "/"
                Frmcalc.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of each existing row get nombrechiffre
            ' followed by " x". m1 and m2 are always filled, while m3 to m6 are filled only for
            ' rows that exist.
            If chiffremultiple = 1 Then
                Frmcalc.m1.Text = nombrechiffre & " x"
                Frmcalc.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    Frmcalc.m3.Text = nombrechiffre & " x"
                    Frmcalc.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    Frmcalc.m5.Text = nombrechiffre & " x"
                    Frmcalc.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If


        ' Second placement, tried only when the first did not snap: this piece goes 30 pixels to
        ' the left of a placed piece, so that piece's g side meets this piece's chiffre1d.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle43_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Snap window of 10 pixels each way around ctrl.Left - 30 at
                                ' ctrl's Top. Example: ctrl at Left 100, Top 200 and this piece at
                                ' Left 78, Top 208 give 78 - 70 = 8 and 208 - 200 = 8, so it snaps
                                ' to Left 70, Top 200.
                                If triangle43_6.Top - ctrl.Top <= 10 And triangle43_6.Top - ctrl.Top >= -10 _
                                And triangle43_6.Left - (ctrl.Left - 30) <= 10 And triangle43_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The touched g side accepts only couleur 1 or 4; otherwise
                                    ' the piece goes back and the handler ends.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g is the touched piece's number for the first
                                        ' row, paired with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle43_6.Top = ctrl.Top
                                        triangle43_6.Left = ctrl.Left - 30
                                        triangle43_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this placement, and nothing
                                        ' in this handler resets it.
                                        gauche = 1
                                    Else
                                        triangle43_6.Top = triangle43_1.Top
                                        triangle43_6.Left = triangle43_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left-hand neighbour: a placed piece exactly 30 pixels to the left at the same Top.
            ' Its d value, accepted for couleur 1 to 4, becomes chiffre3d and is paired with
            ' chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle43_6.Left - 30 = ctrl2.Left And triangle43_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle43_6.Top = triangle43_1.Top
                                            triangle43_6.Left = triangle43_1.Left
                                            triangle43_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Upper neighbour for the second placement: the same exact 53-pixel test as in the
            ' first placement, writing the same chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle43_6.Top - 53 = ctrl3.Top And triangle43_6.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle43_6.Top = triangle43_1.Top
                                            triangle43_6.Left = triangle43_1.Left
                                            triangle43_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap test as before; it comes after this placement's neighbour checks and
            ' before its window, so an overlap cancels everything found so far.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle43_6.Top = ctrl4.Top And triangle43_6.Left = ctrl4.Left And ctrl4.Name <> "triangle43_6" Then
                                    triangle43_6.Enabled = True
                                    triangle43_6.Top = triangle43_1.Top
                                    triangle43_6.Left = triangle43_1.Left
                                    triangle43_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Window for the second placement. The first row pairs chiffre2g with chiffre1d, the
            ' second chiffre3d with chiffre1g, and the third chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Frmcalc2 = New calculseul
                Frmcalc2.Show()

                ' Same sign rules as the first window, with chiffre2g as the neighbour's number.
                If operation = 1 Then
                    Frmcalc2.chiffre1.Text = chiffre2g
                    Frmcalc2.chiffre2.Text = chiffre1d
                    Frmcalc2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        Frmcalc2.chiffre1.Text = chiffre2g
                        Frmcalc2.chiffre2.Text = chiffre1d
                    Else
                        Frmcalc2.chiffre1.Text = chiffre1d
                        Frmcalc2.chiffre2.Text = chiffre2g
                    End If
                    Frmcalc2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Call Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Frmcalc2.chiffre1.Text = chiffre2g
                        Frmcalc2.chiffre2.Text = chiffre1d
                    Else
                        Frmcalc2.chiffre1.Text = chiffre1d
                        Frmcalc2.chiffre2.Text = chiffre2g
                    End If
                    Frmcalc2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        Frmcalc2.chiffre1.Text = chiffre2g
                        Frmcalc2.chiffre2.Text = chiffre1d
                    Else
                        Frmcalc2.chiffre1.Text = chiffre1d
                        Frmcalc2.chiffre2.Text = chiffre2g
                    End If
                    Frmcalc2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        Frmcalc2.chiffre3.Text = chiffre3d
                        Frmcalc2.chiffre4.Text = chiffre1g
                        Frmcalc2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            Frmcalc2.chiffre3.Text = chiffre3d
                            Frmcalc2.chiffre4.Text = chiffre1g
                        Else
                            Frmcalc2.chiffre3.Text = chiffre1g
                            Frmcalc2.chiffre4.Text = chiffre3d
                        End If
                        Frmcalc2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Call Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Frmcalc2.chiffre3.Text = chiffre3d
                            Frmcalc2.chiffre4.Text = chiffre1g
                        Else
                            Frmcalc2.chiffre3.Text = chiffre1g
                            Frmcalc2.chiffre4.Text = chiffre3d
                        End If
                        Frmcalc2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            Frmcalc2.chiffre3.Text = chiffre3d
                            Frmcalc2.chiffre4.Text = chiffre1g
                        Else
                            Frmcalc2.chiffre3.Text = chiffre1g
                            Frmcalc2.chiffre4.Text = chiffre3d
                        End If
                        Frmcalc2.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        Frmcalc2.chiffre5.Text = chiffre4b
                        Frmcalc2.chiffre6.Text = chiffre1h
                        Frmcalc2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            Frmcalc2.chiffre5.Text = chiffre4b
                            Frmcalc2.chiffre6.Text = chiffre1h
                        Else
                            Frmcalc2.chiffre5.Text = chiffre1h
                            Frmcalc2.chiffre6.Text = chiffre4b
                        End If
                        Frmcalc2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Call Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Frmcalc2.chiffre5.Text = chiffre4b
                            Frmcalc2.chiffre6.Text = chiffre1h
                        Else
                            Frmcalc2.chiffre5.Text = chiffre1h
                            Frmcalc2.chiffre6.Text = chiffre4b
                        End If
                        Frmcalc2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            Frmcalc2.chiffre5.Text = chiffre4b
                            Frmcalc2.chiffre6.Text = chiffre1h
                        Else
                            Frmcalc2.chiffre5.Text = chiffre1h
                            Frmcalc2.chiffre6.Text = chiffre4b
                        End If
                        Frmcalc2.signe3.Text = ":"
                    End If
                End If

                ' Rows without a neighbour are blanked and disabled exactly as in the first
                ' window.
                If trd2 = 0 Then
                    Frmcalc2.chiffre3.Text = "/"
                    Frmcalc2.chiffre4.Text = "/"
                    Frmcalc2.resultat2.Text = "/"
                    Frmcalc2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    Frmcalc2.chiffre5.Text = "/"
                    Frmcalc2.chiffre6.Text = "/"
                    Frmcalc2.resultat3.Text = "/"
                    Frmcalc2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    Frmcalc2.total.Text = "/"
                    Frmcalc2.total.Enabled = False
                End If
                ' Same m label rule as the first window, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    Frmcalc2.m1.Text = nombrechiffre & " x"
                    Frmcalc2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        Frmcalc2.m3.Text = nombrechiffre & " x"
                        Frmcalc2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        Frmcalc2.m5.Text = nombrechiffre & " x"
                        Frmcalc2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' Third placement, tried only when neither side placement snapped: this piece goes 53
        ' pixels below a placed piece at the same Left, so that piece's b value meets chiffre1h.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same height limit against socle1 as in the side placements
                            ' applies here.
                            If ctrl.Enabled = False And triangle43_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' Snap window of 10 pixels each way around ctrl.Top + 53 at ctrl's
                                ' Left. Example: ctrl at Left 100, Top 200 and this piece at Left
                                ' 104, Top 247 give 247 - 200 - 53 = -6 and 104 - 100 = 4, so it
                                ' snaps to Left 100, Top 253.
                                If triangle43_6.Top - ctrl.Top - 53 <= 10 And triangle43_6.Top - ctrl.Top - 53 >= -10 _
                                And triangle43_6.Left - ctrl.Left <= 10 And triangle43_6.Left - ctrl.Left >= -10 Then
                                    ' A b side accepts only couleur 2 or 4; anything else sends
                                    ' the piece back and ends the handler.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The exact offset of 53 pixels is used here so that the
                                        ' neighbour and overlap tests below, which use equality,
                                        ' line up.
                                        triangle43_6.Top = ctrl.Top + 53
                                        triangle43_6.Left = ctrl.Left
                                        triangle43_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle43_6.Top = triangle43_1.Top
                                        triangle43_6.Left = triangle43_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After the drop below a piece, the side neighbours are checked. A placed piece
            ' exactly 30 pixels left gives chiffre3d, paired with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle43_6.Left - 30 = ctrl2.Left And triangle43_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle43_6.Top = triangle43_1.Top
                                            triangle43_6.Left = triangle43_1.Left
                                            triangle43_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Here trh3 records the right-hand neighbour, not an upper one: a placed piece exactly
            ' 30 pixels right whose g value becomes chiffre4g and is paired with chiffre1d.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Exact match only, as in the other neighbour checks; couleur
                                    ' 1 or 4 is needed on the g side.
                                    If triangle43_6.Left + 30 = ctrl3.Left And triangle43_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle43_6.Top = triangle43_1.Top
                                            triangle43_6.Left = triangle43_1.Left
                                            triangle43_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap test, run after the third placement's neighbour checks and before its
            ' window.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle43_6.Top = ctrl4.Top And triangle43_6.Left = ctrl4.Left And ctrl4.Name <> "triangle43_6" Then
                                    triangle43_6.Enabled = True
                                    triangle43_6.Top = triangle43_1.Top
                                    triangle43_6.Left = triangle43_1.Left
                                    triangle43_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Window for the third placement. The first row pairs chiffre2b with chiffre1h, the
            ' second chiffre3d with chiffre1g, and the third chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Frmcalc3 = New calculseul
                Frmcalc3.Show()

                If operation = 1 Then
                    Frmcalc3.chiffre1.Text = chiffre2b
                    Frmcalc3.chiffre2.Text = chiffre1h
                    Frmcalc3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        Frmcalc3.chiffre1.Text = chiffre2b
                        Frmcalc3.chiffre2.Text = chiffre1h
                    Else
                        Frmcalc3.chiffre1.Text = chiffre1h
                        Frmcalc3.chiffre2.Text = chiffre2b
                    End If
                    Frmcalc3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Call Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Frmcalc3.chiffre1.Text = chiffre2b
                        Frmcalc3.chiffre2.Text = chiffre1h
                    Else
                        Frmcalc3.chiffre1.Text = chiffre1h
                        Frmcalc3.chiffre2.Text = chiffre2b
                    End If
                    Frmcalc3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        Frmcalc3.chiffre1.Text = chiffre2b
                        Frmcalc3.chiffre2.Text = chiffre1h
                    Else
                        Frmcalc3.chiffre1.Text = chiffre1h
                        Frmcalc3.chiffre2.Text = chiffre2b
                    End If
                    Frmcalc3.signe1.Text = ":"
                End If
                ' The second row is present only when the left-hand neighbour matched.
                If trd3 = 1 Then
                    If operation = 1 Then
                        Frmcalc3.chiffre3.Text = chiffre3d
                        Frmcalc3.chiffre4.Text = chiffre1g
                        Frmcalc3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            Frmcalc3.chiffre3.Text = chiffre3d
                            Frmcalc3.chiffre4.Text = chiffre1g
                        Else
                            Frmcalc3.chiffre3.Text = chiffre1g
                            Frmcalc3.chiffre4.Text = chiffre3d
                        End If
                        Frmcalc3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Call Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Frmcalc3.chiffre3.Text = chiffre3d
                            Frmcalc3.chiffre4.Text = chiffre1g
                        Else
                            Frmcalc3.chiffre3.Text = chiffre1g
                            Frmcalc3.chiffre4.Text = chiffre3d
                        End If
                        Frmcalc3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            Frmcalc3.chiffre3.Text = chiffre3d
                            Frmcalc3.chiffre4.Text = chiffre1g
                        Else
                            Frmcalc3.chiffre3.Text = chiffre1g
                            Frmcalc3.chiffre4.Text = chiffre3d
                        End If
                        Frmcalc3.signe2.Text = ":"
                    End If
                End If

                ' The third row is present only when the right-hand neighbour matched, using
                ' chiffre4g.
                If trh3 = 1 Then
                    If operation = 1 Then
                        Frmcalc3.chiffre5.Text = chiffre4g
                        Frmcalc3.chiffre6.Text = chiffre1d
                        Frmcalc3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            Frmcalc3.chiffre5.Text = chiffre4g
                            Frmcalc3.chiffre6.Text = chiffre1d
                        Else
                            Frmcalc3.chiffre5.Text = chiffre1d
                            Frmcalc3.chiffre6.Text = chiffre4g
                        End If
                        Frmcalc3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Call Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Frmcalc3.chiffre5.Text = chiffre4g
                            Frmcalc3.chiffre6.Text = chiffre1d
                        Else
                            Frmcalc3.chiffre5.Text = chiffre1d
                            Frmcalc3.chiffre6.Text = chiffre4g
                        End If
                        Frmcalc3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            Frmcalc3.chiffre5.Text = chiffre4g
                            Frmcalc3.chiffre6.Text = chiffre1d
                        Else
                            Frmcalc3.chiffre5.Text = chiffre1d
                            Frmcalc3.chiffre6.Text = chiffre4g
                        End If
                        Frmcalc3.signe3.Text = ":"
                    End If
                End If

                ' Missing neighbours blank and disable their rows, and the total when both rows
                ' are missing, as in the other windows.
                If trd3 = 0 Then
                    Frmcalc3.chiffre3.Text = "/"
                    Frmcalc3.chiffre4.Text = "/"
                    Frmcalc3.resultat2.Text = "/"
                    Frmcalc3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    Frmcalc3.chiffre5.Text = "/"
                    Frmcalc3.chiffre6.Text = "/"
                    Frmcalc3.resultat3.Text = "/"
                    Frmcalc3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    Frmcalc3.total.Text = "/"
                    Frmcalc3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    Frmcalc3.m1.Text = nombrechiffre & " x"
                    Frmcalc3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        Frmcalc3.m3.Text = nombrechiffre & " x"
                        Frmcalc3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        Frmcalc3.m5.Text = nombrechiffre & " x"
                        Frmcalc3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No placement snapped, which includes any release at or below the socle1 line, so the
        ' piece returns to triangle43_1's position. It was not disabled in this call, because
        ' disabling happens only on a snap.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle43_6.Top = triangle43_1.Top
            triangle43_6.Left = triangle43_1.Left
        End If

        ' At most one placement flag can be set per release, so the counter rises by one at most.
        ' A release that ended early on a clash or overlap never reaches this point and is not
        ' counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
