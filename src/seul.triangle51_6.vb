' Handles the release of the draggable piece triangle51_6: a right-button release swaps it for
' triangle51_1, and any other release tries to snap it beside a piece already placed in Panel1.
' Three placements are tried in order (right of a placed piece, left of one, then below one), and
' each later attempt runs only when the earlier ones did not snap. After a snap, the piece's other
' two edges are matched at exact offsets against other placed pieces, and the colour code read
' after couleur_triangle decides whether each meeting edge is accepted, while chiffrage supplies
' that edge's value. A rejected edge, an exact overlap with a placed even-numbered piece, or no
' snap at all sends the piece back to triangle51_1's position. On success one calculseul form is
' opened and filled with up to three operand pairs for the current operation, and the placed-piece
' counter grows by one.
Partial Public Class seul
    Inherits System.Windows.Forms.Form
    Private Sub triangle51_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle51_6.MouseUpEvent

        ' Showing triangle51_1 in place of triangle51_6 ends the handler. The placement checks below
        ' do not run.
        If e.button = 2 Then  'clic doit
            triangle51_6.Visible = False
            triangle51_1.Visible = True
            ' BringToFront keeps the swapped-in piece above any other control at the same spot, so
            ' it is drawn on top and receives the next clicks there.
            triangle51_1.BringToFront()
            Exit Sub
        End If


        If e.button = 1 Then  'clic gauche
            ' Only a left release clears _mouseDown. A release with any other button that is not
            ' the right one still runs all the placement checks below.
            _mouseDown = False 'relache la souris
        End If
        ' The nine flags record, for attempt 1 (right of a piece), 2 (left of a piece) and 3
        ' (below a piece), whether the main edge snapped (trg) and whether each of the other two
        ' edges found a matching neighbour (trd, trh). They must start at 0 on every release,
        ' because the later attempts, the form filling and the final counter test all read them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        'recherche des positions
        chiffre1g = 1
        ' These fixed values are this piece's own numbers for its g, d and h edges. Each is the
        ' second operand in a calculseul row, paired with the value of whatever edge it meets. For
        ' example, attempt 1 pairs the anchor's chiffre2d with chiffre1g = 1.
        chiffre1d = 4
        chiffre1h = 5

        ' Candidate anchors are controls named triangleA_B, with A from 1 to 61 and B in 1, 3 and
        ' 5. For each name the whole of Panel1.Controls is scanned, and a name that no control has
        ' is simply skipped. The scan does not stop after a snap, so a later anchor that matches
        ' the new position would snap the piece again and overwrite chiffre2d.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                ' For example, a = 12 and b = 3 give the name triangle12_3.
                triangle = "triangle" + a.ToString + "_" + b.ToString
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed pieces can anchor, meaning Enabled = False, the state this
                        ' handler itself gives a snapped piece. The release also counts only when
                        ' triangle51_6's Top is above socle1's Top minus one triangle1_1 height.
                        ' With socle1.Top = 500 and a height of 60, Top must be under 440.
                        If ctrl.Enabled = False And triangle51_6.Top < socle1.Top - triangle1_1.Height Then 'si triangle masqué
                            ' Mid from position 9 drops the eight letters of "triangle", and the
                            ' length 12 takes the whole remainder, so triangle12_3 gives
                            ' coul12_3d. The d suffix selects the anchor's edge that meets this
                            ' piece's g edge.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur is read right after this call, so whatever couleur_triangle
                            ' leaves in couleur for the name in couleur1 decides whether the drop
                            ' is accepted.
                            couleur_triangle()
                            ' Accepts a drop within 10 pixels either way of the spot 30 pixels
                            ' right of the anchor. For example, an anchor at Left 100, Top 200 and
                            ' a drop at Left 137, Top 195 give differences of 7 and -5. Both are
                            ' inside, so the piece snaps to Left 130, Top 200.
                            If triangle51_6.Top - ctrl.Top <= 10 And triangle51_6.Top - ctrl.Top >= -10 And triangle51_6.Left - (ctrl.Left + 30) <= 10 And triangle51_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this edge any code from 1 to 4 is accepted, and any other
                                ' code rejects the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffrage is given the edge name through chiffre, and its d
                                    ' result becomes chiffre2d, the first operand of row 1 in the
                                    ' result form.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset lets the neighbour and overlap
                                    ' checks below compare positions with plain equality instead
                                    ' of a tolerance.
                                    triangle51_6.Top = ctrl.Top
                                    triangle51_6.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed. Because triangle51_6
                                    ' has an even suffix, the overlap scan below would then find
                                    ' the piece itself, which is why that scan excludes it by
                                    ' name.
                                    triangle51_6.Enabled = False
                                    ' Setting trg1 opens the two neighbour checks and the result
                                    ' form, and keeps the left and below attempts from running.
                                    trg1 = 1

                                Else
                                    ' A rejected colour puts the piece back on triangle51_1's
                                    ' position and ends the handler, so no form opens and the
                                    ' counter stays the same.
                                    triangle51_6.Top = triangle51_1.Top
                                    triangle51_6.Left = triangle51_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                Next
            Next
        Next
        ' A placed odd-numbered piece exactly 30 pixels to the right, at the same Top, meets this
        ' piece's d edge. Its g edge value becomes chiffre3g, which is paired with chiffre1d in
        ' row 2.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then 'si triangle masqué
                                ' Same name-to-edge mapping as above, with the g suffix, so
                                ' triangle12_3 gives coul12_3g.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Exact equality only works because the snap has already put
                                ' triangle51_6 on the grid. For example, with the piece at Left
                                ' 130, Top 200, the neighbour must sit at Left 160, Top 200.
                                If triangle51_6.Left + 30 = ctrl2.Left And triangle51_6.Top = ctrl2.Top Then
                                    ' This edge accepts only codes 1 and 4. Any other code undoes
                                    ' the snap and leaves the handler before a form opens.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        ' The g result of chiffrage is copied out right away,
                                        ' because the next chiffrage call may replace it.
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle51_6.Top = triangle51_1.Top
                                        triangle51_6.Left = triangle51_1.Left
                                        ' Enabled must go back to True because the snap disabled
                                        ' the piece. Without this, the returned piece would still
                                        ' look placed to later scans.
                                        triangle51_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If

                    Next

                Next
            Next
        End If

        ' A placed odd-numbered piece whose Top is exactly 53 pixels higher, at the same Left,
        ' meets this piece's h edge. Its b edge value becomes chiffre4b, paired with chiffre1h in
        ' row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then 'si triangle masqué
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                ' For example, triangle51_6 at Left 130, Top 200 matches a piece
                                ' at Left 130, Top 147.
                                If triangle51_6.Top - 53 = ctrl3.Top And triangle51_6.Left = ctrl3.Left Then
                                    ' Only codes 3 and 4 are accepted on this edge. Any other code
                                    ' undoes the snap, re-enables the piece and exits.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle51_6.Top = triangle51_1.Top
                                        triangle51_6.Left = triangle51_1.Left
                                        triangle51_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next

                Next
            Next
        End If

        ' This scan runs whether or not the piece snapped. Any placed piece with suffix 2, 4 or 6
        ' lying exactly where triangle51_6 now sits makes the drop invalid.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because the snapped triangle51_6 is itself
                            ' disabled, has suffix 6 and always matches its own position.
                            If triangle51_6.Top = ctrl4.Top And triangle51_6.Left = ctrl4.Left And ctrl4.Name <> "triangle51_6" Then
                                ' Every rejection here fully undoes the placement before the form
                                ' step, so an occupied spot never opens a form or raises the
                                ' counter.
                                triangle51_6.Enabled = True
                                triangle51_6.Top = triangle51_1.Top
                                triangle51_6.Left = triangle51_1.Left
                                triangle51_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' Triangle disposés- triangle 6 sur les triangles déjà disposés.


        If trg1 = 1 Then
            ' At most one calculseul form is created per release, since the left and below
            ' attempts run only while trg1 is still 0.
            Dim seulfin As New calculseul
            seulfin.Show()
            ' Timer2 is started and valide is set to "1" whenever a result form opens. This
            ' handler sets both but never reads them.
            Timer2.Enabled = True
            Me.valide.Text = "1"
            ' Operation codes map to rows as 1 = "+", 2 = "-", 3 = "x" and 4 = ":". Any other
            ' value leaves row 1's operands and sign unset.
            If operation = 1 Then
                ' For addition the order is fixed, with the anchor's value first and this piece's
                ' value second.
                seulfin.chiffre1.Text = chiffre2d
                seulfin.chiffre2.Text = chiffre1g
                seulfin.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' Subtraction puts the larger value first so the difference is not negative.
                    ' With chiffre2d = 3 and chiffre1g = 1 the row reads 3 - 1. Equal values take
                    ' the Else branch, which gives the same row.
                    If chiffre2d > chiffre1g Then
                        seulfin.chiffre1.Text = chiffre2d
                        seulfin.chiffre2.Text = chiffre1g
                    Else
                        seulfin.chiffre1.Text = chiffre1g
                        seulfin.chiffre2.Text = chiffre2d
                    End If
                    seulfin.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Randomize reseeds from the system timer. Because Rnd returns a value
                        ' from 0 up to but not including 1, Int(2 * Rnd() + 1) is 1 or 2. For
                        ' example, Rnd = 0.7 gives Int(2.4) = 2, which puts chiffre1g first. The
                        ' product is the same either way; only the shown order changes.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            seulfin.chiffre1.Text = chiffre2d
                            seulfin.chiffre2.Text = chiffre1g

                        Else
                            seulfin.chiffre1.Text = chiffre1g
                            seulfin.chiffre2.Text = chiffre2d
                        End If
                        seulfin.signe1.Text = "x"

                    Else
                        If operation = 4 Then
                            ' Division also puts the larger value first, so for positive values
                            ' the quotient is at least 1.
                            If chiffre2d > chiffre1g Then
                                seulfin.chiffre1.Text = chiffre2d
                                seulfin.chiffre2.Text = chiffre1g
                            Else
                                seulfin.chiffre1.Text = chiffre1g
                                seulfin.chiffre2.Text = chiffre2d
                            End If
                            seulfin.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' Row 2 is filled only when the right neighbour matched. It pairs chiffre3g with this
            ' piece's chiffre1d, using the same ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    seulfin.chiffre3.Text = chiffre3g
                    seulfin.chiffre4.Text = chiffre1d
                    seulfin.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            seulfin.chiffre3.Text = chiffre3g
                            seulfin.chiffre4.Text = chiffre1d
                        Else
                            seulfin.chiffre3.Text = chiffre1d
                            seulfin.chiffre4.Text = chiffre3g

                        End If
                        seulfin.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            ' Each multiplication row draws its own random order, so the rows of
                            ' one form can show different orders.
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                seulfin.chiffre3.Text = chiffre3g
                                seulfin.chiffre4.Text = chiffre1d

                            Else
                                seulfin.chiffre3.Text = chiffre1d
                                seulfin.chiffre4.Text = chiffre3g
                            End If
                            seulfin.signe2.Text = "x"

                        Else
                            If operation = 4 Then
                                If chiffre3g > chiffre1d Then
                                    seulfin.chiffre3.Text = chiffre3g
                                    seulfin.chiffre4.Text = chiffre1d
                                Else
                                    seulfin.chiffre3.Text = chiffre1d
                                    seulfin.chiffre4.Text = chiffre3g
                                End If
                                seulfin.signe2.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If

            ' Row 3 is filled only when the piece above matched, and pairs chiffre4b with
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    seulfin.chiffre5.Text = chiffre4b
                    seulfin.chiffre6.Text = chiffre1h
                    seulfin.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            seulfin.chiffre5.Text = chiffre4b
                            seulfin.chiffre6.Text = chiffre1h
                        Else
                            seulfin.chiffre5.Text = chiffre1h
                            seulfin.chiffre6.Text = chiffre4b
                        End If
                        seulfin.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                seulfin.chiffre5.Text = chiffre4b
                                seulfin.chiffre6.Text = chiffre1h

                            Else
                                seulfin.chiffre5.Text = chiffre1h
                                seulfin.chiffre6.Text = chiffre4b
                            End If
                            seulfin.signe3.Text = "x"

                        Else
                            If operation = 4 Then
                                If chiffre4b > chiffre1h Then
                                    seulfin.chiffre5.Text = chiffre4b
                                    seulfin.chiffre6.Text = chiffre1h
                                Else
                                    seulfin.chiffre5.Text = chiffre1h
                                    seulfin.chiffre6.Text = chiffre4b
                                End If
                                seulfin.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If

            ' A row with no matching neighbour gets "/" in both operands and in its answer box,
            ' and that box is disabled so it cannot be filled.
            If trd1 = 0 Then
                seulfin.chiffre3.Text = "/"
                seulfin.chiffre4.Text = "/"
                seulfin.resultat2.Text = "/"
                seulfin.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                seulfin.chiffre5.Text = "/"
                seulfin.chiffre6.Text = "/"
                seulfin.resultat3.Text = "/"
                seulfin.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are absent, so a form with row 1 alone
            ' shows "/" there.
            If trd1 = 0 And trh1 = 0 Then
                seulfin.total.Text = "/"
                seulfin.total.Enabled = False
            End If
            ' With chiffremultiple = 1, each operand label of a filled row gets nombrechiffre
            ' followed by " x". Labels of absent rows are left as the form created them.
            If chiffremultiple = 1 Then
                seulfin.m1.Text = nombrechiffre & " x"
                seulfin.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    seulfin.m3.Text = nombrechiffre & " x"
                    seulfin.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    seulfin.m5.Text = nombrechiffre & " x"
                    seulfin.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If


        ' Attempt 2 runs only when nothing snapped to the right of a piece. It now tries the spot
        ' 30 pixels to the left of a placed piece.
        If trg1 = 0 Then


            'TRIANGLE GAUCHE

            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle51_6.Top < socle1.Top - triangle1_1.Height Then 'si triangle masqué

                                ' The anchor's g edge meets this piece's d edge here, so its value
                                ' becomes chiffre2g, paired with chiffre1d.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' For example, an anchor at Left 300, Top 200 and a drop at Left
                                ' 265, Top 208 give differences of -5 and 8. The piece snaps to
                                ' Left 270, Top 200.
                                If triangle51_6.Top - ctrl.Top <= 10 And triangle51_6.Top - ctrl.Top >= -10 And triangle51_6.Left - (ctrl.Left - 30) <= 10 And triangle51_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Codes 1 and 4 are accepted; any other code sends the piece
                                    ' back to triangle51_1's position and exits.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle51_6.Top = ctrl.Top
                                        triangle51_6.Left = ctrl.Left - 30
                                        triangle51_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt, and this handler
                                        ' never reads it back.
                                        gauche = 1

                                    Else
                                        triangle51_6.Top = triangle51_1.Top
                                        triangle51_6.Left = triangle51_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' A placed odd-numbered piece exactly 30 pixels further left, at the same Top, meets
            ' this piece's g edge. Its d value becomes chiffre3d, paired with chiffre1g.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then 'si triangle masqué
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle51_6.Left - 30 = ctrl2.Left And triangle51_6.Top = ctrl2.Top Then
                                        ' On this edge any code from 1 to 4 is accepted.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle51_6.Top = triangle51_1.Top
                                            triangle51_6.Left = triangle51_1.Left
                                            ' Re-enabling reverses the disable done by the snap,
                                            ' as in attempt 1.
                                            triangle51_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next

                    Next
                Next
            End If
            ' Same check for a piece 53 pixels above as in attempt 1, writing the same chiffre4b
            ' but setting trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then 'si triangle masqué
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle51_6.Top - 53 = ctrl3.Top And triangle51_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle51_6.Top = triangle51_1.Top
                                            triangle51_6.Left = triangle51_1.Left
                                            triangle51_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next

                    Next
                Next
            End If

            ' Same overlap rule as in attempt 1, checked against the position chosen by this
            ' attempt.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle51_6.Top = ctrl4.Top And triangle51_6.Left = ctrl4.Left And ctrl4.Name <> "triangle51_6" Then
                                    triangle51_6.Enabled = True
                                    triangle51_6.Top = triangle51_1.Top
                                    triangle51_6.Left = triangle51_1.Left
                                    triangle51_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' calcul2
            If trg2 = 1 Then
                ' Row 1 pairs the anchor's chiffre2g with chiffre1d, using the same per-operation
                ' ordering as the first form.
                Dim seulfin2 As New calculseul
                seulfin2.Show()
                Timer2.Enabled = True
                Me.valide.Text = "1"
                If operation = 1 Then
                    seulfin2.chiffre1.Text = chiffre2g
                    seulfin2.chiffre2.Text = chiffre1d
                    seulfin2.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            seulfin2.chiffre1.Text = chiffre2g
                            seulfin2.chiffre2.Text = chiffre1d
                        Else
                            seulfin2.chiffre1.Text = chiffre1d
                            seulfin2.chiffre2.Text = chiffre2g
                        End If
                        seulfin2.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                seulfin2.chiffre1.Text = chiffre2g
                                seulfin2.chiffre2.Text = chiffre1d

                            Else
                                seulfin2.chiffre1.Text = chiffre1d
                                seulfin2.chiffre2.Text = chiffre2g
                            End If
                            seulfin2.signe1.Text = "x"

                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    seulfin2.chiffre1.Text = chiffre2g
                                    seulfin2.chiffre2.Text = chiffre1d
                                Else
                                    seulfin2.chiffre1.Text = chiffre1d
                                    seulfin2.chiffre2.Text = chiffre2g
                                End If
                                seulfin2.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row 2 pairs the left neighbour's chiffre3d with this piece's chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        seulfin2.chiffre3.Text = chiffre3d
                        seulfin2.chiffre4.Text = chiffre1g
                        seulfin2.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                seulfin2.chiffre3.Text = chiffre3d
                                seulfin2.chiffre4.Text = chiffre1g
                            Else
                                seulfin2.chiffre3.Text = chiffre1g
                                seulfin2.chiffre4.Text = chiffre3d
                            End If
                            seulfin2.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    seulfin2.chiffre3.Text = chiffre3d
                                    seulfin2.chiffre4.Text = chiffre1g
                                Else
                                    seulfin2.chiffre3.Text = chiffre1g
                                    seulfin2.chiffre4.Text = chiffre3d
                                End If
                                seulfin2.signe2.Text = "x"

                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        seulfin2.chiffre3.Text = chiffre3d
                                        seulfin2.chiffre4.Text = chiffre1g
                                    Else
                                        seulfin2.chiffre3.Text = chiffre1g
                                        seulfin2.chiffre4.Text = chiffre3d
                                    End If
                                    seulfin2.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Row 3 pairs chiffre4b from the piece above with chiffre1h, as in the first form.
                If trh2 = 1 Then
                    If operation = 1 Then
                        seulfin2.chiffre5.Text = chiffre4b
                        seulfin2.chiffre6.Text = chiffre1h
                        seulfin2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                seulfin2.chiffre5.Text = chiffre4b
                                seulfin2.chiffre6.Text = chiffre1h
                            Else
                                seulfin2.chiffre5.Text = chiffre1h
                                seulfin2.chiffre6.Text = chiffre4b
                            End If
                            seulfin2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    seulfin2.chiffre5.Text = chiffre4b
                                    seulfin2.chiffre6.Text = chiffre1h

                                Else
                                    seulfin2.chiffre5.Text = chiffre1h
                                    seulfin2.chiffre6.Text = chiffre4b
                                End If
                                seulfin2.signe3.Text = "x"

                            Else
                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        seulfin2.chiffre5.Text = chiffre4b
                                        seulfin2.chiffre6.Text = chiffre1h
                                    Else
                                        seulfin2.chiffre5.Text = chiffre1h
                                        seulfin2.chiffre6.Text = chiffre4b
                                    End If
                                    seulfin2.signe3.Text = ":"
                                End If
                            End If
                        End If

                    End If


                End If
                ' Blanking of missing rows and of total follows the same rules as the first form,
                ' using the attempt-2 flags.
                If trd2 = 0 Then
                    seulfin2.chiffre3.Text = "/"
                    seulfin2.chiffre4.Text = "/"
                    seulfin2.resultat2.Text = "/"
                    seulfin2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    seulfin2.chiffre5.Text = "/"
                    seulfin2.chiffre6.Text = "/"
                    seulfin2.resultat3.Text = "/"
                    seulfin2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    seulfin2.total.Text = "/"
                    seulfin2.total.Enabled = False
                End If
                ' As before, the " x" labels are written only for rows that were filled.
                If chiffremultiple = 1 Then
                    seulfin2.m1.Text = nombrechiffre & " x"
                    seulfin2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        seulfin2.m3.Text = nombrechiffre & " x"
                        seulfin2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        seulfin2.m5.Text = nombrechiffre & " x"
                        seulfin2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If  'fin du if trg1

        ' Attempt 3 runs only when neither horizontal attempt snapped, and tries the spot directly
        ' below a placed piece.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle51_6.Top < socle1.Top - triangle1_1.Height Then 'si triangle masqué
                                ' Here the anchor's b edge meets this piece's h edge, so its value
                                ' becomes chiffre2b, paired with chiffre1h.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The target is 53 pixels below the anchor, with a 10-pixel
                                ' tolerance on each axis. For example, an anchor at Left 130, Top
                                ' 200 and a drop at Left 134, Top 250 give 250 - 200 - 53 = -3 and
                                ' 4, so the piece snaps to Left 130, Top 253.
                                If triangle51_6.Top - ctrl.Top - 53 <= 10 And triangle51_6.Top - ctrl.Top - 53 >= -10 And triangle51_6.Left - ctrl.Left <= 10 And triangle51_6.Left - ctrl.Left >= -10 Then
                                    ' Only codes 3 and 4 are accepted on this edge.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle51_6.Top = ctrl.Top + 53
                                        triangle51_6.Left = ctrl.Left
                                        triangle51_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle51_6.Top = triangle51_1.Top
                                        triangle51_6.Left = triangle51_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' A placed odd-numbered piece exactly 30 pixels to the left meets this piece's g edge.
            ' Its d value becomes chiffre3d, paired with chiffre1g.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then 'si triangle masqué
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle51_6.Left - 30 = ctrl2.Left And triangle51_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle51_6.Top = triangle51_1.Top
                                            triangle51_6.Left = triangle51_1.Left
                                            triangle51_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If

                        Next

                    Next
                Next
            End If
            ' In this attempt the third edge is the right neighbour, not a piece above. A placed
            ' piece 30 pixels to the right gives chiffre4g, paired with chiffre1d, and sets trh3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then 'si triangle masqué
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle51_6.Left + 30 = ctrl3.Left And triangle51_6.Top = ctrl3.Top Then

                                        ' Codes 1 and 4 are accepted. Any other code undoes the
                                        ' snap, re-enables the piece and exits.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle51_6.Top = triangle51_1.Top
                                            triangle51_6.Left = triangle51_1.Left
                                            triangle51_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' Same overlap rule again, applied to the position below the anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle51_6.Top = ctrl4.Top And triangle51_6.Left = ctrl4.Left And ctrl4.Name <> "triangle51_6" Then
                                    triangle51_6.Enabled = True
                                    triangle51_6.Top = triangle51_1.Top
                                    triangle51_6.Left = triangle51_1.Left
                                    triangle51_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the anchor's chiffre2b with chiffre1h.
            If trg3 = 1 Then
                Dim seulfin3 As New calculseul
                seulfin3.Show()
                Timer2.Enabled = True
                Me.valide.Text = "1"
                If operation = 1 Then
                    seulfin3.chiffre1.Text = chiffre2b
                    seulfin3.chiffre2.Text = chiffre1h
                    seulfin3.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            seulfin3.chiffre1.Text = chiffre2b
                            seulfin3.chiffre2.Text = chiffre1h
                        Else
                            seulfin3.chiffre1.Text = chiffre1h
                            seulfin3.chiffre2.Text = chiffre2b
                        End If
                        seulfin3.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                seulfin3.chiffre1.Text = chiffre2b
                                seulfin3.chiffre2.Text = chiffre1h

                            Else
                                seulfin3.chiffre1.Text = chiffre1h
                                seulfin3.chiffre2.Text = chiffre2b
                            End If
                            seulfin3.signe1.Text = "x"

                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    seulfin3.chiffre1.Text = chiffre2b
                                    seulfin3.chiffre2.Text = chiffre1h
                                Else
                                    seulfin3.chiffre1.Text = chiffre1h
                                    seulfin3.chiffre2.Text = chiffre2b
                                End If
                                seulfin3.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                ' Row 2 pairs the left neighbour's chiffre3d with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        seulfin3.chiffre3.Text = chiffre3d
                        seulfin3.chiffre4.Text = chiffre1g
                        seulfin3.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                seulfin3.chiffre3.Text = chiffre3d
                                seulfin3.chiffre4.Text = chiffre1g
                            Else
                                seulfin3.chiffre3.Text = chiffre1g
                                seulfin3.chiffre4.Text = chiffre3d
                            End If
                            seulfin3.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    seulfin3.chiffre3.Text = chiffre3d
                                    seulfin3.chiffre4.Text = chiffre1g
                                Else
                                    seulfin3.chiffre3.Text = chiffre1g
                                    seulfin3.chiffre4.Text = chiffre3d
                                End If
                                seulfin3.signe2.Text = "x"

                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        seulfin3.chiffre3.Text = chiffre3d
                                        seulfin3.chiffre4.Text = chiffre1g
                                    Else
                                        seulfin3.chiffre3.Text = chiffre1g
                                        seulfin3.chiffre4.Text = chiffre3d
                                    End If
                                    seulfin3.signe2.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Row 3 pairs the right neighbour's chiffre4g with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        seulfin3.chiffre5.Text = chiffre4g
                        seulfin3.chiffre6.Text = chiffre1d
                        seulfin3.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                seulfin3.chiffre5.Text = chiffre4g
                                seulfin3.chiffre6.Text = chiffre1d
                            Else
                                seulfin3.chiffre5.Text = chiffre1d
                                seulfin3.chiffre6.Text = chiffre4g
                            End If
                            seulfin3.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    seulfin3.chiffre5.Text = chiffre4g
                                    seulfin3.chiffre6.Text = chiffre1d

                                Else
                                    seulfin3.chiffre5.Text = chiffre1d
                                    seulfin3.chiffre6.Text = chiffre4g
                                End If
                                seulfin3.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        seulfin3.chiffre5.Text = chiffre4g
                                        seulfin3.chiffre6.Text = chiffre1d
                                    Else
                                        seulfin3.chiffre5.Text = chiffre1d
                                        seulfin3.chiffre6.Text = chiffre4g
                                    End If
                                    seulfin3.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Rows and total are blanked by the same rules as the other forms, using the
                ' attempt-3 flags.
                If trd3 = 0 Then
                    seulfin3.chiffre3.Text = "/"
                    seulfin3.chiffre4.Text = "/"
                    seulfin3.resultat2.Text = "/"
                    seulfin3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    seulfin3.chiffre5.Text = "/"
                    seulfin3.chiffre6.Text = "/"
                    seulfin3.resultat3.Text = "/"
                    seulfin3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    seulfin3.total.Text = "/"
                    seulfin3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    seulfin3.m1.Text = nombrechiffre & " x"
                    seulfin3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        seulfin3.m3.Text = nombrechiffre & " x"
                        seulfin3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        seulfin3.m5.Text = nombrechiffre & " x"
                        seulfin3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No attempt snapped, so the piece is returned to triangle51_1's position. Enabled is not
        ' changed, because this handler never disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle51_6.Top = triangle51_1.Top
            triangle51_6.Left = triangle51_1.Left
        End If
        ' This line is reached only if no check above exited, so a snap that a later edge or
        ' overlap check rejected is never counted. compteur displays the running total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If



    End Sub
End Class
