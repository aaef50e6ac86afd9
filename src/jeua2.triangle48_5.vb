' Handles the release of the draggable piece triangle48_5 on Panel1. A right click swaps it for
' triangle48_6; any other release tries to snap it beside an already placed piece. Three anchors
' are tried in turn: a placed piece to its left, then one to its right, then one below. Each is
' found by scanning controls named triangle<n>_<2|4|6>, with couleur_triangle and chiffrage looked
' up through the keys left in couleur1 and chiffre. After snapping, the other sides are checked
' the same way, and a placed odd-numbered piece at the same spot rejects the move. An accepted
' drop opens a calculseul form, fills its rows under the operator chosen by operation, and
' increments compteurtriangle; a rejected drop sends the piece back to triangle48_2's position.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The outcome shows in three places: the piece's Top and Left, its Enabled flag, and a new
    ''' calculseul window. Enabled = False is how every scan below recognises a piece that is
    ''' already placed, so snapping disables the piece and each rejection after a snap turns it back
    ''' on.
    ''' </summary>
    Private Sub triangle48_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle48_5.MouseUpEvent

        ' Button 2 is treated as a right click: this piece is hidden and triangle48_6 is shown in
        ' its place, with no placement, form or counting.
        If e.button = 2 Then
            triangle48_5.Visible = False
            triangle48_6.Visible = True
            ' Brings triangle48_6 to the top of the z-order so overlapping controls don't cover it
            ' once it becomes visible.
            triangle48_6.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. A release with any other button value that isn't 2
        ' still runs the whole placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags start at 0. The later branches and the final counter test check flags of
        ' branches that may never have run, such as trg2 when the first branch succeeded, so they
        ' must be zero here.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own values, one per side: chiffre1g is paired with whatever touches its
        ' left side, chiffre1d with its right side and chiffre1b with the piece below it, in every
        ' calculseul row built later.
        chiffre1g = 7
        chiffre1d = 4
        chiffre1b = 2

        ' First branch: looks for a placed anchor to the left. The loops build 61 x 3 = 183
        ' candidate names with even suffixes 2, 4 and 6, and compare each one against every
        ' control in Panel1.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' For example, a = 12 and b = 4 give "triangle12_4".
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled (placed) pieces can anchor, and only those whose Top is
                        ' above socle1.Top minus one piece height. For example, with socle1.Top =
                        ' 500 and a height of 50, the anchor's Top must be under 450.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", and the
                            ' length of 12 just takes the rest. "triangle12_4" becomes "12_4",
                            ' giving the key "coul12_4d" for the anchor's right side.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur is refreshed for every candidate that passes the filter,
                            ' before the distance test, so it always belongs to the control being
                            ' tested on the next line.
                            couleur_triangle()
                            ' The piece is in range when it lies within 10 pixels, both ways, of
                            ' the spot 30 pixels right of the anchor. For an anchor at Left 100
                            ' and Top 200, a drop at Left 137 and Top 195 gives differences of 7
                            ' and -5, so it snaps.
                            If (triangle48_5.Top - ctrl.Top <= 10 And triangle48_5.Top - ctrl.Top >= -10) And (triangle48_5.Left - (ctrl.Left + 30) <= 10 And triangle48_5.Left - (ctrl.Left + 30) >= -10) Then
                                ' Only colour codes 3 or 4 on the anchor's right side accept this
                                ' piece.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage is called with the same key in chiffre, and its
                                    ' result is read from chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset matters because the neighbour
                                    ' and overlap scans that follow use exact equality, not a
                                    ' tolerance.
                                    triangle48_5.Top = ctrl.Top
                                    triangle48_5.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed; the rejection paths
                                    ' after this point re-enable it before leaving.
                                    triangle48_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour within snapping range rejects the whole drop.
                                    ' The piece returns to triangle48_2's position and the method
                                    ' leaves before any form or counting.
                                    triangle48_5.Top = triangle48_2.Top
                                    triangle48_5.Left = triangle48_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Runs only after a left anchor was accepted. It now looks for a placed piece exactly 30
        ' pixels to the right, with no socle filter.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Reads the neighbour's "g" key, because its left side touches
                                ' this piece's right side.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Exact match only. With the piece snapped at Left 130 and Top
                                ' 200, the neighbour must sit at Left 160 and Top 200.
                                If triangle48_5.Left + 30 = ctrl2.Left And triangle48_5.Top = ctrl2.Top Then
                                    ' The right neighbour accepts colour codes 1 or 4; any other
                                    ' code undoes the snap.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g feeds the second row of the form, opposite
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Undoes the snap: the piece goes back to triangle48_2's
                                        ' position and is re-enabled, since it was disabled when
                                        ' it snapped.
                                        triangle48_5.Top = triangle48_2.Top
                                        triangle48_5.Left = triangle48_2.Left
                                        triangle48_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Looks for a placed piece directly below: same Left, and Top exactly 53 pixels greater.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' Reads the neighbour's "h" key for the side that meets this
                                ' piece.
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                ' For a piece snapped at Top 200 and Left 130, the piece below
                                ' must be at Top 253 and Left 130.
                                If triangle48_5.Top + 53 = ctrl3.Top And triangle48_5.Left = ctrl3.Left Then
                                    ' Any of the codes 1 to 4 is accepted below; any other value
                                    ' rejects the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        ' chiffre4h feeds the third row of the form, opposite
                                        ' chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle48_5.Top = triangle48_2.Top
                                        triangle48_5.Left = triangle48_2.Left
                                        triangle48_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check over odd suffixes 1, 3 and 5. It runs even when no left anchor was found,
        ' so a drop exactly on a placed odd piece is sent home here.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle48_5 itself is among the names built (h = 48, i = 5) and is
                            ' disabled after snapping, so it is excluded by name or it would
                            ' always collide with itself.
                            If triangle48_5.Top = ctrl4.Top And triangle48_5.Left = ctrl4.Left And Not (ctrl4.Name = "triangle48_5") Then
                                ' Restores the piece and leaves, so a rejected overlap shows no
                                ' form and does not increment the counter.
                                triangle48_5.Enabled = True
                                triangle48_5.Top = triangle48_2.Top
                                triangle48_5.Left = triangle48_2.Left
                                triangle48_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Reached only when the anchor and every neighbour and overlap check passed. A new
        ' calculseul instance opens for each accepted drop.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            ' Show does not wait for the form to close, so the labels below are filled on a window
            ' that is already visible.
            calcul.Show()

        ' operation picks the operator: 1 adds, 2 subtracts, 3 multiplies and 4 divides. Any other
        ' value leaves the first row's labels as the form sets them.
        If operation = 1 Then
            calcul.chiffre1.Text = chiffre2d
            calcul.chiffre2.Text = chiffre1g
            calcul.signe1.Text = "+"
        ElseIf operation = 2 Then
            ' Subtraction puts the larger value first. chiffre2d = 3 against chiffre1g = 7 gives
            ' "7 - 3"; on a tie the else branch runs and both orders read the same.
            If chiffre2d > chiffre1g Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
            Else
                calcul.chiffre1.Text = chiffre1g
                calcul.chiffre2.Text = chiffre2d
            End If
            calcul.signe1.Text = "-"
        ElseIf operation = 3 Then
            ' Randomize reseeds the generator. Since Rnd returns a value from 0 up to but not
            ' including 1, Int(2 * Rnd() + 1) is 1 or 2; Rnd = 0.73 gives Int(2.46) = 2, which
            ' puts chiffre1g first.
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
            ' Division uses the same larger-first order as subtraction.
            If chiffre2d > chiffre1g Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
            Else
                calcul.chiffre1.Text = chiffre1g
                calcul.chiffre2.Text = chiffre2d
            End If
                calcul.signe1.Text = ":"
        End If

            ' The second row is filled only when a right neighbour was accepted, pairing its value
            ' chiffre3g with this piece's chiffre1d.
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
            ' The third row is filled only when a piece below was accepted, pairing chiffre4h with
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If

            ' Without a right neighbour, the second row shows "/" and its answer box is disabled,
            ' so only the rows that were formed can be answered.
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

            ' With neither neighbour there is a single calculation, so the total box is shown as
            ' "/" and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled value gets a multiplier label. For example,
            ' nombrechiffre = 3 gives "3 x". Rows 2 and 3 get them only if those rows were formed.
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

        ' Second branch, tried only when no left anchor matched: it looks for a placed anchor to
        ' the right of the piece instead.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Uses the same placed-and-above-the-socle filter as the first branch.
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' Reads the anchor's "g" key, because this piece now touches the
                                ' anchor's left side.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The target is 30 pixels left of the anchor. An anchor at Left
                                ' 160 gives a target of 130; a drop at 125 differs by -5 and snaps
                                ' if Top is also within 10.
                                If (triangle48_5.Top - ctrl.Top <= 10 And triangle48_5.Top - ctrl.Top >= -10) And (triangle48_5.Left - (ctrl.Left - 30) <= 10 And triangle48_5.Left - (ctrl.Left - 30) >= -10) Then
                                    ' Accepts codes 1 or 4, the same as the right-neighbour test
                                    ' in the first branch.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle48_5.Top = ctrl.Top
                                        triangle48_5.Left = ctrl.Left - 30
                                        triangle48_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path and is not cleared
                                        ' anywhere in this method.
                                        gauche = 1
                                    Else
                                        ' Wrong colour in range: the piece goes home and the
                                        ' method exits with nothing counted.
                                        triangle48_5.Top = triangle48_2.Top
                                        triangle48_5.Left = triangle48_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After a right anchor, looks for a placed piece exactly 30 pixels to the left and
            ' reads its "d" key.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle48_5.Left - 30 = ctrl2.Left And triangle48_5.Top = ctrl2.Top Then
                                        ' The left neighbour must carry code 3 or 4; otherwise the
                                        ' snap is undone and the piece is re-enabled.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            ' chiffre3d feeds the second row of calcul2, opposite
                                            ' chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle48_5.Top = triangle48_2.Top
                                            triangle48_5.Left = triangle48_2.Left
                                            triangle48_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same below-neighbour test as in the first branch, storing into chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If triangle48_5.Top + 53 = ctrl3.Top And triangle48_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle48_5.Top = triangle48_2.Top
                                            triangle48_5.Left = triangle48_2.Left
                                            triangle48_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap check as in the first branch, applied to the position reached in
            ' this branch.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle48_5.Top = ctrl4.Top And triangle48_5.Left = ctrl4.Left And Not (ctrl4.Name = "triangle48_5") Then
                                    triangle48_5.Enabled = True
                                    triangle48_5.Top = triangle48_2.Top
                                    triangle48_5.Left = triangle48_2.Left
                                    triangle48_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Builds the form for a right anchor. Compared with the first branch the pairings are
            ' mirrored: the anchor's chiffre2g goes against chiffre1d.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()

            ' Same operator rules as the first form: sum as is, larger first for "-" and ":",
            ' random order for "x".
            If operation = 1 Then
                calcul2.chiffre1.Text = chiffre2g
                calcul2.chiffre2.Text = chiffre1d
                calcul2.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2g > chiffre1d Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                Else
                    calcul2.chiffre1.Text = chiffre1d
                    calcul2.chiffre2.Text = chiffre2g
                End If
                calcul2.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                Else
                    calcul2.chiffre1.Text = chiffre1d
                    calcul2.chiffre2.Text = chiffre2g
                End If
                calcul2.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2g > chiffre1d Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                Else
                    calcul2.chiffre1.Text = chiffre1d
                    calcul2.chiffre2.Text = chiffre2g
                End If
                    calcul2.signe1.Text = ":"
            End If

                ' Second row: the left neighbour's chiffre3d is paired with this piece's
                ' chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If
                ' Third row: chiffre4h against chiffre1b, exactly as in the first form.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If

                ' A row with no neighbour is shown as "/" and its answer box disabled.
                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If

                ' With neither extra row formed, the total is disabled too.
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If

                ' Multiplier labels follow the same rule as in the first form.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Third branch, tried only when neither side anchor matched: it looks for a placed piece
        ' below to hold this piece up.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' Uses the anchor's "h" key.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' Rewritten, the test is Top - (ctrl.Top - 53) within 10, so the
                                ' piece must sit about 53 pixels above the anchor. An anchor at
                                ' Top 253 and a drop at Top 205 give 205 - 253 + 53 = 5, which is
                                ' in range.
                                If (triangle48_5.Top - ctrl.Top + 53 <= 10 And triangle48_5.Top - ctrl.Top + 53 >= -10) And (triangle48_5.Left - ctrl.Left <= 10 And triangle48_5.Left - ctrl.Left >= -10) Then
                                    ' Any code from 1 to 4 on the anchor is accepted; any other
                                    ' value sends the piece home.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Snaps exactly 53 pixels above the anchor, at the same
                                        ' Left.
                                        triangle48_5.Top = ctrl.Top - 53
                                        triangle48_5.Left = ctrl.Left
                                        triangle48_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle48_5.Top = triangle48_2.Top
                                        triangle48_5.Left = triangle48_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left neighbour: a placed piece at Left minus 30 on the same Top, read with its "d"
            ' key, accepted on codes 3 or 4.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle48_5.Left - 30 = ctrl2.Left And triangle48_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle48_5.Top = triangle48_2.Top
                                            triangle48_5.Left = triangle48_2.Left
                                            triangle48_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Right neighbour: a placed piece at Left plus 30 on the same Top, read with its "g"
            ' key, accepted on codes 1 or 4. Success here sets trd3, the same flag as the
            ' left-side scan.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle48_5.Left + 30 = ctrl3.Left And triangle48_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle48_5.Top = triangle48_2.Top
                                            triangle48_5.Left = triangle48_2.Left
                                            triangle48_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap check once more, for the position reached by this branch.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle48_5.Top = ctrl4.Top And triangle48_5.Left = ctrl4.Left And Not (ctrl4.Name = "triangle48_5") Then
                                    triangle48_5.Enabled = True
                                    triangle48_5.Top = triangle48_2.Top
                                    triangle48_5.Left = triangle48_2.Left
                                    triangle48_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for a piece resting on an anchor below: the first row pairs the anchor's
            ' chiffre2h with chiffre1b.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()

            If operation = 1 Then
                calcul3.chiffre1.Text = chiffre2h
                calcul3.chiffre2.Text = chiffre1b
                calcul3.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2h > chiffre1b Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                Else
                    calcul3.chiffre1.Text = chiffre1b
                    calcul3.chiffre2.Text = chiffre2h
                End If
                calcul3.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                Else
                    calcul3.chiffre1.Text = chiffre1b
                    calcul3.chiffre2.Text = chiffre2h
                End If
                calcul3.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2h > chiffre1b Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                Else
                    calcul3.chiffre1.Text = chiffre1b
                    calcul3.chiffre2.Text = chiffre2h
                End If
                    calcul3.signe1.Text = ":"
            End If

                ' When trd3 is 1, the second row pairs chiffre3d with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If

                ' Rows whose flag is 0 are shown as "/" and disabled, the same as in the other two
                ' forms.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If

                ' Multiplier labels follow the same rule as in the other forms.
                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Counts one piece per accepted drop, whichever branch placed it. Every rejection left
        ' through Exit Sub before reaching here.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No anchor in any branch: the piece returns to triangle48_2's position. It was never
        ' disabled on this path, so it stays movable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle48_5.Top = triangle48_2.Top
            triangle48_5.Left = triangle48_2.Left
        End If

    End Sub
End Class
