' Handles the release of the draggable triangle13_5 piece on Panel1. A right click swaps it for
' triangle13_6; any other release tries to snap it next to a triangle already placed whose
' touching edge has a matching colour. Three anchors are tried in order: to the right of a placed
' piece (trg1), to its left (trg2), then above it (trg3). Each is followed by exact-position
' checks on the other neighbours and an overlap check against odd-numbered pieces, and any
' mismatch sends the piece back to triangle13_2's position. Colours and numbers come from
' couleur_triangle() and chiffrage(), which receive "coul…" keys through couleur1 and chiffre. A
' successful snap opens a calculseul form with one operation per touching edge pair and increments
' the compteur count.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form
 
    Private Sub triangle13_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle13_5.MouseUpEvent
        ' Right button swaps in triangle13_6, and the drop logic below does not run on triangle13_5
        ' afterwards, because the handler leaves here.
        If e.button = 2 Then
            triangle13_5.Visible = False
            triangle13_6.Visible = True
            ' BringToFront puts the newly shown triangle13_6 above the other controls in the
            ' panel, so it is not drawn under pieces it overlaps.
            triangle13_6.BringToFront()
            Exit Sub
        End If
        ' Left button ends the drag; everything after this runs for any button but the right one.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags restart at 0 on every release, because they decide which later searches
        ' run, which rows of the form are filled, and whether the counter increments or the piece
        ' returns home. A 1 left over from an earlier drop would wrongly trigger them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own edge numbers: chiffre1g (9) is paired with a neighbour on its
        ' left, chiffre1d (7) with one on its right, and chiffre1b (4) with the piece touching its
        ' bottom or top edge in the form below.
        chiffre1g = 9
        chiffre1d = 7
        chiffre1b = 4


        ' The search covers the names triangle1_2 through triangle61_6 with even suffixes only.
        ' Each generated name is compared with every control in Panel1, so the work is 61 × 3
        ' passes over the whole control list.
        For a = 1 To 61
            For b = 2 To 6 Step 2

                ' Example: a = 12 and b = 4 give "triangle12_4".
                triangle = "triangle" & (a) & "_" & (b)
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight letters of "triangle", and a
                            ' length of 12 takes the whole rest of the name. For example,
                            ' "triangle12_4" gives "12_4", so couleur1 becomes "coul12_4d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle() takes no arguments, so its key goes in through
                            ' couleur1, and the test below reads couleur after the call.
                            couleur_triangle()
                            ' The drop is accepted within 10 pixels either way of the spot 30 to
                            ' the right of ctrl on the same Top. Example: ctrl at Top 100, Left
                            ' 200, with the piece released at Top 106, Left 225, gives differences
                            ' of 6 and −5, so the piece is accepted and snapped to Top 100, Left
                            ' 230.
                            If triangle13_5.Top - ctrl.Top <= 10 And triangle13_5.Top - ctrl.Top >= -10 And triangle13_5.Left - (ctrl.Left + 30) <= 10 And triangle13_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' For a "d" key only colours 3 and 4 match. The "g" checks accept
                                ' 2 or 4 and the "h" checks accept 1 or 4, so 4 matches every
                                ' edge.
                                If couleur = 3 Or couleur = 4 Then

                                    ' chiffre gets the same key as couleur1, and chiffrage()'s
                                    ' result is read back from chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle13_5.Top = ctrl.Top
                                    triangle13_5.Left = ctrl.Left + 30
                                    ' Snapping to exact coordinates must come before the neighbour
                                    ' checks below, because those compare positions with strict
                                    ' equality.
                                    triangle13_5.Enabled = False

                                    ' The loops do not stop at the first match. A later control
                                    ' that also passes would overwrite chiffre2d and move the
                                    ' piece again.
                                    trg1 = 1

                                Else
                                    ' A colour mismatch sends the piece to triangle13_2's position
                                    ' and leaves at once. With every flag still 0, no form opens
                                    ' and the counter is not touched.
                                    triangle13_5.Top = triangle13_2.Top
                                    triangle13_5.Left = triangle13_2.Left

                                    Exit Sub

                                End If

                            End If




                        End If

                    End If

                Next
            Next
        Next
        ' This runs only after a snap, since it looks for a placed piece exactly 30 pixels to the
        ' right of the snapped position.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & (c) & "_" & (d)
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' The "g" key reads the neighbour's edge that faces this piece's
                                ' right side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: with the piece snapped at Top 100, Left 230, only a
                                ' placed control at Top 100, Left 260 qualifies.
                                If triangle13_5.Left + 30 = ctrl2.Left And triangle13_5.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else
                                        triangle13_5.Top = triangle13_2.Top
                                        triangle13_5.Left = triangle13_2.Left
                                        triangle13_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If


                        End If

                    Next
                Next
            Next
        End If
        ' The last neighbour check looks directly below: same Left, Top 53 greater, using the "h"
        ' edge of that piece.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & (f) & "_" & (g)
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: with the piece at Top 100, Left 230, the control below
                                ' must sit at Top 153, Left 230.
                                If triangle13_5.Top + 53 = ctrl3.Top And triangle13_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh

                                        trh1 = 1

                                    Else
                                        triangle13_5.Top = triangle13_2.Top
                                        triangle13_5.Left = triangle13_2.Left
                                        triangle13_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If


                        End If

                    Next
                Next
            Next
        End If
        ' This overlap check scans the odd-suffix names (_1, _3, _5) and runs whether or not a
        ' snap happened. Any placed odd piece at exactly the same Top and Left sends this piece
        ' home.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & (h) & "_" & (i)
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            Dim test1 As Boolean
                            ' The name test stops the piece from matching itself. triangle13_5 has
                            ' an odd suffix and, once disabled by a snap, would always sit at its
                            ' own coordinates.
                            test1 = triangle13_5.Top = ctrl4.Top And triangle13_5.Left = ctrl4.Left And ctrl4.Name <> "triangle13_5"

                            If test1 = True Then
                                triangle13_5.Enabled = True
                                triangle13_5.Top = triangle13_2.Top
                                triangle13_5.Left = triangle13_2.Left
                                triangle13_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The form opens only after all checks have passed, so a rejected drop never shows a
        ' half-filled calculation.
        If trg1 = 1 Then
            Dim s1 As New calculseul

            ' Show is modeless and returns immediately, so the fields below are filled while the
            ' form is already on screen.
            s1.Show()
            ' Operation codes map to signs: 1 is "+", 2 is "-", 3 is "x", 4 is ":". Row one pairs
            ' the anchor's right edge with this piece's left number, chiffre1g.
            If operation = 1 Then
                s1.chiffre1.Text = chiffre2d
                s1.chiffre2.Text = chiffre1g

                s1.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' The operand that compares greater goes first. Example: chiffre2d = 5 and
                ' chiffre1g = 9 make 5 > 9 false, so the row reads 9 - 5.
                If chiffre2d > chiffre1g Then
                    s1.chiffre1.Text = chiffre2d
                    s1.chiffre2.Text = chiffre1g

                Else
                    s1.chiffre1.Text = chiffre1g
                    s1.chiffre2.Text = chiffre2d

                End If
                s1.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 falls in [1, 3) and Int gives 1
                ' or 2. A result of 1 keeps the neighbour's number first; 2 swaps the order.
                ' Randomize reseeds before every draw.
                Randomize() : mul = CInt(Int(2 * Rnd() + 1))
                If mul = 1 Then
                    s1.chiffre1.Text = chiffre2d
                    s1.chiffre2.Text = chiffre1g
                Else
                    s1.chiffre1.Text = chiffre1g
                    s1.chiffre2.Text = chiffre2d

                End If

                s1.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division orders its operands by the same comparison as subtraction.
                If chiffre2d > chiffre1g Then
                    s1.chiffre1.Text = chiffre2d
                    s1.chiffre2.Text = chiffre1g

                Else
                    s1.chiffre1.Text = chiffre1g
                    s1.chiffre2.Text = chiffre2d

                End If
                s1.signe1.Text = ":"

            End If
            ' Row two appears only when a right neighbour matched, pairing its "g" number
            ' chiffre3g with this piece's chiffre1d (7).
            If trd1 = 1 Then
                If operation = 1 Then
                    s1.chiffre3.Text = chiffre3g
                    s1.chiffre4.Text = chiffre1d
                    s1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        s1.chiffre3.Text = chiffre3g
                        s1.chiffre4.Text = chiffre1d

                    Else

                        s1.chiffre3.Text = chiffre1d
                        s1.chiffre4.Text = chiffre3g


                    End If
                    s1.signe2.Text = "-"

                ElseIf operation = 3 Then

                    Randomize() : mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        s1.chiffre3.Text = chiffre3g
                        s1.chiffre4.Text = chiffre1d

                    Else
                        s1.chiffre3.Text = chiffre1d
                        s1.chiffre4.Text = chiffre3g

                    End If

                    s1.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        s1.chiffre3.Text = chiffre3g
                        s1.chiffre4.Text = chiffre1d

                    Else

                        s1.chiffre3.Text = chiffre1d
                        s1.chiffre4.Text = chiffre3g

                    End If
                    s1.signe2.Text = ":"

                End If

            End If
            ' Row three pairs the lower neighbour's "h" number chiffre4h with this piece's
            ' chiffre1b (4).
            If trh1 = 1 Then
                If operation = 1 Then
                    s1.chiffre5.Text = chiffre4h
                    s1.chiffre6.Text = chiffre1b
                    s1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        s1.chiffre5.Text = chiffre4h
                        s1.chiffre6.Text = chiffre1b

                    Else

                        s1.chiffre5.Text = chiffre1b
                        s1.chiffre6.Text = chiffre4h
                    End If

                    s1.signe3.Text = "-"

                ElseIf operation = 3 Then

                    Randomize() : mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        s1.chiffre5.Text = chiffre4h
                        s1.chiffre6.Text = chiffre1b

                    Else
                        s1.chiffre5.Text = chiffre1b
                        s1.chiffre6.Text = chiffre4h

                    End If

                    s1.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        s1.chiffre5.Text = chiffre4h
                        s1.chiffre6.Text = chiffre1b

                    Else
                        s1.chiffre5.Text = chiffre1b
                        s1.chiffre6.Text = chiffre4h
                    End If

                    s1.signe3.Text = ":"

                End If
            End If
            ' Rows with no matching neighbour show "/" in every box, and their result field is
            ' disabled so it cannot be filled.
            If trd1 = 0 Then
                s1.chiffre3.Text = "/"
                s1.chiffre4.Text = "/"
                s1.resultat2.Text = "/"
                s1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                s1.chiffre5.Text = "/"
                s1.chiffre6.Text = "/"
                s1.resultat3.Text = "/"
                s1.resultat3.Enabled = False
            End If
            ' The total is disabled only when row one is the sole operation shown.
            If trd1 = 0 And trh1 = 0 Then
                s1.total.Text = "/"
                s1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand that is actually shown gets the prefix
            ' nombrechiffre followed by " x". Missing rows are left without it.
            If chiffremultiple = 1 Then
                s1.m1.Text = nombrechiffre & " x"
                s1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    s1.m3.Text = nombrechiffre & " x"
                    s1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    s1.m5.Text = nombrechiffre & " x"
                    s1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' The left-side anchor is tried only when no right-side anchor matched, so at most one of
        ' trg1 and trg2 is ever 1.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & (a) & "_" & (b)
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target is now 30 pixels to the left of ctrl. Example: ctrl
                                ' at Left 200 gives a target of 170, and Lefts from 160 to 180 are
                                ' accepted, with Top within 10 pixels.
                                If triangle13_5.Top - ctrl.Top <= 10 And triangle13_5.Top - ctrl.Top >= -10 And triangle13_5.Left - (ctrl.Left - 30) <= 10 And triangle13_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle13_5.Top = ctrl.Top
                                        triangle13_5.Left = ctrl.Left - 30
                                        triangle13_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not read anywhere
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        triangle13_5.Top = triangle13_2.Top
                                        triangle13_5.Left = triangle13_2.Left
                                        Exit Sub
                                    End If

                                End If


                            End If

                        End If

                    Next
                Next
            Next
            ' With the piece anchored on its right side, this checks for a placed control exactly
            ' 30 pixels to its left, using that control's "d" edge (colours 3 or 4).
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & (c) & "_" & (d)
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle13_5.Left - 30 = ctrl2.Left And triangle13_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else

                                            triangle13_5.Top = triangle13_2.Top
                                            triangle13_5.Left = triangle13_2.Left
                                            triangle13_5.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If


                            End If

                        Next
                    Next
                Next
            End If
            ' The check below the piece is the same as in the first attempt and writes the same
            ' chiffre4h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & (f) & "_" & (g)
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle13_5.Top + 53 = ctrl3.Top And triangle13_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle13_5.Top = triangle13_2.Top
                                            triangle13_5.Left = triangle13_2.Left
                                            triangle13_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If

                        Next
                    Next
                Next
            End If
            ' The same odd-suffix overlap check repeats for this attempt, with the same return to
            ' triangle13_2's spot.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & (h) & "_" & (i)
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle13_5.Top = ctrl4.Top And triangle13_5.Left = ctrl4.Left And ctrl4.Name <> "triangle13_5" Then
                                    triangle13_5.Enabled = True
                                    triangle13_5.Top = triangle13_2.Top
                                    triangle13_5.Left = triangle13_2.Left
                                    triangle13_5.Enabled = True

                                    Exit Sub
                                End If

                            End If

                        End If

                    Next
                Next
            Next
            ' Here the anchor sits to the right of the piece, so row one pairs the anchor's "g"
            ' number chiffre2g with this piece's right number chiffre1d (7).
            If trg2 = 1 Then
                Dim s2 As New calculseul

                s2.Show()
                If operation = 1 Then
                    s2.chiffre1.Text = chiffre2g
                    s2.chiffre2.Text = chiffre1d

                    s2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        s2.chiffre1.Text = chiffre2g
                        s2.chiffre2.Text = chiffre1d

                    Else
                        s2.chiffre1.Text = chiffre1d
                        s2.chiffre2.Text = chiffre2g

                    End If
                    s2.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize() : mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        s2.chiffre1.Text = chiffre2g
                        s2.chiffre2.Text = chiffre1d

                    Else
                        s2.chiffre1.Text = chiffre1d
                        s2.chiffre2.Text = chiffre2g


                    End If

                    s2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        s2.chiffre1.Text = chiffre2g
                        s2.chiffre2.Text = chiffre1d

                    Else
                        s2.chiffre1.Text = chiffre1d
                        s2.chiffre2.Text = chiffre2g


                    End If
                    s2.signe1.Text = ":"

                End If

                ' Row two pairs the left neighbour's "d" number chiffre3d with this piece's left
                ' number chiffre1g (9).
                If trd2 = 1 Then
                    If operation = 1 Then
                        s2.chiffre3.Text = chiffre3d
                        s2.chiffre4.Text = chiffre1g


                        s2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            s2.chiffre3.Text = chiffre3d
                            s2.chiffre4.Text = chiffre1g

                        Else
                            s2.chiffre3.Text = chiffre1g
                            s2.chiffre4.Text = chiffre3d


                        End If
                        s2.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize() : mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            s2.chiffre3.Text = chiffre3d
                            s2.chiffre4.Text = chiffre1g

                        Else
                            s2.chiffre3.Text = chiffre1g
                            s2.chiffre4.Text = chiffre3d


                        End If

                        s2.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            s2.chiffre3.Text = chiffre3d
                            s2.chiffre4.Text = chiffre1g

                        Else
                            s2.chiffre3.Text = chiffre1g
                            s2.chiffre4.Text = chiffre3d


                        End If
                        s2.signe2.Text = ":"

                    End If
                End If
                ' Row three again pairs chiffre4h from the piece below with chiffre1b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        s2.chiffre5.Text = chiffre4h
                        s2.chiffre6.Text = chiffre1b

                        s2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            s2.chiffre5.Text = chiffre4h
                            s2.chiffre6.Text = chiffre1b

                        Else
                            s2.chiffre5.Text = chiffre1b
                            s2.chiffre6.Text = chiffre4h


                        End If
                        s2.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize() : mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            s2.chiffre5.Text = chiffre4h
                            s2.chiffre6.Text = chiffre1b

                        Else
                            s2.chiffre5.Text = chiffre1b
                            s2.chiffre6.Text = chiffre4h


                        End If

                        s2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            s2.chiffre5.Text = chiffre4h
                            s2.chiffre6.Text = chiffre1b

                        Else
                            s2.chiffre5.Text = chiffre1b
                            s2.chiffre6.Text = chiffre4h


                        End If
                        s2.signe3.Text = ":"

                    End If
                End If
                ' Missing rows get the same "/" placeholders and disabled fields as in the first
                ' form.
                If trd2 = 0 Then
                    s2.chiffre3.Text = "/"
                    s2.chiffre4.Text = "/"
                    s2.resultat2.Text = "/"
                    s2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    s2.chiffre5.Text = "/"
                    s2.chiffre6.Text = "/"
                    s2.resultat3.Text = "/"
                    s2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    s2.total.Text = "/"
                    s2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    s2.m1.Text = nombrechiffre & " x"
                    s2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        s2.m3.Text = nombrechiffre & " x"
                        s2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        s2.m5.Text = nombrechiffre & " x"
                        s2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' The top-edge anchor is tried only when neither side anchor matched, so at most one of
        ' trg1, trg2 and trg3 can be 1.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2

                    triangle = "triangle" & (a) & "_" & (b)
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 makes the difference zero when the piece sits 53
                                ' pixels above ctrl. Example: ctrl at Top 300 gives an exact spot
                                ' of Top 247, and Tops from 237 to 257 are accepted, with Left
                                ' within 10 pixels of ctrl.Left.
                                If triangle13_5.Top - ctrl.Top + 53 <= 10 And triangle13_5.Top - ctrl.Top + 53 >= -10 And triangle13_5.Left - ctrl.Left <= 10 And triangle13_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        ' The piece snaps directly above the anchor, 53 pixels
                                        ' higher on the same Left.
                                        triangle13_5.Top = ctrl.Top - 53
                                        triangle13_5.Left = ctrl.Left
                                        triangle13_5.Enabled = False

                                        trg3 = 1

                                    Else
                                        triangle13_5.Top = triangle13_2.Top
                                        triangle13_5.Left = triangle13_2.Left

                                        Exit Sub
                                    End If

                                End If


                            End If

                        End If

                    Next
                Next
            Next
            ' The left-neighbour check uses the "d" edge and stores chiffre3d, as in the second
            ' attempt.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & (c) & "_" & (d)
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle13_5.Left - 30 = ctrl2.Left And triangle13_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else

                                            triangle13_5.Top = triangle13_2.Top
                                            triangle13_5.Left = triangle13_2.Left
                                            triangle13_5.Enabled = True

                                            Exit Sub

                                        End If

                                    End If
                                End If


                            End If

                        Next
                    Next
                Next
            End If
            ' The right-neighbour check uses the "g" edge with colours 2 or 4, stores chiffre3g
            ' and also sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & (f) & "_" & (g)
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle13_5.Left + 30 = ctrl3.Left And triangle13_5.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1
                                        Else
                                            triangle13_5.Top = triangle13_2.Top
                                            triangle13_5.Left = triangle13_2.Left
                                            triangle13_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check repeats once more before any form is built.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & (h) & "_" & (i)
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                Dim test1 As Boolean
                                test1 = triangle13_5.Top = ctrl4.Top And triangle13_5.Left = ctrl4.Left And ctrl4.Name <> "triangle13_5"

                                If test1 = True Then
                                    triangle13_5.Enabled = True
                                    triangle13_5.Top = triangle13_2.Top
                                    triangle13_5.Left = triangle13_2.Left
                                    triangle13_5.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one pairs the anchor's top-edge number chiffre2h with this piece's chiffre1b
            ' (4), since the anchor touches this piece's bottom edge.
            If trg3 = 1 Then
                Dim s3 As New calculseul

                s3.Show()
                If operation = 1 Then
                    s3.chiffre1.Text = chiffre2h
                    s3.chiffre2.Text = chiffre1b

                    s3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        s3.chiffre1.Text = chiffre2h
                        s3.chiffre2.Text = chiffre1b

                    Else
                        s3.chiffre1.Text = chiffre1b
                        s3.chiffre2.Text = chiffre2h

                    End If
                    s3.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Randomize() : mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        s3.chiffre1.Text = chiffre2h
                        s3.chiffre2.Text = chiffre1b

                    Else
                        s3.chiffre1.Text = chiffre1b
                        s3.chiffre2.Text = chiffre2h

                    End If

                    s3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        s3.chiffre1.Text = chiffre2h
                        s3.chiffre2.Text = chiffre1b

                    Else
                        s3.chiffre1.Text = chiffre1b
                        s3.chiffre2.Text = chiffre2h

                    End If
                    s3.signe1.Text = ":"

                End If

                ' Row two reads chiffre3d and pairs it with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        s3.chiffre3.Text = chiffre3d
                        s3.chiffre4.Text = chiffre1g


                        s3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            s3.chiffre3.Text = chiffre3d
                            s3.chiffre4.Text = chiffre1g

                        Else
                            s3.chiffre3.Text = chiffre1g
                            s3.chiffre4.Text = chiffre3d


                        End If
                        s3.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize() : mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            s3.chiffre3.Text = chiffre3d
                            s3.chiffre4.Text = chiffre1g

                        Else
                            s3.chiffre3.Text = chiffre1g
                            s3.chiffre4.Text = chiffre3d


                        End If

                        s3.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            s3.chiffre3.Text = chiffre3d
                            s3.chiffre4.Text = chiffre1g

                        Else
                            s3.chiffre3.Text = chiffre1g
                            s3.chiffre4.Text = chiffre3d


                        End If
                        s3.signe2.Text = ":"

                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        s3.chiffre5.Text = chiffre4h
                        s3.chiffre6.Text = chiffre1b

                        s3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            s3.chiffre5.Text = chiffre4h
                            s3.chiffre6.Text = chiffre1b

                        Else
                            s3.chiffre5.Text = chiffre1b
                            s3.chiffre6.Text = chiffre4h


                        End If
                        s3.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Randomize() : mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            s3.chiffre5.Text = chiffre4h
                            s3.chiffre6.Text = chiffre1b

                        Else
                            s3.chiffre5.Text = chiffre1b
                            s3.chiffre6.Text = chiffre4h


                        End If

                        s3.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            s3.chiffre5.Text = chiffre4h
                            s3.chiffre6.Text = chiffre1b

                        Else
                            s3.chiffre5.Text = chiffre1b
                            s3.chiffre6.Text = chiffre4h


                        End If
                        s3.signe3.Text = ":"

                    End If
                End If
                ' Missing rows are filled with "/" and disabled, as in the other two forms.
                If trd3 = 0 Then
                    s3.chiffre3.Text = "/"
                    s3.chiffre4.Text = "/"
                    s3.resultat2.Text = "/"
                    s3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    s3.chiffre5.Text = "/"
                    s3.chiffre6.Text = "/"
                    s3.resultat3.Text = "/"
                    s3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    s3.total.Text = "/"
                    s3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    s3.m1.Text = nombrechiffre & " x"
                    s3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        s3.m3.Text = nombrechiffre & " x"
                        s3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        s3.m5.Text = nombrechiffre & " x"
                        s3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' The counter rises by exactly one per successful drop, however many edges matched.
        ' compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' With no anchor found, the piece goes back to triangle13_2's position. This covers
        ' releases far from any placed piece, which never reached an Exit Sub above.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle13_5.Top = triangle13_2.Top
            triangle13_5.Left = triangle13_2.Left
        End If

    End Sub


End Class
