' Handles the release of the draggable triangle piece triangle25_5 on Panel1. A right click swaps
' it for triangle25_6. Any other release tries to snap it against a piece already placed, checks
' its other edges against placed neighbours, and opens a calculseul window filled with the
' matching arithmetic rows. Placement is tried in a fixed order: right of an anchor, then left of
' one, then above one, and the trg1, trg2 and trg3 flags keep a later attempt from running once an
' earlier one snapped. Neighbours are found by rebuilding control names "triangleN_M" and scanning
' Panel1.Controls, and edge colours and numbers pass through shared fields around calls to
' couleur_triangle and chiffrage. Any mismatch or overlap sends the piece back to triangle25_2's
' position and ends the handler, while a successful placement adds one to compteurtriangle.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Everything this handler reads or writes besides the controls lives in form-level fields
    ''' (trg1 to trh3, couleur1, couleur, chiffre, chiffred, chiffreg, chiffreh, operation,
    ''' compteurtriangle), so the order of assignments and calls below is what carries data between
    ''' steps.
    ''' </summary>
    Private Sub triangle25_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle25_5.MouseUpEvent
        ' Right button hides this piece and shows triangle25_6 on top instead; the rest of the
        ' handler does not run afterwards.
        If (e.button = 2) Then

            triangle25_5.Visible = False
            triangle25_6.Visible = True
            triangle25_6.BringToFront()
            Exit Sub
        End If

        ' Only a left-button release clears _mouseDown; a release with any other non-right button
        ' still runs all the placement logic below with the flag left as it was.
        If e.button = 1 Then _mouseDown = False
        ' The nine placement flags are shared fields, so they are cleared on every release;
        ' otherwise a flag left at 1 by an earlier drop would let the neighbour checks and window
        ' building below run for a piece that never snapped. Suffix 1 belongs to the
        ' right-of-anchor attempt, 2 to the left attempt and 3 to the above attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This piece's own three values, reset on every release; in the rows built further down
        ' each is paired with the neighbour value that touches the matching edge, for example
        ' chiffre1g against the anchor's chiffre2d after a right-of-anchor snap.
        chiffre1g = 4
        chiffre1d = 9
        chiffre1b = 9
        ' Anchor search: every name triangleA_B with A from 1 to 61 and B in 2, 4, 6 is built and
        ' compared against every control on Panel1, so each release makes 183 full scans of the
        ' panel; a name with no such control simply matches nothing.
        For a = 1 To 61
            For b = 2 To 6 Step 2


                ' For a = 25 and b = 4 this gives "triangle25_4".
                triangle = "triangle" + CStr(a) + "_" + CStr(b)

                ' The scan does not stop after a snap, so for any later anchor the window test is
                ' made against the piece's new, snapped position.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' A placed piece is recognised by Enabled = False, the same mark this
                        ' handler puts on triangle25_5 when it snaps; only pieces whose top lies
                        ' above socle1.Top minus one piece height count as anchors here.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                            ' Mid from position 9 skips the eight letters of "triangle" and keeps
                            ' the suffix, so "triangle25_4" yields "coul25_4d"; the length 12 just
                            ' takes the rest of the short name.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"

                            ' couleur1 is prepared before this call and couleur is tested right
                            ' after it, so the three steps must stay in this order.
                            couleur_triangle()

                            ' Snap window: the top must be within 10 px of the anchor's top and
                            ' the left within 10 px of a spot 30 px right of the anchor. Example:
                            ' anchor at Left 100, Top 200, piece dropped at Left 125, Top 206
                            ' gives 125 - 130 = -5 and 206 - 200 = 6, both inside, so it snaps to
                            ' Left 130, Top 200.
                            If triangle25_5.Top - ctrl.Top <= 10 And triangle25_5.Top - ctrl.Top >= -10 And triangle25_5.Left - (ctrl.Left + 30) <= 10 And triangle25_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's d edge accepts this piece only when couleur is 3 or
                                ' 4; any other value rejects the drop.
                                If couleur = 3 Or couleur = 4 Then

                                    ' Built the same way as couleur1; chiffre must be set before
                                    ' chiffrage runs, and the number is read from chiffred just
                                    ' after it.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"

                                    chiffrage()
                                    ' chiffre2d becomes the first operand pair's neighbour value
                                    ' in row 1 of the window.
                                    chiffre2d = chiffred

                                    ' Snapping aligns the piece exactly because the neighbour
                                    ' checks below use exact equality; disabling it marks it as
                                    ' placed by the same Enabled test used on other pieces.
                                    triangle25_5.Top = ctrl.Top
                                    triangle25_5.Left = ctrl.Left + 30
                                    triangle25_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch returns the piece to triangle25_2's
                                    ' position and ends the handler before any window is opened or
                                    ' the counter changes.
                                    triangle25_5.Top = triangle25_2.Top
                                    triangle25_5.Left = triangle25_2.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next
            Next
        Next
        ' Second check, run only after a right-of-anchor snap: a placed piece exactly 30 px to the
        ' right of the new position, at the same top, shares the piece's other side edge and must
        ' show colour 1 or 4 on its g edge. Unlike the anchor search, no socle1 limit and no
        ' tolerance apply.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2


                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                    ' The same 183-name scan as the anchor search; any disabled even-suffixed
                    ' control is a candidate.
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"

                                couleur_triangle()

                                ' Example: after snapping to Left 130, Top 200, a placed piece at
                                ' Left 160, Top 200 is the right neighbour.
                                If triangle25_5.Left + 30 = ctrl2.Left And triangle25_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"

                                        chiffrage()
                                        ' chiffre3g fills row 2 of the window, against chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' The piece was already snapped and disabled, so it is
                                        ' both moved home and re-enabled to undo the placement;
                                        ' exiting here also skips the window and the counter.
                                        triangle25_5.Top = triangle25_2.Top
                                        triangle25_5.Left = triangle25_2.Left
                                        triangle25_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Third check after a right-of-anchor snap: a placed piece exactly 53 px below the new
        ' position, with the same left, shares the lower edge and must show colour 2 or 4 on its h
        ' edge.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"

                                couleur_triangle()
                                ' Example: snapped at Left 130, Top 200, a placed piece at Left
                                ' 130, Top 253 qualifies.
                                If triangle25_5.Top + 53 = ctrl3.Top And triangle25_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"

                                        chiffrage()
                                        ' chiffre4h fills row 3 of the window, against chiffre1b.
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else
                                        triangle25_5.Top = triangle25_2.Top
                                        triangle25_5.Left = triangle25_2.Left
                                        triangle25_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard, run whether or not a snap happened: if any placed piece with odd suffix
        ' 1, 3 or 5 sits at exactly the same position, the drop is refused.
        For h = 1 To 61
            For i = 1 To 5 Step 2


                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test keeps triangle25_5 from matching itself, since it is
                            ' disabled once snapped and always shares its own position.
                            If triangle25_5.Top = ctrl4.Top And triangle25_5.Left = ctrl4.Left And ctrl4.Name <> "triangle25_5" Then
                                ' The piece is re-enabled and sent home; as with the colour
                                ' rejections, this exit happens before any window is opened or the
                                ' counter changes.
                                triangle25_5.Enabled = True
                                triangle25_5.Top = triangle25_2.Top
                                triangle25_5.Left = triangle25_2.Left
                                triangle25_5.Enabled = True

                                Exit Sub
                            End If
                        End If

                    End If
                Next
            Next
        Next


        ' Exercise window for the right-of-anchor placement: a new calculseul is created and shown
        ' on each successful drop, and its labels are filled while it is already visible.
        If (trg1 = 1) Then

            Dim compteurtriangle_10 As New calculseul
            compteurtriangle_10.Show()

            ' operation selects the sign; for "+" the anchor's value is always shown first.
            If (operation = 1) Then
                compteurtriangle_10.chiffre1.Text = chiffre2d
                compteurtriangle_10.chiffre2.Text = chiffre1g
                compteurtriangle_10.signe1.Text = "+"

            ElseIf (operation = 2) Then
                ' For "-" the larger value goes first so the difference is not negative; with
                ' chiffre2d = 3 and chiffre1g = 4 the row reads 4 - 3.
                If chiffre2d > chiffre1g Then
                    compteurtriangle_10.chiffre1.Text = chiffre2d
                    compteurtriangle_10.chiffre2.Text = chiffre1g
                Else
                    compteurtriangle_10.chiffre1.Text = chiffre1g
                    compteurtriangle_10.chiffre2.Text = chiffre2d
                End If
                compteurtriangle_10.signe1.Text = "-"
            ElseIf (operation = 3) Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with about equal
                ' odds and the factor order for "x" is random; Randomize reseeds from the system
                ' timer on each call.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    compteurtriangle_10.chiffre1.Text = chiffre2d
                    compteurtriangle_10.chiffre2.Text = chiffre1g
                Else
                    compteurtriangle_10.chiffre1.Text = chiffre1g
                    compteurtriangle_10.chiffre2.Text = chiffre2d
                End If
                compteurtriangle_10.signe1.Text = "x"
            ElseIf (operation = 4) Then
                ' Division also puts the larger value first, with ":" as the sign.
                If chiffre2d > chiffre1g Then
                    compteurtriangle_10.chiffre1.Text = chiffre2d
                    compteurtriangle_10.chiffre2.Text = chiffre1g
                Else
                    compteurtriangle_10.chiffre1.Text = chiffre1g
                    compteurtriangle_10.chiffre2.Text = chiffre2d
                End If
                compteurtriangle_10.signe1.Text = ":"

            End If



            ' Row 2 is filled only when a right neighbour matched, pairing chiffre3g with
            ' chiffre1d under the same per-operation ordering as row 1.
            If trd1 = 1 Then
                If (operation = 1) Then
                    compteurtriangle_10.chiffre3.Text = chiffre3g
                    compteurtriangle_10.chiffre4.Text = chiffre1d
                    compteurtriangle_10.signe2.Text = "+"

                ElseIf (operation = 2) Then
                    If chiffre3g > chiffre1d Then
                        compteurtriangle_10.chiffre3.Text = chiffre3g
                        compteurtriangle_10.chiffre4.Text = chiffre1d
                    Else
                        compteurtriangle_10.chiffre3.Text = chiffre1d
                        compteurtriangle_10.chiffre4.Text = chiffre3g
                    End If
                    compteurtriangle_10.signe2.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        compteurtriangle_10.chiffre3.Text = chiffre3g
                        compteurtriangle_10.chiffre4.Text = chiffre1d
                    Else
                        compteurtriangle_10.chiffre3.Text = chiffre1d
                        compteurtriangle_10.chiffre4.Text = chiffre3g
                    End If
                    compteurtriangle_10.signe2.Text = "x"
                ElseIf (operation = 4) Then
                    If chiffre3g > chiffre1d Then
                        compteurtriangle_10.chiffre3.Text = chiffre3g
                        compteurtriangle_10.chiffre4.Text = chiffre1d
                    Else
                        compteurtriangle_10.chiffre3.Text = chiffre1d
                        compteurtriangle_10.chiffre4.Text = chiffre3g
                    End If
                    compteurtriangle_10.signe2.Text = ":"

                End If
            End If


            ' Row 3 is filled only when a lower neighbour matched, pairing chiffre4h with
            ' chiffre1b.
            If trh1 = 1 Then
                If (operation = 1) Then
                    compteurtriangle_10.chiffre5.Text = chiffre4h
                    compteurtriangle_10.chiffre6.Text = chiffre1b
                    compteurtriangle_10.signe3.Text = "+"

                ElseIf (operation = 2) Then

                    If chiffre4h > chiffre1b Then
                        compteurtriangle_10.chiffre5.Text = chiffre4h
                        compteurtriangle_10.chiffre6.Text = chiffre1b
                    Else
                        compteurtriangle_10.chiffre5.Text = chiffre1b
                        compteurtriangle_10.chiffre6.Text = chiffre4h
                    End If
                    compteurtriangle_10.signe3.Text = "-"

                ElseIf (operation = 3) Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        compteurtriangle_10.chiffre5.Text = chiffre4h
                        compteurtriangle_10.chiffre6.Text = chiffre1b
                    Else
                        compteurtriangle_10.chiffre5.Text = chiffre1b
                        compteurtriangle_10.chiffre6.Text = chiffre4h
                    End If
                    compteurtriangle_10.signe3.Text = "x"

                ElseIf (operation = 4) Then

                    If chiffre4h > chiffre1b Then
                        compteurtriangle_10.chiffre5.Text = chiffre4h
                        compteurtriangle_10.chiffre6.Text = chiffre1b
                    Else
                        compteurtriangle_10.chiffre5.Text = chiffre1b
                        compteurtriangle_10.chiffre6.Text = chiffre4h
                    End If
                    compteurtriangle_10.signe3.Text = ":"

                End If
            End If

            ' A row without a neighbour shows "/" in both operands and in its result box, which is
            ' disabled so only the rows built above can be answered.
            If trd1 = 0 Then
                compteurtriangle_10.chiffre3.Text = "/"
                compteurtriangle_10.chiffre4.Text = "/"
                compteurtriangle_10.resultat2.Text = "/"
                compteurtriangle_10.resultat2.Enabled = False

            End If

            ' Same treatment for a missing row 3.
            If trh1 = 0 Then
                compteurtriangle_10.chiffre5.Text = "/"
                compteurtriangle_10.chiffre6.Text = "/"
                compteurtriangle_10.resultat3.Text = "/"
                compteurtriangle_10.resultat3.Enabled = False
            End If

            ' With only row 1 present, the total box is marked "/" and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                compteurtriangle_10.total.Text = "/"
                compteurtriangle_10.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each present row's operand labels get nombrechiffre
            ' followed by " x" as a prefix; m1 and m2 are always set, m3 to m6 only for rows that
            ' exist.
            If chiffremultiple = 1 Then
                compteurtriangle_10.m1.Text = nombrechiffre & " x"
                compteurtriangle_10.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    compteurtriangle_10.m3.Text = nombrechiffre & " x"
                    compteurtriangle_10.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    compteurtriangle_10.m5.Text = nombrechiffre & " x"
                    compteurtriangle_10.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Second placement attempt, tried only if the right-of-anchor one did not snap: the piece
        ' goes 30 px to the left of an anchor, and the anchor's g edge is tested instead of d.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2


                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                                ' For "triangle25_4" this builds "coul25_4g".
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"

                                couleur_triangle()

                                ' Mirror of the first window. Example: anchor at Left 100, Top
                                ' 200, piece dropped at Left 64, Top 195 gives 64 - 70 = -6 and
                                ' -5, so it snaps to Left 70, Top 200.
                                If triangle25_5.Top - ctrl.Top <= 10 And triangle25_5.Top - ctrl.Top >= -10 And triangle25_5.Left - (ctrl.Left - 30) <= 10 And triangle25_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"

                                        chiffrage()
                                        ' chiffre2g is row 1's neighbour value for this placement,
                                        ' paired with chiffre1d.
                                        chiffre2g = chiffreg


                                        triangle25_5.Top = ctrl.Top
                                        triangle25_5.Left = ctrl.Left - 30
                                        triangle25_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this left-placement branch,
                                        ' and this handler never clears it.
                                        gauche = 1
                                    Else
                                        triangle25_5.Top = triangle25_2.Top
                                        triangle25_5.Left = triangle25_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next


            ' Side-neighbour check for the left placement: a placed piece exactly 30 px further
            ' left must show colour 3 or 4 on its d edge.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2


                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"

                                    couleur_triangle()

                                    If triangle25_5.Left - 30 = ctrl2.Left And triangle25_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"


                                            chiffrage()
                                            ' chiffre3d fills row 2, against chiffre1g.
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            ' Undoes the snap and leaves, so neither the window
                                            ' nor the counter is touched.
                                            triangle25_5.Top = triangle25_2.Top
                                            triangle25_5.Left = triangle25_2.Left
                                            triangle25_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Lower-neighbour check for the left placement, with the same geometry as after a
            ' right snap: exactly 53 px below, h colour 2 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"

                                    couleur_triangle()
                                    If triangle25_5.Top + 53 = ctrl3.Top And triangle25_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"

                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1
                                        Else
                                            triangle25_5.Top = triangle25_2.Top
                                            triangle25_5.Left = triangle25_2.Left
                                            triangle25_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap guard as before, applied to the position reached by the left attempt.
            For h = 1 To 61
                For i = 1 To 5 Step 2


                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle25_5.Top = ctrl4.Top And triangle25_5.Left = ctrl4.Left And ctrl4.Name <> "triangle25_5" Then
                                    triangle25_5.Enabled = True
                                    triangle25_5.Top = triangle25_2.Top
                                    triangle25_5.Left = triangle25_2.Left
                                    triangle25_5.Enabled = True

                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next

            ' Same window construction as for the right placement, with the pairs
            ' chiffre2g/chiffre1d, chiffre3d/chiffre1g and chiffre4h/chiffre1b.
            If trg2 = 1 Then

                Dim compteurtriangle_11 As New calculseul
                compteurtriangle_11.Show()

                If (operation = 1) Then
                    compteurtriangle_11.chiffre1.Text = chiffre2g
                    compteurtriangle_11.chiffre2.Text = chiffre1d
                    compteurtriangle_11.signe1.Text = "+"

                ElseIf (operation = 2) Then
                    If chiffre2g > chiffre1d Then
                        compteurtriangle_11.chiffre1.Text = chiffre2g
                        compteurtriangle_11.chiffre2.Text = chiffre1d
                    Else
                        compteurtriangle_11.chiffre1.Text = chiffre1d
                        compteurtriangle_11.chiffre2.Text = chiffre2g
                    End If
                    compteurtriangle_11.signe1.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        compteurtriangle_11.chiffre1.Text = chiffre2g
                        compteurtriangle_11.chiffre2.Text = chiffre1d
                    Else
                        compteurtriangle_11.chiffre1.Text = chiffre1d
                        compteurtriangle_11.chiffre2.Text = chiffre2g
                    End If
                    compteurtriangle_11.signe1.Text = "x"
                ElseIf (operation = 4) Then
                    If chiffre2g > chiffre1d Then
                        compteurtriangle_11.chiffre1.Text = chiffre2g
                        compteurtriangle_11.chiffre2.Text = chiffre1d
                    Else
                        compteurtriangle_11.chiffre1.Text = chiffre1d
                        compteurtriangle_11.chiffre2.Text = chiffre2g
                    End If
                    compteurtriangle_11.signe1.Text = ":"

                End If

                If trd2 = 1 Then
                    If (operation = 1) Then
                        compteurtriangle_11.chiffre3.Text = chiffre3d
                        compteurtriangle_11.chiffre4.Text = chiffre1g
                        compteurtriangle_11.signe2.Text = "+"

                    ElseIf (operation = 2) Then
                        If chiffre3d > chiffre1g Then
                            compteurtriangle_11.chiffre3.Text = chiffre3d
                            compteurtriangle_11.chiffre4.Text = chiffre1g
                        Else
                            compteurtriangle_11.chiffre3.Text = chiffre1g
                            compteurtriangle_11.chiffre4.Text = chiffre3d
                        End If
                        compteurtriangle_11.signe2.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            compteurtriangle_11.chiffre3.Text = chiffre3d
                            compteurtriangle_11.chiffre4.Text = chiffre1g
                        Else
                            compteurtriangle_11.chiffre3.Text = chiffre1g
                            compteurtriangle_11.chiffre4.Text = chiffre3d
                        End If
                        compteurtriangle_11.signe2.Text = "x"
                    ElseIf (operation = 4) Then
                        If chiffre3d > chiffre1g Then
                            compteurtriangle_11.chiffre3.Text = chiffre3d
                            compteurtriangle_11.chiffre4.Text = chiffre1g
                        Else
                            compteurtriangle_11.chiffre3.Text = chiffre1g
                            compteurtriangle_11.chiffre4.Text = chiffre3d
                        End If
                        compteurtriangle_11.signe2.Text = ":"

                    End If
                End If

                If trh2 = 1 Then
                    If (operation = 1) Then
                        compteurtriangle_11.chiffre5.Text = chiffre4h
                        compteurtriangle_11.chiffre6.Text = chiffre1b
                        compteurtriangle_11.signe3.Text = "+"

                    ElseIf (operation = 2) Then

                        If chiffre4h > chiffre1b Then
                            compteurtriangle_11.chiffre5.Text = chiffre4h
                            compteurtriangle_11.chiffre6.Text = chiffre1b
                        Else
                            compteurtriangle_11.chiffre5.Text = chiffre1b
                            compteurtriangle_11.chiffre6.Text = chiffre4h
                        End If
                        compteurtriangle_11.signe3.Text = "-"

                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            compteurtriangle_11.chiffre5.Text = chiffre4h
                            compteurtriangle_11.chiffre6.Text = chiffre1b
                        Else
                            compteurtriangle_11.chiffre5.Text = chiffre1b
                            compteurtriangle_11.chiffre6.Text = chiffre4h
                        End If
                        compteurtriangle_11.signe3.Text = "x"

                    ElseIf (operation = 4) Then

                        If chiffre4h > chiffre1b Then
                            compteurtriangle_11.chiffre5.Text = chiffre4h
                            compteurtriangle_11.chiffre6.Text = chiffre1b
                        Else
                            compteurtriangle_11.chiffre5.Text = chiffre1b
                            compteurtriangle_11.chiffre6.Text = chiffre4h
                        End If
                        compteurtriangle_11.signe3.Text = ":"

                    End If
                End If

                ' Rows without a neighbour are shown as "/" and disabled, exactly as for the right
                ' placement.
                If trd2 = 0 Then
                    compteurtriangle_11.chiffre3.Text = "/"
                    compteurtriangle_11.chiffre4.Text = "/"
                    compteurtriangle_11.resultat2.Text = "/"
                    compteurtriangle_11.resultat2.Enabled = False

                End If


                If trh2 = 0 Then
                    compteurtriangle_11.chiffre5.Text = "/"
                    compteurtriangle_11.chiffre6.Text = "/"
                    compteurtriangle_11.resultat3.Text = "/"
                    compteurtriangle_11.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    compteurtriangle_11.total.Text = "/"
                    compteurtriangle_11.total.Enabled = False
                End If

                ' Same nombrechiffre prefix rule, limited to the rows present.
                If chiffremultiple = 1 Then
                    compteurtriangle_11.m1.Text = nombrechiffre & " x"
                    compteurtriangle_11.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        compteurtriangle_11.m3.Text = nombrechiffre & " x"
                        compteurtriangle_11.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        compteurtriangle_11.m5.Text = nombrechiffre & " x"
                        compteurtriangle_11.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Third attempt, only when neither side placement snapped: the piece goes 53 px above an
        ' anchor whose h edge must show colour 2 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2


                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"

                                couleur_triangle()

                                ' Window: the top must be within 10 px of the anchor's top minus
                                ' 53, and the left within 10 px of the anchor's left. Example:
                                ' anchor at Top 200, Left 100, piece at Top 150, Left 104 gives
                                ' 150 - 200 + 53 = 3 and 4, so it snaps to Top 147, Left 100.
                                If triangle25_5.Top - ctrl.Top + 53 <= 10 And triangle25_5.Top - ctrl.Top + 53 >= -10 And triangle25_5.Left - ctrl.Left <= 10 And triangle25_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"


                                        chiffrage()
                                        ' chiffre2h is row 1's neighbour value for this placement,
                                        ' paired with chiffre1b.
                                        chiffre2h = chiffreh


                                        ' Aligned exactly so that the exact-equality neighbour
                                        ' checks below can match.
                                        triangle25_5.Top = ctrl.Top - 53
                                        triangle25_5.Left = ctrl.Left

                                        triangle25_5.Enabled = False
                                        trg3 = 1


                                    Else
                                        triangle25_5.Top = triangle25_2.Top
                                        triangle25_5.Left = triangle25_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Side-neighbour check for the above placement, using the same geometry as the left
            ' placement: exactly 30 px to the left, d colour 3 or 4, value into chiffre3d.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 2 To 6 Step 2


                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"

                                    couleur_triangle()

                                    If triangle25_5.Left - 30 = ctrl2.Left And triangle25_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"


                                            chiffrage()
                                            chiffre3d = chiffred


                                            trd3 = 1

                                        Else
                                            triangle25_5.Top = triangle25_2.Top
                                            triangle25_5.Left = triangle25_2.Left
                                            triangle25_5.Enabled = True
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

                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"

                                    couleur_triangle()

                                    If triangle25_5.Left + 30 = ctrl3.Left And triangle25_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"


                                            chiffrage()
                                            chiffre3g = chiffreg


                                            trd3 = 1
                                        Else
                                            triangle25_5.Top = triangle25_2.Top
                                            triangle25_5.Left = triangle25_2.Left
                                            triangle25_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap guard, applied to the position reached by the above attempt.
            For h = 1 To 61
                For i = 1 To 5 Step 2


                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle25_5.Top = ctrl4.Top And triangle25_5.Left = ctrl4.Left And ctrl4.Name <> "triangle25_5" Then
                                    triangle25_5.Enabled = True
                                    triangle25_5.Top = triangle25_2.Top
                                    triangle25_5.Left = triangle25_2.Left
                                    triangle25_5.Enabled = True

                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' Window for the above placement: row 1 pairs chiffre2h with chiffre1b, row 2 uses
            ' chiffre3d with chiffre1g when trd3 is 1, and row 3 uses chiffre4h with chiffre1b
            ' when trh3 is 1.
            If (trg3 = 1) Then
                Dim compteurtriangle_12 As New calculseul
                compteurtriangle_12.Show()

                If (operation = 1) Then
                    compteurtriangle_12.chiffre1.Text = chiffre2h
                    compteurtriangle_12.chiffre2.Text = chiffre1b
                    compteurtriangle_12.signe1.Text = "+"

                ElseIf (operation = 2) Then
                    If chiffre2h > chiffre1b Then
                        compteurtriangle_12.chiffre1.Text = chiffre2h
                        compteurtriangle_12.chiffre2.Text = chiffre1b
                    Else
                        compteurtriangle_12.chiffre1.Text = chiffre1b
                        compteurtriangle_12.chiffre2.Text = chiffre2h
                    End If
                    compteurtriangle_12.signe1.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        compteurtriangle_12.chiffre1.Text = chiffre2h
                        compteurtriangle_12.chiffre2.Text = chiffre1b
                    Else
                        compteurtriangle_12.chiffre1.Text = chiffre1b
                        compteurtriangle_12.chiffre2.Text = chiffre2h
                    End If
                    compteurtriangle_12.signe1.Text = "x"
                ElseIf (operation = 4) Then
                    If chiffre2h > chiffre1b Then
                        compteurtriangle_12.chiffre1.Text = chiffre2h
                        compteurtriangle_12.chiffre2.Text = chiffre1b
                    Else
                        compteurtriangle_12.chiffre1.Text = chiffre1b
                        compteurtriangle_12.chiffre2.Text = chiffre2h
                    End If
                    compteurtriangle_12.signe1.Text = ":"
                End If


                If trd3 = 1 Then

                    If (operation = 1) Then
                        compteurtriangle_12.chiffre3.Text = chiffre3d
                        compteurtriangle_12.chiffre4.Text = chiffre1g
                        compteurtriangle_12.signe2.Text = "+"

                    ElseIf (operation = 2) Then
                        If chiffre3d > chiffre1g Then
                            compteurtriangle_12.chiffre3.Text = chiffre3d
                            compteurtriangle_12.chiffre4.Text = chiffre1g
                        Else
                            compteurtriangle_12.chiffre3.Text = chiffre1g
                            compteurtriangle_12.chiffre4.Text = chiffre3d
                        End If
                        compteurtriangle_12.signe2.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            compteurtriangle_12.chiffre3.Text = chiffre3d
                            compteurtriangle_12.chiffre4.Text = chiffre1g
                        Else
                            compteurtriangle_12.chiffre3.Text = chiffre1g
                            compteurtriangle_12.chiffre4.Text = chiffre3d
                        End If
                        compteurtriangle_12.signe2.Text = "x"
                    ElseIf (operation = 4) Then
                        If chiffre3d > chiffre1g Then
                            compteurtriangle_12.chiffre3.Text = chiffre3d
                            compteurtriangle_12.chiffre4.Text = chiffre1g
                        Else
                            compteurtriangle_12.chiffre3.Text = chiffre1g
                            compteurtriangle_12.chiffre4.Text = chiffre3d
                        End If
                        compteurtriangle_12.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then

                    If (operation = 1) Then
                        compteurtriangle_12.chiffre5.Text = chiffre4h
                        compteurtriangle_12.chiffre6.Text = chiffre1b
                        compteurtriangle_12.signe3.Text = "+"

                    ElseIf (operation = 2) Then
                        If chiffre4h > chiffre1b Then
                            compteurtriangle_12.chiffre5.Text = chiffre4h
                            compteurtriangle_12.chiffre6.Text = chiffre1b
                        Else
                            compteurtriangle_12.chiffre5.Text = chiffre1b
                            compteurtriangle_12.chiffre6.Text = chiffre4h
                        End If
                        compteurtriangle_12.signe3.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            compteurtriangle_12.chiffre5.Text = chiffre4h
                            compteurtriangle_12.chiffre6.Text = chiffre1b
                        Else
                            compteurtriangle_12.chiffre5.Text = chiffre1b
                            compteurtriangle_12.chiffre6.Text = chiffre4h
                        End If
                        compteurtriangle_12.signe3.Text = "x"
                    ElseIf (operation = 4) Then
                        If chiffre4h > chiffre1b Then
                            compteurtriangle_12.chiffre5.Text = chiffre4h
                            compteurtriangle_12.chiffre6.Text = chiffre1b
                        Else
                            compteurtriangle_12.chiffre5.Text = chiffre1b
                            compteurtriangle_12.chiffre6.Text = chiffre4h
                        End If
                        compteurtriangle_12.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are again shown as "/" with their result boxes disabled.
                If trd3 = 0 Then
                    compteurtriangle_12.chiffre3.Text = "/"
                    compteurtriangle_12.chiffre4.Text = "/"
                    compteurtriangle_12.resultat2.Text = "/"
                    compteurtriangle_12.resultat2.Enabled = False
                End If


                If trh3 = 0 Then
                    compteurtriangle_12.chiffre5.Text = "/"
                    compteurtriangle_12.chiffre6.Text = "/"
                    compteurtriangle_12.resultat3.Text = "/"
                    compteurtriangle_12.resultat3.Enabled = False

                End If


                If trd3 = 0 And trh3 = 0 Then
                    compteurtriangle_12.total.Text = "/"
                    compteurtriangle_12.total.Enabled = False
                End If

                ' Same nombrechiffre prefix rule, limited to the rows present.
                If chiffremultiple = 1 Then
                    compteurtriangle_12.m1.Text = nombrechiffre & " x"
                    compteurtriangle_12.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        compteurtriangle_12.m3.Text = nombrechiffre & " x"
                        compteurtriangle_12.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        compteurtriangle_12.m5.Text = nombrechiffre & " x"
                        compteurtriangle_12.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' At most one of the three placement flags can be 1 here, because each later attempt runs
        ' only when the earlier ones did not snap; a successful drop adds one to compteurtriangle
        ' and shows the new count in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


        ' A drop that snapped nowhere, and was not already rejected above, returns the piece to
        ' triangle25_2's position; nothing in this handler disabled it, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle25_5.Top = triangle25_2.Top
            triangle25_5.Left = triangle25_2.Left

        End If

    End Sub

End Class
