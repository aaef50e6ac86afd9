' Handles the release of the draggable piece triangle46_5 on Panel1. A right click swaps it for
' triangle46_6. A drop tries to snap it beside an already placed even-numbered piece: first to
' that piece's right, then to its left, then above it. Each candidate is accepted only if
' couleur_triangle reports an allowed colour code for the touching side; chiffrage then supplies
' that side's number, further scans check the other neighbours of the new spot, and overlap with
' placed odd-numbered pieces is refused. Any refusal sends the piece to triangle46_2's position
' and ends the handler, while success fills a new calculseul form with one to three operations and
' bumps the shared placement counter.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over triangle46_5. It talks to couleur_triangle and chiffrage
    ''' only through form-level fields: it sets couleur1 or chiffre, makes the call, and then reads
    ''' couleur, chiffred, chiffreg or chiffreh. That set, call, read order must be kept wherever a
    ''' step is moved or copied.
    ''' </summary>
    Private Sub triangle46_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle46_5.MouseUpEvent
        ' Button 2 hides this piece and shows triangle46_6 in front. The rest of the handler does
        ' not run for triangle46_5.
        If e.button = 2 Then
            triangle46_5.Visible = False
            triangle46_6.Visible = True
            triangle46_6.BringToFront()
            ' Leaving here also skips the flag reset below, so the tr* flags keep whatever values
            ' the previous drop left in them.
            Exit Sub
        End If
        If e.button = 1 Then ' Check whether it is the left mouse button
            ' Only a left release clears the shared _mouseDown flag. A middle or other release
            ' still runs all the placement logic below with the flag unchanged.
            _mouseDown = False       ' Set flag
        End If
        trg1 = 0 'trg1 est quand il y a quelque chose a gauche
        trd1 = 0 'trd1 est quand il y a quelque chose a droite
        trh1 = 0 'trh1 est quand il y a quelque chose en haut
        ' The suffix on each flag tells which snap attempt it belongs to: 1 when the piece lands
        ' to the right of an anchor, 2 to the left, 3 above. All nine flags are zeroed on every
        ' drop so that a match from an earlier drop cannot carry into this one.
        trg2 = 0
        trd2 = 0 'trd1 est quand il y a quelque chose a droite
        trh2 = 0
        trg3 = 0
        trd3 = 0 'trd1 est quand il y a quelque chose a droite
        trh3 = 0
        ' These are the fixed numbers this piece shows on its left (g), right (d) and bottom (b)
        ' sides. Each one is paired with the number of the neighbour touching that side when the
        ' calculseul form is filled.
        chiffre1g = 6
        chiffre1d = 3
        chiffre1b = 2
        ' Builds every name from triangle1_2 to triangle61_6, using only the even suffixes 2, 4
        ' and 6, and searches Panel1.Controls linearly for each. That is 183 full passes over the
        ' panel per scan. Names with no matching control are simply skipped.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled piece counts as already placed. Pieces whose Top is not above
                        ' socle1.Top minus triangle1_1's height cannot serve as anchors.
                        ' triangle46_5 has an odd suffix, so it never appears as a candidate in
                        ' this scan.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle". For
                            ' example, "triangle12_4" gives "12_4", so couleur1 becomes
                            ' "coul12_4d", the key for that piece's right side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Accepts the drop when the piece sits within 10 on each axis of the
                            ' spot 30 to the right of the anchor. For example, with the anchor at
                            ' Top 200, Left 110 and the piece at Top 205, Left 142: 205-200=5 and
                            ' 142-(110+30)=2, so both tests pass.
                            If triangle46_5.Top - ctrl.Top <= 10 And triangle46_5.Top - ctrl.Top >= -10 And triangle46_5.Left - (ctrl.Left + 30) <= 10 And triangle46_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 2 and 4 on the anchor's right side are
                                ' accepted. Any other code rejects the drop at once, even if a
                                ' later candidate in the scan would have fit.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the chiffre key set just above. The next
                                    ' line takes its result from chiffred, so the key must name
                                    ' the same "d" side.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snaps exactly onto the anchor's spot, replacing the loose
                                    ' drop position. This is what lets the neighbour tests below
                                    ' use exact equality instead of a tolerance.
                                    triangle46_5.Top = ctrl.Top
                                    triangle46_5.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. The overlap scan below
                                    ' relies on this same Enabled=False convention to recognise
                                    ' placed pieces.
                                    triangle46_5.Enabled = False
                                    ' The scan keeps going after a match, so a later anchor inside
                                    ' the tolerance would snap the piece again and overwrite
                                    ' chiffre2d.
                                    trg1 = 1
                                Else
                                    ' Rejection moves the piece onto triangle46_2's position.
                                    ' Enabled is left alone here because the piece has not been
                                    ' disabled on this path.
                                    triangle46_5.Top = triangle46_2.Top
                                    triangle46_5.Left = triangle46_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' After a right-side snap, looks for a placed even piece exactly 30 further right at the
        ' same Top, whose left ("g") side must carry colour 1 or 4. For example, with the piece at
        ' Left 140, Top 200, the neighbour must be at Left 170, Top 200.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works because the snap copied the anchor's
                                ' coordinates. A neighbour that is off by even one pixel is
                                ' treated as absent, not rejected.
                                If triangle46_5.Left + 30 = ctrl2.Left And triangle46_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g keeps the right neighbour's number for row 2
                                        ' of the calculseul form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The snap above disabled the piece, so a rejection here
                                        ' also re-enables it. The piece returns to triangle46_2's
                                        ' spot and can be dragged again.
                                        triangle46_5.Top = triangle46_2.Top
                                        triangle46_5.Left = triangle46_2.Left
                                        triangle46_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Looks for a placed even piece whose Top is exactly 53 greater (lower on screen) at the
        ' same Left. Any colour code from 1 to 4 on its "h" side is accepted; any other code sends
        ' the piece back.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle46_5.Top + 53 = ctrl3.Top And triangle46_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is shared by all three snap attempts and feeds
                                        ' row 3 of whichever calculseul form is built.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle46_5.Top = triangle46_2.Top
                                        triangle46_5.Left = triangle46_2.Left
                                        triangle46_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Rejects a spot already taken by a placed odd-numbered piece at exactly the same Top and
        ' Left. Excluding triangle46_5 by name is needed because the snap has just disabled it, so
        ' it would otherwise match itself. This check runs even when no snap happened.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle46_5.Top = ctrl4.Top And triangle46_5.Left = ctrl4.Left And ctrl4.Name <> "triangle46_5" Then
                                triangle46_5.Enabled = True
                                triangle46_5.Top = triangle46_2.Top
                                triangle46_5.Left = triangle46_2.Left
                                triangle46_5.Enabled = True
                                ' Leaving here skips the form and the counter, although trg1 and
                                ' the neighbour flags may already be 1.
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Each accepted right-side snap creates and shows a fresh calculseul form. Its labels are
        ' filled after Show, while the window is already visible.
        If trg1 = 1 Then
            Dim ahahah As New calculseul
            ahahah.Show()
            ' operation selects the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Row 1 pairs
            ' the anchor's right number, chiffre2d, with this piece's left number, chiffre1g. If
            ' operation has any other value, row 1 is left as the form sets it.
            If operation = 1 Then
                ahahah.chiffre1.Text = chiffre2d
                ahahah.chiffre2.Text = chiffre1g
                ahahah.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value, as decided by the > comparison, goes first.
                ' For example, chiffre2d=4 and chiffre1g=6 show as 6 - 4.
                If chiffre2d > chiffre1g Then
                    ahahah.chiffre1.Text = chiffre2d
                    ahahah.chiffre2.Text = chiffre1g
                Else
                    ahahah.chiffre1.Text = chiffre1g
                    ahahah.chiffre2.Text = chiffre2d
                End If
                ahahah.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0,1), so Rnd()*2+1 lies in [1,3) and Int gives 1 or 2.
                ' Multiplication therefore shows its two operands in random order. Randomize
                ' reseeds the generator from the timer before each draw.
                mul = Int(Rnd() * 2 + 1)
                If mul = 1 Then
                    ahahah.chiffre1.Text = chiffre2d
                    ahahah.chiffre2.Text = chiffre1g
                Else
                    ahahah.chiffre1.Text = chiffre1g
                    ahahah.chiffre2.Text = chiffre2d
                End If
                ahahah.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    ahahah.chiffre1.Text = chiffre2d
                    ahahah.chiffre2.Text = chiffre1g
                Else
                    ahahah.chiffre1.Text = chiffre1g
                    ahahah.chiffre2.Text = chiffre2d
                End If
                ahahah.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right neighbour was matched. It pairs that neighbour's
            ' left number, chiffre3g, with this piece's right number, chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    ahahah.chiffre3.Text = chiffre3g
                    ahahah.chiffre4.Text = chiffre1d
                    ahahah.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        ahahah.chiffre3.Text = chiffre3g
                        ahahah.chiffre4.Text = chiffre1d
                    Else
                        ahahah.chiffre3.Text = chiffre1d
                        ahahah.chiffre4.Text = chiffre3g
                    End If
                    ahahah.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        ahahah.chiffre3.Text = chiffre3g
                        ahahah.chiffre4.Text = chiffre1d
                    Else
                        ahahah.chiffre3.Text = chiffre1d
                        ahahah.chiffre4.Text = chiffre3g
                    End If
                    ahahah.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        ahahah.chiffre3.Text = chiffre3g
                        ahahah.chiffre4.Text = chiffre1d
                    Else
                        ahahah.chiffre3.Text = chiffre1d
                        ahahah.chiffre4.Text = chiffre3g
                    End If
                    ahahah.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when the piece below matched. It pairs chiffre4h with this
            ' piece's bottom number, chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    ahahah.chiffre5.Text = chiffre4h
                    ahahah.chiffre6.Text = chiffre1b
                    ahahah.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        ahahah.chiffre5.Text = chiffre4h
                        ahahah.chiffre6.Text = chiffre1b
                    Else
                        ahahah.chiffre5.Text = chiffre1b
                        ahahah.chiffre6.Text = chiffre4h
                    End If
                    ahahah.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        ahahah.chiffre5.Text = chiffre4h
                        ahahah.chiffre6.Text = chiffre1b
                    Else
                        ahahah.chiffre5.Text = chiffre1b
                        ahahah.chiffre6.Text = chiffre4h
                    End If
                    ahahah.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        ahahah.chiffre5.Text = chiffre4h
                        ahahah.chiffre6.Text = chiffre1b
                    Else
                        ahahah.chiffre5.Text = chiffre1b
                        ahahah.chiffre6.Text = chiffre4h
                    End If
                    ahahah.signe3.Text = ":"
                End If
            End If
            ' A row with no matched neighbour shows "/" in all three boxes, and its result box is
            ' disabled so it cannot be filled in.
            If trd1 = 0 Then
                ahahah.chiffre3.Text = "/"
                ahahah.chiffre4.Text = "/"
                ahahah.resultat2.Text = "/"
                ahahah.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                ahahah.chiffre5.Text = "/"
                ahahah.chiffre6.Text = "/"
                ahahah.resultat3.Text = "/"
                ahahah.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both optional rows are absent. A lone row-1
            ' operation therefore has no total.
            If trd1 = 0 And trh1 = 0 Then
                ahahah.total.Text = "/"
                ahahah.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label is prefixed with the shared
            ' nombrechiffre. For example, 3 shows as "3 x". m1 and m2 are always set; m3 to m6 are
            ' set only for rows that exist.
            If chiffremultiple = 1 Then
                ahahah.m1.Text = nombrechiffre & " x"
                ahahah.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    ahahah.m3.Text = nombrechiffre & " x"
                    ahahah.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    ahahah.m5.Text = nombrechiffre & " x"
                    ahahah.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' The left-side attempt runs only when no right-side snap happened. It places the piece 30
        ' to the left of an anchor and requires colour 1 or 4 on the anchor's left ("g") side.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same ±10 tolerance, measured against the spot 30 left of the
                                ' anchor. For example, with the anchor at Left 110, the target
                                ' Left is 80, so a piece at Left 86 passes (86-80=6).
                                If triangle46_5.Top - ctrl.Top <= 10 And triangle46_5.Top - ctrl.Top >= -10 And triangle46_5.Left - (ctrl.Left - 30) <= 10 And triangle46_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle46_5.Top = ctrl.Top
                                        triangle46_5.Left = ctrl.Left - 30
                                        triangle46_5.Enabled = False
                                        trg2 = 1
                                        ' Also sets the shared gauche field to 1 when the
                                        ' left-side snap succeeds.
                                        gauche = 1
                                    Else
                                        triangle46_5.Top = triangle46_2.Top
                                        triangle46_5.Left = triangle46_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Checks for a placed even piece exactly 30 further left at the same Top. Its right
            ' ("d") side must carry colour 2 or 4, and its number is stored in chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle46_5.Left - 30 = ctrl2.Left And triangle46_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle46_5.Top = triangle46_2.Top
                                            triangle46_5.Left = triangle46_2.Left
                                            triangle46_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same check for a piece 53 lower at the same Left as in the first attempt, recorded
            ' in trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle46_5.Top + 53 = ctrl3.Top And triangle46_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle46_5.Top = triangle46_2.Top
                                            triangle46_5.Left = triangle46_2.Left
                                            triangle46_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as before. It refuses the spot if a placed odd-numbered piece
            ' already sits exactly there.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle46_5.Top = ctrl4.Top And triangle46_5.Left = ctrl4.Left And ctrl4.Name <> "triangle46_5" Then
                                    triangle46_5.Enabled = True
                                    triangle46_5.Top = triangle46_2.Top
                                    triangle46_5.Left = triangle46_2.Left
                                    triangle46_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the anchor's left number, chiffre2g, with this piece's right number,
            ' chiffre1d. Row 2 pairs the far-left neighbour's chiffre3d with this piece's
            ' chiffre1g.
            If trg2 = 1 Then
                Dim ahahahah As New calculseul
                ahahahah.Show()
                If operation = 1 Then
                    ahahahah.chiffre1.Text = chiffre2g
                    ahahahah.chiffre2.Text = chiffre1d
                    ahahahah.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        ahahahah.chiffre1.Text = chiffre2g
                        ahahahah.chiffre2.Text = chiffre1d
                    Else
                        ahahahah.chiffre1.Text = chiffre1d
                        ahahahah.chiffre2.Text = chiffre2g
                    End If
                    ahahahah.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        ahahahah.chiffre1.Text = chiffre2g
                        ahahahah.chiffre2.Text = chiffre1d
                    Else
                        ahahahah.chiffre1.Text = chiffre1d
                        ahahahah.chiffre2.Text = chiffre2g
                    End If
                    ahahahah.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        ahahahah.chiffre1.Text = chiffre2g
                        ahahahah.chiffre2.Text = chiffre1d
                    Else
                        ahahahah.chiffre1.Text = chiffre1d
                        ahahahah.chiffre2.Text = chiffre2g
                    End If
                    ahahahah.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        ahahahah.chiffre3.Text = chiffre3d
                        ahahahah.chiffre4.Text = chiffre1g
                        ahahahah.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            ahahahah.chiffre3.Text = chiffre3d
                            ahahahah.chiffre4.Text = chiffre1g
                        Else
                            ahahahah.chiffre3.Text = chiffre1g
                            ahahahah.chiffre4.Text = chiffre3d
                        End If
                        ahahahah.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            ahahahah.chiffre3.Text = chiffre3d
                            ahahahah.chiffre4.Text = chiffre1g
                        Else
                            ahahahah.chiffre3.Text = chiffre1g
                            ahahahah.chiffre4.Text = chiffre3d
                        End If
                        ahahahah.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            ahahahah.chiffre3.Text = chiffre3d
                            ahahahah.chiffre4.Text = chiffre1g
                        Else
                            ahahahah.chiffre3.Text = chiffre1g
                            ahahahah.chiffre4.Text = chiffre3d
                        End If
                        ahahahah.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        ahahahah.chiffre5.Text = chiffre4h
                        ahahahah.chiffre6.Text = chiffre1b
                        ahahahah.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            ahahahah.chiffre5.Text = chiffre4h
                            ahahahah.chiffre6.Text = chiffre1b
                        Else
                            ahahahah.chiffre5.Text = chiffre1b
                            ahahahah.chiffre6.Text = chiffre4h
                        End If
                        ahahahah.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            ahahahah.chiffre5.Text = chiffre4h
                            ahahahah.chiffre6.Text = chiffre1b
                        Else
                            ahahahah.chiffre5.Text = chiffre1b
                            ahahahah.chiffre6.Text = chiffre4h
                        End If
                        ahahahah.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            ahahahah.chiffre5.Text = chiffre4h
                            ahahahah.chiffre6.Text = chiffre1b
                        Else
                            ahahahah.chiffre5.Text = chiffre1b
                            ahahahah.chiffre6.Text = chiffre4h
                        End If
                        ahahahah.signe3.Text = ":"
                    End If
                End If
                If trd2 = 0 Then
                    ahahahah.chiffre3.Text = "/"
                    ahahahah.chiffre4.Text = "/"
                    ahahahah.resultat2.Text = "/"
                    ahahahah.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    ahahahah.chiffre5.Text = "/"
                    ahahahah.chiffre6.Text = "/"
                    ahahahah.resultat3.Text = "/"
                    ahahahah.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    ahahahah.total.Text = "/"
                    ahahahah.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    ahahahah.m1.Text = nombrechiffre & " x"
                    ahahahah.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        ahahahah.m3.Text = nombrechiffre & " x"
                        ahahahah.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        ahahahah.m5.Text = nombrechiffre & " x"
                        ahahahah.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The attempt above an anchor runs only when neither side snap happened. The anchor's top
        ' ("h") side may carry any colour code from 1 to 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Accepts when the piece is within 10 of the spot 53 above the
                                ' anchor on each axis. For example, with the anchor at Top 300 and
                                ' the piece at Top 245, 245-300+53=-2 passes, and the snap sets
                                ' Top to 247.
                                If triangle46_5.Top - ctrl.Top + 53 <= 10 And triangle46_5.Top - ctrl.Top + 53 >= -10 And triangle46_5.Left - ctrl.Left <= 10 And triangle46_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The snap puts the piece exactly 53 above its anchor at
                                        ' the same Left.
                                        triangle46_5.Top = ctrl.Top - 53
                                        triangle46_5.Left = ctrl.Left
                                        triangle46_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle46_5.Top = triangle46_2.Top
                                        triangle46_5.Left = triangle46_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for a placed even piece exactly 30 to the left at the same Top. Colour 2 or 4
            ' must appear on its right ("d") side.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle46_5.Left - 30 = ctrl2.Left And triangle46_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle46_5.Top = triangle46_2.Top
                                            triangle46_5.Left = triangle46_2.Left
                                            triangle46_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Looks for a placed even piece exactly 30 to the right at the same Top. Colour 1 or 4
            ' must appear on its left ("g") side.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle46_5.Left + 30 = ctrl3.Left And triangle46_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle46_5.Top = triangle46_2.Top
                                            triangle46_5.Left = triangle46_2.Left
                                            triangle46_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as in the other two attempts.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle46_5.Top = ctrl4.Top And triangle46_5.Left = ctrl4.Left And ctrl4.Name <> "triangle46_5" Then
                                    triangle46_5.Enabled = True
                                    triangle46_5.Top = triangle46_2.Top
                                    triangle46_5.Left = triangle46_2.Left
                                    triangle46_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row 1 pairs the lower anchor's top number, chiffre2h, with this piece's bottom
            ' number, chiffre1b.
            If trg3 = 1 Then
                Dim ahahahaha As New calculseul
                ahahahaha.Show()
                If operation = 1 Then
                    ahahahaha.chiffre1.Text = chiffre2h
                    ahahahaha.chiffre2.Text = chiffre1b
                    ahahahaha.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        ahahahaha.chiffre1.Text = chiffre2h
                        ahahahaha.chiffre2.Text = chiffre1b
                    Else
                        ahahahaha.chiffre1.Text = chiffre1b
                        ahahahaha.chiffre2.Text = chiffre2h
                    End If
                    ahahahaha.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        ahahahaha.chiffre1.Text = chiffre2h
                        ahahahaha.chiffre2.Text = chiffre1b
                    Else
                        ahahahaha.chiffre1.Text = chiffre1b
                        ahahahaha.chiffre2.Text = chiffre2h
                    End If
                    ahahahaha.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        ahahahaha.chiffre1.Text = chiffre2h
                        ahahahaha.chiffre2.Text = chiffre1b
                    Else
                        ahahahaha.chiffre1.Text = chiffre1b
                        ahahahaha.chiffre2.Text = chiffre2h
                    End If
                    ahahahaha.signe1.Text = ":"
                End If
                ' Row 2 uses chiffre3d against this piece's chiffre1g, with the same ordering
                ' rules as in the other forms.
                If trd3 = 1 Then
                    If operation = 1 Then
                        ahahahaha.chiffre3.Text = chiffre3d
                        ahahahaha.chiffre4.Text = chiffre1g
                        ahahahaha.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            ahahahaha.chiffre3.Text = chiffre3d
                            ahahahaha.chiffre4.Text = chiffre1g
                        Else
                            ahahahaha.chiffre3.Text = chiffre1g
                            ahahahaha.chiffre4.Text = chiffre3d
                        End If
                        ahahahaha.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            ahahahaha.chiffre3.Text = chiffre3d
                            ahahahaha.chiffre4.Text = chiffre1g
                        Else
                            ahahahaha.chiffre3.Text = chiffre1g
                            ahahahaha.chiffre4.Text = chiffre3d
                        End If
                        ahahahaha.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            ahahahaha.chiffre3.Text = chiffre3d
                            ahahahaha.chiffre4.Text = chiffre1g
                        Else
                            ahahahaha.chiffre3.Text = chiffre1g
                            ahahahaha.chiffre4.Text = chiffre3d
                        End If
                        ahahahaha.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        ahahahaha.chiffre5.Text = chiffre4h
                        ahahahaha.chiffre6.Text = chiffre1b
                        ahahahaha.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            ahahahaha.chiffre5.Text = chiffre4h
                            ahahahaha.chiffre6.Text = chiffre1b
                        Else
                            ahahahaha.chiffre5.Text = chiffre1b
                            ahahahaha.chiffre6.Text = chiffre4h
                        End If
                        ahahahaha.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            ahahahaha.chiffre5.Text = chiffre4h
                            ahahahaha.chiffre6.Text = chiffre1b
                        Else
                            ahahahaha.chiffre5.Text = chiffre1b
                            ahahahaha.chiffre6.Text = chiffre4h
                        End If
                        ahahahaha.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            ahahahaha.chiffre5.Text = chiffre4h
                            ahahahaha.chiffre6.Text = chiffre1b
                        Else
                            ahahahaha.chiffre5.Text = chiffre1b
                            ahahahaha.chiffre6.Text = chiffre4h
                        End If
                        ahahahaha.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    ahahahaha.chiffre3.Text = "/"
                    ahahahaha.chiffre4.Text = "/"
                    ahahahaha.resultat2.Text = "/"
                    ahahahaha.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    ahahahaha.chiffre5.Text = "/"
                    ahahahaha.chiffre6.Text = "/"
                    ahahahaha.resultat3.Text = "/"
                    ahahahaha.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    ahahahaha.total.Text = "/"
                    ahahahaha.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    ahahahaha.m1.Text = nombrechiffre & " x"
                    ahahahaha.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        ahahahaha.m3.Text = nombrechiffre & " x"
                        ahahahaha.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        ahahahaha.m5.Text = nombrechiffre & " x"
                        ahahahaha.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Only drops that got through every check reach this point. The counter rises by one and
        ' its value is written into the compteur label.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' A drop that matched no anchor and hit no rejection also returns to triangle46_2's
        ' position. Enabled stays as it was, because nothing disabled the piece on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle46_5.Top = triangle46_2.Top
            triangle46_5.Left = triangle46_2.Left
        End If
    End Sub
End Class
