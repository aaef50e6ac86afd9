' Handles the mouse being released over tile triangle36_1, whose Panel1 holds tiles named
' "triangleN_M". A right click swaps the tile for triangle36_2. Any other release tries to snap
' the dropped tile next to tiles already placed, which are recognised by Enabled = False. Three
' anchorings are tried in order: to the right of a placed tile, to its left, then above it. Each
' is followed by exact-position searches for further neighbours and an overlap check, and a wrong
' edge code sends the tile back to triangle36_2's position. An accepted drop opens a calculseul
' form with one operand pair per touching edge, formatted by the shared operation mode, and raises
' the placed-tile counter.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Works only through form-level state: it writes the flags trg1 to trh3, the chiffre fields
    ''' and gauche, and reads operation, chiffremultiple and nombrechiffre. Every Exit Sub below
    ''' leaves compteurtriangle unchanged and opens no calculseul form, because in each branch all
    ''' rejections happen before the form is created.
    ''' </summary>
    Private Sub triangle36_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle36_1.MouseUpEvent
        ' Right button hides this tile and shows triangle36_2 in its place. The placement checks
        ' below do not run afterwards.
        If e.button = 2 Then
            triangle36_1.Visible = False
            triangle36_2.Visible = True
            triangle36_2.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown; a release with any other button except the
        ' right one still runs the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' All nine flags are cleared on every release so an earlier drop cannot leak into this
        ' one. The digit names the branch (1 = placed right of an anchor, 2 = left of it, 3 =
        ' above it). trg marks a found anchor, trd a side neighbour and trh a neighbour below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' Fixed values for this tile's own edges. When the form is filled, chiffre1g is paired
        ' with a neighbour on the left, chiffre1d with one on the right, and chiffre1b with one
        ' vertically adjacent.
        chiffre1g = 3
        chiffre1d = 6
        chiffre1b = 6

        ' Anchor search for branch 1. Only the names triangle1_2 to triangle61_6 with suffixes 2,
        ' 4 and 6 are tried, so triangle36_1 (odd suffix) can never be its own anchor. Each name
        ' costs a full walk of Panel1.Controls, so one pass makes 183 walks.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Controls are matched by Name over the whole collection; a name with no control
                ' simply matches nothing.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed tiles (Enabled = False) whose top lies above socle1.Top
                        ' minus one tile height (triangle1_1.Height) can serve as anchors; the
                        ' later neighbour passes have no such height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the eight letters of "triangle" and keeps
                            ' the rest; 12 is more than is ever left. For example "triangle12_4"
                            ' gives "12_4" and the key "coul12_4d". The trailing letter picks the
                            ' edge, here "d" because the anchor lies to the left and faces this
                            ' tile with its right side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is called with couleur1 set, and couleur is tested
                            ' only after the position match below, so a placed tile that is not
                            ' near cannot cause a rejection.
                            Call couleur_triangle()
                            ' Snap window: the tile must be within 10 px vertically of the anchor
                            ' and within 10 px horizontally of a point 30 px right of it. For an
                            ' anchor at Left 100, Top 200 and a drop at Left 137, Top 195: 137 -
                            ' 130 = 7 and 195 - 200 = -5 both fit, so the tile snaps to Left 130,
                            ' Top 200. At Left 141 the gap is 11 and the anchor is ignored.
                            If triangle36_1.Top - ctrl.Top <= 10 And triangle36_1.Top - ctrl.Top >= -10 And triangle36_1.Left - (ctrl.Left + 30) <= 10 And triangle36_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Codes 1 and 4 are accepted for the anchor's right edge; any
                                ' other code rejects the whole drop.
                                If couleur = 1 Or couleur = 4 Then


                                    ' chiffrage is given the same key, and its right-edge result
                                    ' chiffred is copied into chiffre2d for the first operand row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping to the exact offset matters, because the later
                                    ' neighbour and overlap passes compare coordinates with =
                                    ' rather than with a tolerance.
                                    triangle36_1.Top = ctrl.Top
                                    triangle36_1.Left = ctrl.Left + 30

                                    ' Disabling marks this tile as placed, the same test these
                                    ' passes apply to other tiles. The loop keeps scanning after a
                                    ' match, so a later anchor in the window is measured against
                                    ' the snapped position.
                                    triangle36_1.Enabled = False
                                    trg1 = 1

                                Else
                                    ' On a wrong code the tile jumps back to triangle36_2's
                                    ' coordinates and nothing else runs. Enabled is not touched
                                    ' here, unlike the rejections in the later passes.
                                    triangle36_1.Top = triangle36_2.Top
                                    triangle36_1.Left = triangle36_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next


            Next
        Next

        ' Right-neighbour pass. It runs only after a snap, so the exact offsets below are measured
        ' from the snapped position.
        If trg1 = 1 Then


            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            ' No socle1 height limit applies here, so a placed tile at any height
                            ' can be a neighbour.
                            If ctrl2.Enabled = False Then
                                ' Reads the left edge ("g") of the tile exactly 30 px to the
                                ' right, the side facing this tile's right edge.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality: a neighbour even 1 px off counts as absent
                                ' rather than as a rejection.
                                If triangle36_1.Left + 30 = ctrl2.Left And triangle36_1.Top = ctrl2.Top Then
                                    ' Codes 3 and 4 are accepted for a left edge. Otherwise the
                                    ' drop is undone, which includes re-enabling the tile that the
                                    ' anchor pass disabled.
                                    If couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' The neighbour's left-edge value, kept in chiffre3g, is
                                        ' paired with chiffre1d in the second operand row.
                                        chiffre3g = chiffreg

                                        ' trd1 only decides whether row 2 of the form is filled;
                                        ' it does not move the tile.
                                        trd1 = 1

                                    Else
                                        triangle36_1.Top = triangle36_2.Top
                                        triangle36_1.Left = triangle36_2.Left
                                        triangle36_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

        End If
        ' Lower-neighbour pass: a placed tile exactly 53 px further down at the same Left, read
        ' through its "h" edge.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' 53 px is the same vertical offset that the branch 3 anchor
                                ' window uses; the match must again be exact.
                                If triangle36_1.Top + 53 = ctrl3.Top And triangle36_1.Left = ctrl3.Left Then
                                    ' Codes 2 and 4 are accepted for an "h" edge; any other code
                                    ' undoes the drop.
                                    If couleur = 2 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()

                                        ' chiffre4h feeds the third operand row, where it is
                                        ' paired with chiffre1b.
                                        chiffre4h = chiffreh

                                        trh1 = 1

                                    Else
                                        triangle36_1.Top = triangle36_2.Top
                                        triangle36_1.Left = triangle36_2.Left
                                        triangle36_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If


                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check over the odd-suffix tiles (_1, _3, _5), which the passes above never look
        ' at. It runs even when no anchor was found, and any placed odd tile at exactly the same
        ' position undoes the drop.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test skips triangle36_1 itself, which would otherwise match
                            ' its own position once it has been disabled.
                            If triangle36_1.Top = ctrl4.Top And triangle36_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle36_1" Then
                                triangle36_1.Enabled = True

                                ' The tile is re-enabled and sent back to triangle36_2's position
                                ' before leaving.
                                triangle36_1.Top = triangle36_2.Top
                                triangle36_1.Left = triangle36_2.Left
                                triangle36_1.Enabled = True
                                Exit Sub

                            End If

                        End If
                    End If
                Next
            Next
        Next


        ' Reached only with an anchor and no overlap. Each accepted drop gets its own new
        ' calculseul window, and rows without a neighbour are blanked further down.
        If trg1 = 1 Then
            ' A fresh calculseul instance per drop; it is shown first and its fields are filled
            ' afterwards.
            Dim w As New calculseul
            w.Show()
            ' operation selects the sign and the operand order. A value other than 1 to 4 leaves
            ' chiffre1, chiffre2 and signe1 untouched by this code.
            If operation = 1 Then


                w.chiffre1.Text = chiffre2d
                w.chiffre2.Text = chiffre1g
                w.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the value that compares greater goes first; on a tie the tile's
                ' own value comes first. For example, chiffre2d = 2 against chiffre1g = 3 is shown
                ' as 3 - 2.
                If chiffre2d > chiffre1g Then
                    w.chiffre1.Text = chiffre2d
                    w.chiffre2.Text = chiffre1g
                Else
                    w.chiffre1.Text = chiffre1g
                    w.chiffre2.Text = chiffre2d

                End If
                w.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd() + 1) is 1 or 2. For example, Rnd = 0.73 gives Int(2.46) = 2, and the
                ' tile's own value is shown first. Only the display order changes for
                ' multiplication.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    w.chiffre1.Text = chiffre2d
                    w.chiffre2.Text = chiffre1g
                Else
                    w.chiffre1.Text = chiffre1g
                    w.chiffre2.Text = chiffre2d

                End If
                w.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction, so 6 against 3 is
                ' shown as 6 : 3 whichever edge holds the 6.
                If chiffre2d > chiffre1g Then
                    w.chiffre1.Text = chiffre2d
                    w.chiffre2.Text = chiffre1g
                Else
                    w.chiffre1.Text = chiffre1g
                    w.chiffre2.Text = chiffre2d

                End If
                w.signe1.Text = ":"

            End If

            ' Row 2 is filled only when a right neighbour was found. It pairs that neighbour's
            ' chiffre3g with this tile's chiffre1d, using the same per-operation ordering as row
            ' 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    w.chiffre3.Text = chiffre3g
                    w.chiffre4.Text = chiffre1d
                    w.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        w.chiffre3.Text = chiffre3g
                        w.chiffre4.Text = chiffre1d
                    Else
                        w.chiffre3.Text = chiffre1d
                        w.chiffre4.Text = chiffre3g

                    End If
                    w.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        w.chiffre3.Text = chiffre3g
                        w.chiffre4.Text = chiffre1d
                    Else
                        w.chiffre3.Text = chiffre1d
                        w.chiffre4.Text = chiffre3g

                    End If
                    w.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        w.chiffre3.Text = chiffre3g
                        w.chiffre4.Text = chiffre1d
                    Else
                        w.chiffre3.Text = chiffre1d
                        w.chiffre4.Text = chiffre3g

                    End If
                    w.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the lower neighbour's chiffre4h with chiffre1b when trh1 is set, again
            ' with the same ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    w.chiffre5.Text = chiffre4h
                    w.chiffre6.Text = chiffre1b
                    w.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        w.chiffre5.Text = chiffre4h
                        w.chiffre6.Text = chiffre1b
                    Else
                        w.chiffre5.Text = chiffre1b
                        w.chiffre6.Text = chiffre4h

                    End If
                    w.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        w.chiffre5.Text = chiffre4h
                        w.chiffre6.Text = chiffre1b
                    Else
                        w.chiffre5.Text = chiffre1b
                        w.chiffre6.Text = chiffre4h

                    End If
                    w.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        w.chiffre5.Text = chiffre4h
                        w.chiffre6.Text = chiffre1b
                    Else
                        w.chiffre5.Text = chiffre1b
                        w.chiffre6.Text = chiffre4h

                    End If
                    w.signe3.Text = ":"
                End If
            End If

            ' Missing rows show "/" and their answer boxes are disabled, so only rows with a real
            ' neighbour can be answered.
            If trd1 = 0 Then
                w.chiffre3.Text = "/"
                w.chiffre4.Text = "/"
                w.resultat2.Text = "/"
                w.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                w.chiffre5.Text = "/"
                w.chiffre6.Text = "/"
                w.resultat3.Text = "/"
                w.resultat3.Enabled = False


            End If
            ' With neither row 2 nor row 3 the total box is blanked too; with at least one of them
            ' it stays active.
            If trd1 = 0 And trh1 = 0 Then
                w.total.Text = "/"
                w.total.Enabled = False

            End If
            ' When chiffremultiple is 1, both m labels of each active row show nombrechiffre
            ' followed by " x". Row 1 always qualifies, because this form opens only after an
            ' anchor was found.
            If chiffremultiple = 1 Then
                w.m1.Text = nombrechiffre & " x"
                w.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    w.m3.Text = nombrechiffre & " x"
                    w.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    w.m5.Text = nombrechiffre & " x"
                    w.m6.Text = nombrechiffre & " x"
                End If

            End If


        End If
        ' Branch 2 runs only if branch 1 found no anchor; the tile is now tried as the left-hand
        ' neighbour of a placed tile.
        If trg1 = 0 Then



            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' Reads the anchor's left edge ("g"), because the tile is to sit
                                ' 30 px to its left.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same ±10 px window as branch 1, but centred 30 px left of the
                                ' anchor. For an anchor at Left 100, Top 200, a drop at Left 65,
                                ' Top 208 fits (65 - 70 = -5, 208 - 200 = 8) and snaps to Left 70,
                                ' Top 200.
                                If triangle36_1.Top - ctrl.Top <= 10 And triangle36_1.Top - ctrl.Top >= -10 And triangle36_1.Left - (ctrl.Left - 30) <= 10 And triangle36_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Same left-edge rule as the right-neighbour pass: codes 3 or
                                    ' 4. Here a mismatch returns the tile without touching
                                    ' Enabled.
                                    If couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre2g is paired with chiffre1d in row 1 of this
                                        ' branch's form.
                                        chiffre2g = chiffreg

                                        triangle36_1.Top = ctrl.Top
                                        triangle36_1.Left = ctrl.Left - 30

                                        triangle36_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is written only here and is not cleared at the
                                        ' start of this handler.
                                        gauche = 1

                                    Else
                                        triangle36_1.Top = triangle36_2.Top
                                        triangle36_1.Left = triangle36_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next


                Next
            Next
            ' Left-neighbour pass: a placed tile exactly 30 px to the left, whose right edge ("d")
            ' must carry code 1 or 4.
            If trg2 = 1 Then


                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle36_1.Left - 30 = ctrl2.Left And triangle36_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            ' chiffre3d becomes row 2, paired with chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle36_1.Top = triangle36_2.Top
                                            triangle36_1.Left = triangle36_2.Left
                                            triangle36_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            ' Lower-neighbour pass, the same as branch 1's apart from setting trh2; chiffre4h is
            ' reused for row 3.
            If trg2 = 1 Then


                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle36_1.Top + 53 = ctrl3.Top And triangle36_1.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()

                                            chiffre4h = chiffreh

                                            trh2 = 1

                                        Else
                                            triangle36_1.Top = triangle36_2.Top
                                            triangle36_1.Left = triangle36_2.Left
                                            triangle36_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If


                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as after branch 1, now applied to the snapped position on the
            ' left side of the anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle36_1.Top = ctrl4.Top And triangle36_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle36_1" Then
                                    triangle36_1.Enabled = True

                                    triangle36_1.Top = triangle36_2.Top
                                    triangle36_1.Left = triangle36_2.Left
                                    triangle36_1.Enabled = True
                                    Exit Sub

                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Form for branch 2. Row 1 pairs the anchor's chiffre2g with chiffre1d, row 2 pairs
            ' the left neighbour's chiffre3d with chiffre1g, and row 3 pairs chiffre4h with
            ' chiffre1b.
            If trg2 = 1 Then

                Dim x As New calculseul

                x.Show()
                If operation = 1 Then


                    x.chiffre1.Text = chiffre2g
                    x.chiffre2.Text = chiffre1d
                    x.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        x.chiffre1.Text = chiffre2g
                        x.chiffre2.Text = chiffre1d
                    Else
                        x.chiffre1.Text = chiffre1d
                        x.chiffre2.Text = chiffre2g

                    End If
                    x.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        x.chiffre1.Text = chiffre2g
                        x.chiffre2.Text = chiffre1d
                    Else
                        x.chiffre1.Text = chiffre1d
                        x.chiffre2.Text = chiffre2g

                    End If
                    x.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        x.chiffre1.Text = chiffre2g
                        x.chiffre2.Text = chiffre1d
                    Else
                        x.chiffre1.Text = chiffre1d
                        x.chiffre2.Text = chiffre2g

                    End If
                    x.signe1.Text = ":"

                End If

                ' Row 2 follows the same ordering rules as row 1, filled only when trd2 is set.
                If trd2 = 1 Then
                    If operation = 1 Then
                        x.chiffre3.Text = chiffre3d
                        x.chiffre4.Text = chiffre1g
                        x.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            x.chiffre3.Text = chiffre3d
                            x.chiffre4.Text = chiffre1g
                        Else
                            x.chiffre3.Text = chiffre1g
                            x.chiffre4.Text = chiffre3d

                        End If
                        x.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            x.chiffre3.Text = chiffre3d
                            x.chiffre4.Text = chiffre1g
                        Else
                            x.chiffre3.Text = chiffre1g
                            x.chiffre4.Text = chiffre3d

                        End If
                        x.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            x.chiffre3.Text = chiffre3d
                            x.chiffre4.Text = chiffre1g
                        Else
                            x.chiffre3.Text = chiffre1g
                            x.chiffre4.Text = chiffre3d

                        End If
                        x.signe2.Text = ":"
                    End If
                End If

                ' Row 3 is filled as in branch 1, from chiffre4h and chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        x.chiffre5.Text = chiffre4h
                        x.chiffre6.Text = chiffre1b
                        x.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            x.chiffre5.Text = chiffre4h
                            x.chiffre6.Text = chiffre1b
                        Else
                            x.chiffre5.Text = chiffre1b
                            x.chiffre6.Text = chiffre4h

                        End If
                        x.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            x.chiffre5.Text = chiffre4h
                            x.chiffre6.Text = chiffre1b
                        Else
                            x.chiffre5.Text = chiffre1b
                            x.chiffre6.Text = chiffre4h

                        End If
                        x.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            x.chiffre5.Text = chiffre4h
                            x.chiffre6.Text = chiffre1b
                        Else
                            x.chiffre5.Text = chiffre1b
                            x.chiffre6.Text = chiffre4h

                        End If
                        x.signe3.Text = ":"
                    End If
                End If

                ' Rows without a neighbour are blanked and their answer boxes disabled, exactly as
                ' in branch 1.
                If trd2 = 0 Then
                    x.chiffre3.Text = "/"
                    x.chiffre4.Text = "/"
                    x.resultat2.Text = "/"
                    x.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    x.chiffre5.Text = "/"
                    x.chiffre6.Text = "/"
                    x.resultat3.Text = "/"
                    x.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    x.total.Text = "/"
                    x.total.Enabled = False

                End If
                ' The m labels follow the same rule as branch 1: row 1 always, rows 2 and 3 only
                ' with their neighbours.
                If chiffremultiple = 1 Then
                    x.m1.Text = nombrechiffre & " x"
                    x.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        x.m3.Text = nombrechiffre & " x"
                        x.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        x.m5.Text = nombrechiffre & " x"
                        x.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        ' Branch 3 runs only when neither side anchoring succeeded; the tile is tried directly
        ' above a placed tile.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' Reads the anchor's "h" edge, since the tile is to sit on top of
                                ' it.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Window: the tile's Top must be within 10 px of anchor.Top - 53,
                                ' and its Left within 10 px of the anchor's Left. For an anchor at
                                ' Top 300, Left 100, a drop at Top 250, Left 104 gives 250 - 300 +
                                ' 53 = 3 and 104 - 100 = 4, so it snaps to Top 247, Left 100.
                                If triangle36_1.Top - ctrl.Top + 53 <= 10 And triangle36_1.Top - ctrl.Top + 53 >= -10 And triangle36_1.Left - ctrl.Left <= 10 And triangle36_1.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh

                                        triangle36_1.Top = ctrl.Top - 53
                                        triangle36_1.Left = ctrl.Left

                                        triangle36_1.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle36_1.Top = triangle36_2.Top
                                        triangle36_1.Left = triangle36_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' First side pass of branch 3: a placed tile exactly 30 px to the left, read through
            ' its "d" edge with codes 1 or 4.
            If trg3 = 1 Then


                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle36_1.Left - 30 = ctrl2.Left And triangle36_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            ' chiffre3d is what row 2 of this branch's form shows,
                                            ' paired with chiffre1g.
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle36_1.Top = triangle36_2.Top
                                            triangle36_1.Left = triangle36_2.Left
                                            triangle36_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            ' Second side pass: a placed tile exactly 30 px to the right, read through its "g"
            ' edge with codes 3 or 4. It also sets trd3 and stores the value in chiffre3g.
            If trg3 = 1 Then


                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle36_1.Left + 30 = ctrl3.Left And triangle36_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else
                                            triangle36_1.Top = triangle36_2.Top
                                            triangle36_1.Left = triangle36_2.Left
                                            triangle36_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If


                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap check at the position 53 px above the anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle36_1.Top = ctrl4.Top And triangle36_1.Left = ctrl4.Left And Not ctrl4.Name = "triangle36_1" Then
                                    triangle36_1.Enabled = True

                                    triangle36_1.Top = triangle36_2.Top
                                    triangle36_1.Left = triangle36_2.Left
                                    triangle36_1.Enabled = True
                                    Exit Sub

                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Form for branch 3. Row 1 pairs the anchor's chiffre2h with chiffre1b, and row 2
            ' (when trd3 is set) pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then

                Dim y As New calculseul

                y.Show()
                If operation = 1 Then


                    y.chiffre1.Text = chiffre2h
                    y.chiffre2.Text = chiffre1b
                    y.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        y.chiffre1.Text = chiffre2h
                        y.chiffre2.Text = chiffre1b
                    Else
                        y.chiffre1.Text = chiffre1b
                        y.chiffre2.Text = chiffre2h

                    End If
                    y.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        y.chiffre1.Text = chiffre2h
                        y.chiffre2.Text = chiffre1b
                    Else
                        y.chiffre1.Text = chiffre1b
                        y.chiffre2.Text = chiffre2h

                    End If
                    y.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        y.chiffre1.Text = chiffre2h
                        y.chiffre2.Text = chiffre1b
                    Else
                        y.chiffre1.Text = chiffre1b
                        y.chiffre2.Text = chiffre2h

                    End If
                    y.signe1.Text = ":"

                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        y.chiffre3.Text = chiffre3d
                        y.chiffre4.Text = chiffre1g
                        y.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            y.chiffre3.Text = chiffre3d
                            y.chiffre4.Text = chiffre1g
                        Else
                            y.chiffre3.Text = chiffre1g
                            y.chiffre4.Text = chiffre3d

                        End If
                        y.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            y.chiffre3.Text = chiffre3d
                            y.chiffre4.Text = chiffre1g
                        Else
                            y.chiffre3.Text = chiffre1g
                            y.chiffre4.Text = chiffre3d

                        End If
                        y.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            y.chiffre3.Text = chiffre3d
                            y.chiffre4.Text = chiffre1g
                        Else
                            y.chiffre3.Text = chiffre1g
                            y.chiffre4.Text = chiffre3d

                        End If
                        y.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        y.chiffre5.Text = chiffre4h
                        y.chiffre6.Text = chiffre1b
                        y.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            y.chiffre5.Text = chiffre4h
                            y.chiffre6.Text = chiffre1b
                        Else
                            y.chiffre5.Text = chiffre1b
                            y.chiffre6.Text = chiffre4h

                        End If
                        y.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            y.chiffre5.Text = chiffre4h
                            y.chiffre6.Text = chiffre1b
                        Else
                            y.chiffre5.Text = chiffre1b
                            y.chiffre6.Text = chiffre4h

                        End If
                        y.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            y.chiffre5.Text = chiffre4h
                            y.chiffre6.Text = chiffre1b
                        Else
                            y.chiffre5.Text = chiffre1b
                            y.chiffre6.Text = chiffre4h

                        End If
                        y.signe3.Text = ":"
                    End If
                End If

                ' Rows without a neighbour are blanked and disabled as in the other branches.
                If trd3 = 0 Then
                    y.chiffre3.Text = "/"
                    y.chiffre4.Text = "/"
                    y.resultat2.Text = "/"
                    y.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    y.chiffre5.Text = "/"
                    y.chiffre6.Text = "/"
                    y.resultat3.Text = "/"
                    y.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    y.total.Text = "/"
                    y.total.Enabled = False

                End If
                ' Same m-label rule as the other branches.
                If chiffremultiple = 1 Then
                    y.m1.Text = nombrechiffre & " x"
                    y.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        y.m3.Text = nombrechiffre & " x"
                        y.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        y.m5.Text = nombrechiffre & " x"
                        y.m6.Text = nombrechiffre & " x"
                    End If

                End If



            End If

        End If
        ' The counter advances once per accepted drop, whichever branch succeeded. Rejected drops
        ' exited earlier and never get here.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


        ' No anchor in any direction: the tile returns to triangle36_2's position. Its Enabled
        ' state is not changed on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle36_1.Top = triangle36_2.Top
            triangle36_1.Left = triangle36_2.Left
        End If
    End Sub
End Class
