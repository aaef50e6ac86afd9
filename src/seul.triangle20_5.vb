' Handles the release of the draggable piece triangle20_5 on Panel1: a right click swaps it for
' triangle20_6, and any other release tries to snap it against a piece that is already placed.
' Placement is tried in a fixed order: first to the right of an anchor, then to its left, then
' above it. Each attempt snaps within ten pixels, accepts the anchor's touching edge only for two
' of its colour codes, and reads that edge's number through chiffrage into shared fields. Once the
' piece is anchored, the remaining sides are checked at exact offsets of 30 pixels across and 53
' down; a colour mismatch or an overlap sends the piece back to triangle20_2's position. A
' successful placement opens a new calculseul form with up to three number pairs and increments
' the placement counter.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The result is produced only as side effects: the piece's position and Enabled state, the
    ''' shared trg/trd/trh flags and chiffre fields, a new calculseul window, and the compteur
    ''' label.
    ''' </summary>
    Private Sub triangle20_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle20_5.MouseUpEvent
        ' A right-button release swaps this piece for triangle20_6 and brings that one to the
        ' front. The placement checks below do not run for triangle20_5.
        If e.button = 2 Then
            triangle20_5.Visible = False
            triangle20_6.Visible = True
            triangle20_6.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is cleared only for the left button, so a release of any button other than 1
        ' or 2 still runs the placement checks without touching the drag flag.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are not declared here and keep their values between calls, so they are
        ' cleared first; otherwise a flag left at 1 by an earlier drop would skip a placement case
        ' or add a row to the form.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the numbers on this piece's own left, right and bottom edges; each is paired
        ' with a neighbour's touching edge number when the calculation form is filled.
        chiffre1g = 7
        chiffre1d = 7
        chiffre1b = 1
        ' Case one looks for an anchor that this piece sits to the right of. Only names with an
        ' even suffix (2, 4, 6) after the underscore, for indices 1 to 61, are candidates.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Every control is compared by name, so a name in the 1..61 by 2/4/6 grid that has
                ' no control on Panel1 simply never matches.
                For Each ctrl In Panel1.Controls()
                    If ctrl.Name = triangle Then
                        ' A disabled control is treated as already placed. It can serve as an
                        ' anchor only if its top lies more than one triangle1_1 height above
                        ' socle1's top.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_4" gives "coul12_4d"; the trailing letter selects the
                            ' edge (g, d or h) whose colour code is needed.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The colour test below reads couleur, so this call must be made after
                            ' couleur1 is set and before that test.
                            couleur_triangle()
                            ' The piece must be within 10 pixels of the slot just right of the
                            ' anchor. With the anchor at Left 100, Top 200, a drop at Left 137,
                            ' Top 195 gives 137-130=7 and 195-200=-5, so it snaps.
                            If triangle20_5.Top - ctrl.Top <= 10 And triangle20_5.Top - ctrl.Top >= -10 And triangle20_5.Left - (ctrl.Left + 30) <= 10 And triangle20_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Codes 3 and 4 are the accepted values for the anchor's right
                                ' edge in this case; any other code rejects the drop outright.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre names the same edge as couleur1 did, and the value
                                    ' read afterwards from chiffred becomes the first operand of
                                    ' row one.
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping makes the position exactly the anchor's Left + 30
                                    ' and Top. The neighbour checks below rely on exact equality
                                    ' with these values.
                                    triangle20_5.Top = ctrl.Top
                                    triangle20_5.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, in the same way the
                                    ' scans identify other placed pieces.
                                    triangle20_5.Enabled = False
                                    ' The scan does not stop at the first match. A later control
                                    ' that also passes both tests moves the piece again and
                                    ' overwrites chiffre2d.
                                    trg1 = 1
                                Else
                                    ' A wrong edge colour returns the piece to triangle20_2's
                                    ' position and ends the handler, so no form is shown and the
                                    ' counter is not changed.
                                    triangle20_5.Top = triangle20_2.Top
                                    triangle20_5.Left = triangle20_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the piece anchored on its left, any placed even-suffix piece exactly 30 pixels
        ' further right is its right neighbour, and that neighbour's left (g) edge is checked.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls()
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is used here because the piece's position was
                                ' snapped above, so a true neighbour lines up to the pixel.
                                If triangle20_5.Left + 30 = ctrl2.Left And triangle20_5.Top = ctrl2.Top Then
                                    ' Codes 1 and 4 are accepted for a neighbour's left edge; its
                                    ' number goes to chiffre3g and becomes row two of the form.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejection here also re-enables the piece, because it was
                                        ' disabled when it snapped to the anchor.
                                        triangle20_5.Top = triangle20_2.Top
                                        triangle20_5.Left = triangle20_2.Left
                                        triangle20_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
        End If
        ' Any placed even-suffix piece exactly 53 pixels lower in the same column counts as the
        ' piece below, and its h edge is checked against this piece's bottom.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls()
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' For example, with the piece at Top 200, Left 130, only a placed
                                ' piece at Top 253, Left 130 is tested.
                                If triangle20_5.Top + 53 = ctrl3.Top And triangle20_5.Left = ctrl3.Left Then
                                    ' Codes 2 and 4 are accepted for the lower piece's h edge; its
                                    ' number goes to chiffre4h for row three.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle20_5.Top = triangle20_2.Top
                                        triangle20_5.Left = triangle20_2.Left
                                        triangle20_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
        End If
        ' The overlap check scans odd-suffix names (1, 3, 5). If any placed one sits at exactly
        ' this position, the drop is undone. It runs even when no anchor was found.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls()
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle20_5 has an odd suffix and may have just been disabled at
                            ' this very spot, so its own name is excluded to avoid matching
                            ' itself.
                            If triangle20_5.Top = ctrl4.Top And triangle20_5.Left = ctrl4.Left And ctrl4.Name <> "triangle20_5" Then
                                triangle20_5.Enabled = True
                                triangle20_5.Top = triangle20_2.Top
                                triangle20_5.Left = triangle20_2.Left
                                triangle20_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul window is created for every successful drop. The fields below are
        ' filled after Show, so the window is already visible while they are set.
        If trg1 = 1 Then
            Dim Calculseul2d As New calculseul
            Calculseul2d.Show()
            ' Timer2 is started and valide is set to "1" only on this success path; the rejected
            ' paths leave both unchanged.
            Timer2.Enabled = True
            valide.Text = "1"
            ' For operation 1 the anchor's number is shown first and this piece's left number
            ' second, with a plus sign.
            If operation = 1 Then
                Calculseul2d.chiffre1.Text = chiffre2d
                Calculseul2d.chiffre2.Text = chiffre1g
                Calculseul2d.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value comes first. With chiffre2d = 3 and chiffre1g =
                ' 7, the row reads 7 - 3.
                If chiffre2d > chiffre1g Then
                    Calculseul2d.chiffre1.Text = chiffre2d
                    Calculseul2d.chiffre2.Text = chiffre1g
                Else
                    Calculseul2d.chiffre1.Text = chiffre1g
                    Calculseul2d.chiffre2.Text = chiffre2d
                End If
                Calculseul2d.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the operand order is random. Randomize reseeds from the
                ' timer, and Int(2*Rnd()+1) is 1 or 2 because Rnd lies in [0, 1).
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    Calculseul2d.chiffre1.Text = chiffre2d
                    Calculseul2d.chiffre2.Text = chiffre1g
                Else
                    Calculseul2d.chiffre1.Text = chiffre1g
                    Calculseul2d.chiffre2.Text = chiffre2d
                End If
                Calculseul2d.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    Calculseul2d.chiffre1.Text = chiffre2d
                    Calculseul2d.chiffre2.Text = chiffre1g
                Else
                    Calculseul2d.chiffre1.Text = chiffre1g
                    Calculseul2d.chiffre2.Text = chiffre2d
                End If
                Calculseul2d.signe1.Text = ":"
            End If
            ' Row two pairs the right neighbour's left-edge number with this piece's right number,
            ' chiffre1d, using the same per-operation rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then

                    Calculseul2d.chiffre3.Text = chiffre3g
                    Calculseul2d.chiffre4.Text = chiffre1d
                    Calculseul2d.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        Calculseul2d.chiffre3.Text = chiffre3g
                        Calculseul2d.chiffre4.Text = chiffre1d
                    Else
                        Calculseul2d.chiffre3.Text = chiffre1d
                        Calculseul2d.chiffre4.Text = chiffre3g
                    End If
                    Calculseul2d.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        Calculseul2d.chiffre3.Text = chiffre3g
                        Calculseul2d.chiffre4.Text = chiffre1d
                    Else
                        Calculseul2d.chiffre3.Text = chiffre1d
                        Calculseul2d.chiffre4.Text = chiffre3g
                    End If
                    Calculseul2d.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        Calculseul2d.chiffre3.Text = chiffre3g
                        Calculseul2d.chiffre4.Text = chiffre1d
                    Else
                        Calculseul2d.chiffre3.Text = chiffre1d
                        Calculseul2d.chiffre4.Text = chiffre3g
                    End If
                    Calculseul2d.signe2.Text = ":"
                End If
            End If
            ' Row three pairs the lower piece's number with this piece's bottom number, chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    Calculseul2d.chiffre5.Text = chiffre4h
                    Calculseul2d.chiffre6.Text = chiffre1b
                    Calculseul2d.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        Calculseul2d.chiffre5.Text = chiffre4h
                        Calculseul2d.chiffre6.Text = chiffre1b
                    Else
                        Calculseul2d.chiffre5.Text = chiffre1b
                        Calculseul2d.chiffre6.Text = chiffre4h
                    End If
                    Calculseul2d.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        Calculseul2d.chiffre5.Text = chiffre4h
                        Calculseul2d.chiffre6.Text = chiffre1b
                    Else
                        Calculseul2d.chiffre5.Text = chiffre1b
                        Calculseul2d.chiffre6.Text = chiffre4h
                    End If
                    Calculseul2d.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        Calculseul2d.chiffre5.Text = chiffre4h
                        Calculseul2d.chiffre6.Text = chiffre1b
                    Else
                        Calculseul2d.chiffre5.Text = chiffre1b
                        Calculseul2d.chiffre6.Text = chiffre4h
                    End If
                    Calculseul2d.signe3.Text = ":"
                End If
            End If
            ' Rows without a neighbour show "/" in every field, and their result box is disabled
            ' so it cannot take an answer.
            If trd1 = 0 Then
                Calculseul2d.chiffre3.Text = "/"
                Calculseul2d.chiffre4.Text = "/"
                Calculseul2d.resultat2.Text = "/"
                Calculseul2d.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                Calculseul2d.chiffre5.Text = "/"
                Calculseul2d.chiffre6.Text = "/"
                Calculseul2d.resultat3.Text = "/"
                Calculseul2d.resultat3.Enabled = False
            End If
            ' When only row one exists, the total box is also blanked and disabled.
            If trd1 = 0 And trh1 = 0 Then
                Calculseul2d.total.Text = "/"
                Calculseul2d.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled operand gets the nombrechiffre prefix; the
            ' labels for blanked rows are left as they are.
            If chiffremultiple = 1 Then
                Calculseul2d.m1.Text = nombrechiffre & " x"
                Calculseul2d.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    Calculseul2d.m3.Text = nombrechiffre & " x"
                    Calculseul2d.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    Calculseul2d.m5.Text = nombrechiffre & " x"
                    Calculseul2d.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If


        ' Case two runs only if case one found no anchor. It looks for an anchor that this piece
        ' sits to the left of.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls()
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Here the slot is 30 pixels left of the anchor. With the anchor
                                ' at Left 160, a drop at Left 125 gives 125-130=-5, which is
                                ' within tolerance.
                                If triangle20_5.Top - ctrl.Top <= 10 And triangle20_5.Top - ctrl.Top >= -10 And triangle20_5.Left - (ctrl.Left - 30) <= 10 And triangle20_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The anchor's left (g) edge meets this piece's right edge, so
                                    ' colour codes 1 and 4 are accepted and the number goes to
                                    ' chiffre2g.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle20_5.Top = ctrl.Top
                                        triangle20_5.Left = ctrl.Left - 30
                                        triangle20_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is never reset in
                                        ' this handler.
                                        gauche = 1
                                    Else
                                        triangle20_5.Top = triangle20_2.Top
                                        triangle20_5.Left = triangle20_2.Left
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After a left-side anchoring, the neighbour to check is the piece exactly 30 pixels
            ' further left, whose right (d) edge must meet this piece's left edge.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls()
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Exact equality again depends on the snap above; an unsnapped
                                    ' piece would never match.
                                    If triangle20_5.Left - 30 = ctrl2.Left And triangle20_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle20_5.Top = triangle20_2.Top
                                            triangle20_5.Left = triangle20_2.Left
                                            triangle20_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            ' The check for a piece below is the same as in case one, so it also writes chiffre4h,
            ' but it sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls()
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle20_5.Top + 53 = ctrl3.Top And triangle20_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else
                                            triangle20_5.Top = triangle20_2.Top
                                            triangle20_5.Left = triangle20_2.Left
                                            triangle20_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This overlap scan is the same as in case one and must also run before the form is
            ' created, because its Exit Sub is what stops an overlapping drop from producing a
            ' calculation.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls()
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle20_5.Top = ctrl4.Top And triangle20_5.Left = ctrl4.Left And ctrl4.Name <> "triangle20_5" Then
                                    triangle20_5.Enabled = True
                                    triangle20_5.Top = triangle20_2.Top
                                    triangle20_5.Left = triangle20_2.Left
                                    triangle20_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form is filled as in case one, with the pairs mirrored: the anchor's g number
            ' goes with chiffre1d, and the left neighbour's d number goes with chiffre1g.
            If trg2 = 1 Then
                Dim Calculseul2g As New calculseul
                Calculseul2g.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    Calculseul2g.chiffre1.Text = chiffre2g
                    Calculseul2g.chiffre2.Text = chiffre1d
                    Calculseul2g.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre2g = 9 and chiffre1d = 7, subtraction shows 9 - 7; if the anchor
                    ' number were 4, it would show 7 - 4 instead.
                    If chiffre2g > chiffre1d Then
                        Calculseul2g.chiffre1.Text = chiffre2g
                        Calculseul2g.chiffre2.Text = chiffre1d
                    Else
                        Calculseul2g.chiffre1.Text = chiffre1d
                        Calculseul2g.chiffre2.Text = chiffre2g
                    End If
                    Calculseul2g.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        Calculseul2g.chiffre1.Text = chiffre2g
                        Calculseul2g.chiffre2.Text = chiffre1d
                    Else
                        Calculseul2g.chiffre1.Text = chiffre1d
                        Calculseul2g.chiffre2.Text = chiffre2g
                    End If
                    Calculseul2g.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        Calculseul2g.chiffre1.Text = chiffre2g
                        Calculseul2g.chiffre2.Text = chiffre1d
                    Else
                        Calculseul2g.chiffre1.Text = chiffre1d
                        Calculseul2g.chiffre2.Text = chiffre2g
                    End If
                    Calculseul2g.signe1.Text = ":"
                End If
                ' Row two exists only when a left neighbour was accepted.
                If trd2 = 1 Then
                    If operation = 1 Then
                        Calculseul2g.chiffre3.Text = chiffre3d
                        Calculseul2g.chiffre4.Text = chiffre1g
                        Calculseul2g.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            Calculseul2g.chiffre3.Text = chiffre3d
                            Calculseul2g.chiffre4.Text = chiffre1g
                        Else
                            Calculseul2g.chiffre3.Text = chiffre1g
                            Calculseul2g.chiffre4.Text = chiffre3d
                        End If
                        Calculseul2g.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            Calculseul2g.chiffre3.Text = chiffre3d
                            Calculseul2g.chiffre4.Text = chiffre1g
                        Else
                            Calculseul2g.chiffre3.Text = chiffre1g
                            Calculseul2g.chiffre4.Text = chiffre3d
                        End If
                        Calculseul2g.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            Calculseul2g.chiffre3.Text = chiffre3d
                            Calculseul2g.chiffre4.Text = chiffre1g
                        Else
                            Calculseul2g.chiffre3.Text = chiffre1g
                            Calculseul2g.chiffre4.Text = chiffre3d
                        End If
                        Calculseul2g.signe2.Text = ":"
                    End If
                End If
                ' Row three still uses chiffre4h with this piece's bottom number, as in case one.
                If trh2 = 1 Then
                    If operation = 1 Then
                        Calculseul2g.chiffre5.Text = chiffre4h
                        Calculseul2g.chiffre6.Text = chiffre1b
                        Calculseul2g.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            Calculseul2g.chiffre5.Text = chiffre4h
                            Calculseul2g.chiffre6.Text = chiffre1b
                        Else
                            Calculseul2g.chiffre5.Text = chiffre1b
                            Calculseul2g.chiffre6.Text = chiffre4h
                        End If
                        Calculseul2g.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            Calculseul2g.chiffre5.Text = chiffre4h
                            Calculseul2g.chiffre6.Text = chiffre1b
                        Else
                            Calculseul2g.chiffre5.Text = chiffre1b
                            Calculseul2g.chiffre6.Text = chiffre4h
                        End If
                        Calculseul2g.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            Calculseul2g.chiffre5.Text = chiffre4h
                            Calculseul2g.chiffre6.Text = chiffre1b
                        Else
                            Calculseul2g.chiffre5.Text = chiffre1b
                            Calculseul2g.chiffre6.Text = chiffre4h
                        End If
                        Calculseul2g.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked and locked exactly as in case one.
                If trd2 = 0 Then
                    Calculseul2g.chiffre3.Text = "/"
                    Calculseul2g.chiffre4.Text = "/"
                    Calculseul2g.resultat2.Text = "/"
                    Calculseul2g.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    Calculseul2g.chiffre5.Text = "/"
                    Calculseul2g.chiffre6.Text = "/"
                    Calculseul2g.resultat3.Text = "/"
                    Calculseul2g.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    Calculseul2g.total.Text = "/"
                    Calculseul2g.total.Enabled = False
                End If
                ' The nombrechiffre prefixes follow the same rule: rows one and two are always
                ' labelled, and the others only when their flag is set.
                If chiffremultiple = 1 Then
                    Calculseul2g.m1.Text = nombrechiffre & " x"
                    Calculseul2g.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        Calculseul2g.m3.Text = nombrechiffre & " x"
                        Calculseul2g.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        Calculseul2g.m5.Text = nombrechiffre & " x"
                        Calculseul2g.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' Case three is reached only when both side cases failed. Here the anchor lies directly
        ' below the piece, and the anchor's h edge meets this piece's bottom edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61

                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls()
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 compares the piece's top with the slot one row above
                                ' the anchor. With the anchor at Top 300, Left 120, a drop at Top
                                ' 250, Left 125 gives 3 and 5, so the piece snaps to Top 247, Left
                                ' 120.
                                If triangle20_5.Top - ctrl.Top + 53 <= 10 And triangle20_5.Top - ctrl.Top + 53 >= -10 And triangle20_5.Left - ctrl.Left <= 10 And triangle20_5.Left - ctrl.Left >= -10 Then
                                    ' Codes 2 and 4 are accepted for the anchor's h edge; the
                                    ' number from chiffreh goes to chiffre2h.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The snap puts the piece exactly 53 pixels above the
                                        ' anchor, in the same column.
                                        triangle20_5.Top = ctrl.Top - 53
                                        triangle20_5.Left = ctrl.Left
                                        triangle20_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle20_5.Top = triangle20_2.Top
                                        triangle20_5.Left = triangle20_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Once the piece sits above an anchor, both side neighbours are checked. This pass
            ' checks the left neighbour at Left - 30 against its right (d) edge.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls()
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' A match sets trd3 and stores the neighbour's number in
                                    ' chiffre3d, which row two reads.
                                    If triangle20_5.Left - 30 = ctrl2.Left And triangle20_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle20_5.Top = triangle20_2.Top
                                            triangle20_5.Left = triangle20_2.Left
                                            triangle20_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            ' This pass checks a right neighbour at Left + 30 against its left (g) edge. A match
            ' also sets trd3, so both passes share the single row-two flag.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls()
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Exact alignment is required, as in the other neighbour
                                    ' scans.
                                    If triangle20_5.Left + 30 = ctrl3.Left And triangle20_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle20_5.Top = triangle20_2.Top
                                            triangle20_5.Left = triangle20_2.Left
                                            triangle20_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' This overlap scan is the same as in the two side cases.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls()
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle20_5.Top = ctrl4.Top And triangle20_5.Left = ctrl4.Left And ctrl4.Name <> "triangle20_5" Then
                                    triangle20_5.Enabled = True
                                    triangle20_5.Top = triangle20_2.Top
                                    triangle20_5.Left = triangle20_2.Left
                                    triangle20_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row one pairs the number of the anchor below with this piece's bottom number,
            ' chiffre1b.
            If trg3 = 1 Then
                Dim Calculseul2h As New calculseul
                Calculseul2h.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                ' The ordering rules are the same: addition keeps the anchor first, subtraction
                ' and division put the larger value first, and multiplication picks the order at
                ' random.
                If operation = 1 Then
                    Calculseul2h.chiffre1.Text = chiffre2h
                    Calculseul2h.chiffre2.Text = chiffre1b
                    Calculseul2h.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        Calculseul2h.chiffre1.Text = chiffre2h
                        Calculseul2h.chiffre2.Text = chiffre1b
                    Else
                        Calculseul2h.chiffre1.Text = chiffre1b
                        Calculseul2h.chiffre2.Text = chiffre2h
                    End If
                    Calculseul2h.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        Calculseul2h.chiffre1.Text = chiffre2h
                        Calculseul2h.chiffre2.Text = chiffre1b
                    Else
                        Calculseul2h.chiffre1.Text = chiffre1b
                        Calculseul2h.chiffre2.Text = chiffre2h
                    End If
                    Calculseul2h.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        Calculseul2h.chiffre1.Text = chiffre2h
                        Calculseul2h.chiffre2.Text = chiffre1b
                    Else
                        Calculseul2h.chiffre1.Text = chiffre1b
                        Calculseul2h.chiffre2.Text = chiffre2h
                    End If
                    Calculseul2h.signe1.Text = ":"
                End If
                ' Row two reads chiffre3d with chiffre1g whenever trd3 is set.
                If trd3 = 1 Then
                    If operation = 1 Then
                        Calculseul2h.chiffre3.Text = chiffre3d
                        Calculseul2h.chiffre4.Text = chiffre1g
                        Calculseul2h.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            Calculseul2h.chiffre3.Text = chiffre3d
                            Calculseul2h.chiffre4.Text = chiffre1g
                        Else
                            Calculseul2h.chiffre3.Text = chiffre1g
                            Calculseul2h.chiffre4.Text = chiffre3d
                        End If
                        Calculseul2h.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            Calculseul2h.chiffre3.Text = chiffre3d
                            Calculseul2h.chiffre4.Text = chiffre1g
                        Else
                            Calculseul2h.chiffre3.Text = chiffre1g
                            Calculseul2h.chiffre4.Text = chiffre3d
                        End If
                        Calculseul2h.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            Calculseul2h.chiffre3.Text = chiffre3d
                            Calculseul2h.chiffre4.Text = chiffre1g
                        Else
                            Calculseul2h.chiffre3.Text = chiffre1g
                            Calculseul2h.chiffre4.Text = chiffre3d
                        End If
                        Calculseul2h.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        Calculseul2h.chiffre5.Text = chiffre4h
                        Calculseul2h.chiffre6.Text = chiffre1b
                        Calculseul2h.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            Calculseul2h.chiffre5.Text = chiffre4h
                            Calculseul2h.chiffre6.Text = chiffre1b
                        Else
                            Calculseul2h.chiffre5.Text = chiffre1b
                            Calculseul2h.chiffre6.Text = chiffre4h
                        End If
                        Calculseul2h.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            Calculseul2h.chiffre5.Text = chiffre4h
                            Calculseul2h.chiffre6.Text = chiffre1b
                        Else
                            Calculseul2h.chiffre5.Text = chiffre1b
                            Calculseul2h.chiffre6.Text = chiffre4h
                        End If
                        Calculseul2h.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            Calculseul2h.chiffre5.Text = chiffre4h
                            Calculseul2h.chiffre6.Text = chiffre1b
                        Else
                            Calculseul2h.chiffre5.Text = chiffre1b
                            Calculseul2h.chiffre6.Text = chiffre4h
                        End If
                        Calculseul2h.signe3.Text = ":"
                    End If
                End If
                ' When no side neighbour was accepted, row two is blanked and its result box is
                ' locked.
                If trd3 = 0 Then
                    Calculseul2h.chiffre3.Text = "/"
                    Calculseul2h.chiffre4.Text = "/"
                    Calculseul2h.resultat2.Text = "/"
                    Calculseul2h.resultat2.Enabled = False
                End If
                ' Row three is blanked whenever trh3 is 0.
                If trh3 = 0 Then
                    Calculseul2h.chiffre5.Text = "/"
                    Calculseul2h.chiffre6.Text = "/"
                    Calculseul2h.resultat3.Text = "/"
                    Calculseul2h.resultat3.Enabled = False
                End If
                ' When both extra rows are missing, the total box is disabled as well.
                If trd3 = 0 And trh3 = 0 Then
                    Calculseul2h.total.Text = "/"
                    Calculseul2h.total.Enabled = False
                End If
                ' The multiple-digit prefixes follow the same per-row flags as in the other two
                ' cases.
                If chiffremultiple = 1 Then
                    Calculseul2h.m1.Text = nombrechiffre & " x"
                    Calculseul2h.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        Calculseul2h.m3.Text = nombrechiffre & " x"
                        Calculseul2h.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        Calculseul2h.m5.Text = nombrechiffre & " x"
                        Calculseul2h.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If


        ' The counter goes up once per successful drop, no matter which case anchored the piece.
        ' The rejected paths leave it unchanged because they exit earlier.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' When no anchor was found in any case, the piece goes back to triangle20_2's position. It
        ' is not disabled, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle20_5.Top = triangle20_2.Top
            triangle20_5.Left = triangle20_2.Left

        End If


    End Sub

End Class
