' Handles the mouse release of one triangular piece on a board of controls named
' "triangle<n>_<k>": it snaps the piece beside an already placed piece and checks that the
' touching sides match. Placement is tried in three ways, each only if the earlier ones found
' nothing. The piece can go to the right of a placed piece, to its left, or below it. Each way
' then looks for further neighbours at exact offsets and checks that the spot is not already
' taken. A mismatch or overlap sends the piece back to triangle4_1's position and exits. A success
' opens a calculseul form with up to three arithmetic exercises and raises the placement counter.
' The method works through names it does not declare: the tr* flags, the chiffre* values, and
' couleur1/couleur and chiffre, which are set before couleur_triangle and chiffrage are called and
' read after them.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    Private Sub triangle4_2_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle4_2.MouseUpEvent
        ' Button 2 swaps the visible piece to triangle4_3, and button 1 ends the drag. The placement
        ' checks below do not run after a right release.
        If e.button = 2 Then
            triangle4_2.Visible = False
            triangle4_3.Visible = True
            triangle4_3.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; a release with any button other than 1 or 2 still
        ' runs every placement check below but leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed values this piece brings to the exercises. In all three branches chiffre1g is
        ' paired with a neighbour's "d" value, chiffre1d with a neighbour's "g" value, and
        ' chiffre1h with a neighbour's "b" value.
        chiffre1g = 8
        chiffre1d = 6
        chiffre1h = 1

        ' First way: place the piece to the right of a placed piece. Only odd suffixes 1, 3 and 5
        ' are scanned for 61 bases, so this piece's own control, triangle4_2, is never a candidate
        ' here. Each name is matched by walking Panel1.Controls.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.name = triangle Then
                        ' Disabled controls count as placed pieces. The drop is considered only
                        ' while the piece's top is above socle1.top minus one triangle height. For
                        ' example, with socle1.top = 500 and a height of 53, the top must be below
                        ' 447.
                        If ctrl.enabled = False And triangle4_2.top < (socle1.top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle", and the
                            ' length 12 only caps the rest. For "triangle12_3" this gives
                            ' "coul12_3d". couleur is read right after couleur_triangle runs on
                            ' that name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window of ±10 pixels on each axis around the spot 30 px right
                            ' of the candidate. For example, a candidate at left 100, top 200 and
                            ' a drop at left 137, top 195 give dx = 137 − 130 = 7 and dy = −5, so
                            ' the piece snaps.
                            If triangle4_2.top - ctrl.top <= 10 And triangle4_2.top - ctrl.top >= -10 And triangle4_2.left - (ctrl.left + 30) <= 10 And triangle4_2.left - (ctrl.left + 30) >= -10 Then
                                ' The candidate's "d" side must report couleur 1 or 4. Any other
                                ' value rejects the drop outright, even though the position
                                ' matched.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called after chiffre is set, and its result is
                                    ' read back from chiffred. It is kept as the first operand of
                                    ' this branch's first exercise.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is what lets the neighbour and
                                    ' overlap checks below use strict equality instead of a
                                    ' tolerance window.
                                    triangle4_2.top = ctrl.top
                                    triangle4_2.left = ctrl.left + 30
                                    ' Disabling the piece puts it into the set of placed pieces
                                    ' that these scans look for. The failure paths after this
                                    ' point re-enable it for that reason.
                                    triangle4_2.enabled = False
                                    trg1 = 1
                                Else
                                    ' On a side mismatch the piece returns to triangle4_1's
                                    ' position and the release ends with no popup and no count.
                                    ' Enabled is not touched here because this pass has not
                                    ' disabled it yet.
                                    triangle4_2.top = triangle4_1.Top
                                    triangle4_2.left = triangle4_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the piece snapped, look for a placed piece exactly 30 px to its right on the same
        ' top. That piece's "g" side must report couleur 2 or 4.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.name = triangle2 Then
                            If ctrl2.enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is used because the piece was just snapped, so a
                                ' neighbour laid out on the same 30 px grid lines up to the pixel.
                                If triangle4_2.left + 30 = ctrl2.left And triangle4_2.top = ctrl2.top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch with the second neighbour undoes the whole
                                        ' placement: the piece moves back, is enabled again and
                                        ' the method exits before the popup.
                                        triangle4_2.top = triangle4_1.Top
                                        triangle4_2.left = triangle4_1.Left
                                        triangle4_2.enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third-row check: a placed piece exactly 53 px above, in the same column, whose "b" side
        ' must report couleur 3 or 4. For example, a piece at top 200 needs that neighbour at top
        ' 147.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.name = triangle3 Then
                            If ctrl3.enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle4_2.top - 53 = ctrl3.top And triangle4_2.left = ctrl3.left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' As with the side neighbour, a mismatch here sends the
                                        ' piece back, re-enables it and exits, discarding trg1 and
                                        ' trd1.
                                        triangle4_2.top = triangle4_1.Top
                                        triangle4_2.left = triangle4_1.Left
                                        triangle4_2.enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check over even suffixes 2, 4 and 6. If another placed even piece already sits
        ' at exactly this piece's top and left, the drop is undone. The name test skips
        ' triangle4_2 itself, which is now disabled and would otherwise always match.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.name = triangle4 Then
                        If ctrl4.enabled = False Then
                            If triangle4_2.top = ctrl4.top And triangle4_2.left = ctrl4.left And ctrl4.name <> "triangle4_2" Then
                                triangle4_2.enabled = True
                                triangle4_2.top = triangle4_1.Top
                                triangle4_2.left = triangle4_1.Left
                                ' Enabled is set True both before and after the move, so the piece
                                ' ends up enabled whichever line is kept.
                                triangle4_2.enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Success for the first way. A new calculseul is created and shown for every successful
        ' drop, and its rows are filled only after Show.
        If trg1 = 1 Then
            Dim seul As New calculseul
            seul.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' The operation code picks the sign: 1 "+", 2 "-", 3 "x", 4 ":". For "-" and ":" the
            ' value that compares greater with > goes first. For example, chiffre2d = 3 and
            ' chiffre1g = 8 under operation 2 show 8 - 3.
            If operation = 1 Then
                seul.chiffre1.Text = chiffre2d
                seul.chiffre2.Text = chiffre1g
                seul.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    seul.chiffre1.Text = chiffre2d
                    seul.chiffre2.Text = chiffre1g
                Else
                    seul.chiffre1.Text = chiffre1g
                    seul.chiffre2.Text = chiffre2d
                End If
                seul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Int(2 * Rnd() + 1) can only give 1 or 2
                ' because Rnd returns values in [0, 1), so the operand order of a product is a
                ' coin toss.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    seul.chiffre1.Text = chiffre2d
                    seul.chiffre2.Text = chiffre1g
                Else
                    seul.chiffre1.Text = chiffre1g
                    seul.chiffre2.Text = chiffre2d
                End If
                seul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    seul.chiffre1.Text = chiffre2d
                    seul.chiffre2.Text = chiffre1g
                Else
                    seul.chiffre1.Text = chiffre1g
                    seul.chiffre2.Text = chiffre2d
                End If
                seul.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbour matched. It pairs that
            ' neighbour's "g" value with this piece's chiffre1d, using the same ordering rules by
            ' operation.
            If trd1 = 1 Then
                If operation = 1 Then
                    seul.chiffre3.Text = chiffre3g
                    seul.chiffre4.Text = chiffre1d
                    seul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        seul.chiffre3.Text = chiffre3g
                        seul.chiffre4.Text = chiffre1d
                    Else
                        seul.chiffre3.Text = chiffre1d
                        seul.chiffre4.Text = chiffre3g
                    End If
                    seul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        seul.chiffre3.Text = chiffre3g
                        seul.chiffre4.Text = chiffre1d
                    Else
                        seul.chiffre3.Text = chiffre1d
                        seul.chiffre4.Text = chiffre3g
                    End If
                    seul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        seul.chiffre3.Text = chiffre3g
                        seul.chiffre4.Text = chiffre1d
                    Else
                        seul.chiffre3.Text = chiffre1d
                        seul.chiffre4.Text = chiffre3g
                    End If
                    seul.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when the neighbour above matched. It pairs its "b" value with
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    seul.chiffre5.Text = chiffre4b
                    seul.chiffre6.Text = chiffre1h
                    seul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        seul.chiffre5.Text = chiffre4b
                        seul.chiffre6.Text = chiffre1h
                    Else
                        seul.chiffre5.Text = chiffre1h
                        seul.chiffre6.Text = chiffre4b
                    End If
                    seul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        seul.chiffre5.Text = chiffre4b
                        seul.chiffre6.Text = chiffre1h
                    Else
                        seul.chiffre5.Text = chiffre1h
                        seul.chiffre6.Text = chiffre4b
                    End If
                    seul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        seul.chiffre5.Text = chiffre4b
                        seul.chiffre6.Text = chiffre1h
                    Else
                        seul.chiffre5.Text = chiffre1h
                        seul.chiffre6.Text = chiffre4b
                    End If
                    seul.signe3.Text = ":"
                End If
            End If
            ' Rows without a matched neighbour get "/" in both operands and the result box, and
            ' the result box is disabled so it takes no entry.
            If trd1 = 0 Then
                seul.chiffre3.Text = "/"
                seul.chiffre4.Text = "/"
                seul.resultat2.Text = "/"
                seul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                seul.chiffre5.Text = "/"
                seul.chiffre6.Text = "/"
                seul.resultat3.Text = "/"
                seul.resultat3.Enabled = False
            End If
            ' The total box is only meaningful with at least two rows. When neither extra
            ' neighbour matched, it is also shown as "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                seul.total.Text = "/"
                seul.total.Enabled = False
            End If
            ' With chiffremultiple = 1 each used operand gets a "<nombrechiffre> x" prefix label.
            ' For example, nombrechiffre = 10 gives "10 x". Labels for unused rows stay untouched.
            If chiffremultiple = 1 Then
                seul.m1.Text = nombrechiffre & " x"
                seul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    seul.m3.Text = nombrechiffre & " x"
                    seul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    seul.m5.Text = nombrechiffre & " x"
                    seul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second way, tried only when the first found no match: place the piece 30 px to the left
        ' of a placed piece. That piece's "g" side must report couleur 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.name = triangle Then
                            If ctrl.enabled = False And triangle4_2.top < (socle1.top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same ±10 pixel window, now centred 30 px left of the candidate.
                                ' For example, a candidate at left 100 accepts drop lefts from 60
                                ' to 80.
                                If triangle4_2.top - ctrl.top <= 10 And triangle4_2.top - ctrl.top >= -10 And triangle4_2.left - (ctrl.left - 30) <= 10 And triangle4_2.left - (ctrl.left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle4_2.top = ctrl.top
                                        triangle4_2.left = ctrl.left - 30
                                        triangle4_2.enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this branch, and nothing in
                                        ' this method reads it back.
                                        gauche = 1
                                    Else
                                        triangle4_2.top = triangle4_1.Top
                                        triangle4_2.left = triangle4_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The side neighbour for this way sits exactly 30 px to the left of the snapped piece,
            ' and its "d" side must report couleur 1 or 4. Its value is stored in chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle4_2.left - 30 = ctrl2.left And triangle4_2.top = ctrl2.top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle4_2.top = triangle4_1.Top
                                            triangle4_2.left = triangle4_1.Left
                                            triangle4_2.enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The third-row check is the same as in the first way: a piece exactly 53 px above
            ' with couleur 3 or 4 on its "b" side. It reuses chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle4_2.top - 53 = ctrl3.top And triangle4_2.left = ctrl3.left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle4_2.top = triangle4_1.Top
                                            triangle4_2.left = triangle4_1.Left
                                            triangle4_2.enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check is repeated after this placement because this way snaps the piece
            ' to a different spot than the first.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.enabled = False Then
                                If triangle4_2.top = ctrl4.top And triangle4_2.left = ctrl4.left And ctrl4.name <> "triangle4_2" Then
                                    triangle4_2.enabled = True
                                    triangle4_2.top = triangle4_1.Top
                                    triangle4_2.left = triangle4_1.Left
                                    triangle4_2.enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The popup for the second way pairs chiffre2g with chiffre1d in row 1, chiffre3d with
            ' chiffre1g in row 2, and chiffre4b with chiffre1h in row 3.
            If trg2 = 1 Then
                Dim seul2 As New calculseul
                seul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                ' Same sign and ordering rules as in the first popup. Only the operands differ,
                ' because the piece touched the other side of its neighbour.
                If operation = 1 Then
                    seul2.chiffre1.Text = chiffre2g
                    seul2.chiffre2.Text = chiffre1d
                    seul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        seul2.chiffre1.Text = chiffre2g
                        seul2.chiffre2.Text = chiffre1d
                    Else
                        seul2.chiffre1.Text = chiffre1d
                        seul2.chiffre2.Text = chiffre2g
                    End If
                    seul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        seul2.chiffre1.Text = chiffre2g
                        seul2.chiffre2.Text = chiffre1d
                    Else
                        seul2.chiffre1.Text = chiffre1d
                        seul2.chiffre2.Text = chiffre2g
                    End If
                    seul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        seul2.chiffre1.Text = chiffre2g
                        seul2.chiffre2.Text = chiffre1d
                    Else
                        seul2.chiffre1.Text = chiffre1d
                        seul2.chiffre2.Text = chiffre2g
                    End If
                    seul2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        seul2.chiffre3.Text = chiffre3d
                        seul2.chiffre4.Text = chiffre1g
                        seul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            seul2.chiffre3.Text = chiffre3d
                            seul2.chiffre4.Text = chiffre1g
                        Else
                            seul2.chiffre3.Text = chiffre1g
                            seul2.chiffre4.Text = chiffre3d
                        End If
                        seul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            seul2.chiffre3.Text = chiffre3d
                            seul2.chiffre4.Text = chiffre1g
                        Else
                            seul2.chiffre3.Text = chiffre1g
                            seul2.chiffre4.Text = chiffre3d
                        End If
                        seul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            seul2.chiffre3.Text = chiffre3d
                            seul2.chiffre4.Text = chiffre1g
                        Else
                            seul2.chiffre3.Text = chiffre1g
                            seul2.chiffre4.Text = chiffre3d
                        End If
                        seul2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        seul2.chiffre5.Text = chiffre4b
                        seul2.chiffre6.Text = chiffre1h
                        seul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            seul2.chiffre5.Text = chiffre4b
                            seul2.chiffre6.Text = chiffre1h
                        Else
                            seul2.chiffre5.Text = chiffre1h
                            seul2.chiffre6.Text = chiffre4b
                        End If
                        seul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            seul2.chiffre5.Text = chiffre4b
                            seul2.chiffre6.Text = chiffre1h
                        Else
                            seul2.chiffre5.Text = chiffre1h
                            seul2.chiffre6.Text = chiffre4b
                        End If
                        seul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            seul2.chiffre5.Text = chiffre4b
                            seul2.chiffre6.Text = chiffre1h
                        Else
                            seul2.chiffre5.Text = chiffre1h
                            seul2.chiffre6.Text = chiffre4b
                        End If
                        seul2.signe3.Text = ":"
                    End If
                End If
                ' The unmatched-row handling matches the first popup: "/" in the operands and
                ' result, the boxes disabled, and the total disabled when both extra rows are
                ' missing.
                If trd2 = 0 Then
                    seul2.chiffre3.Text = "/"
                    seul2.chiffre4.Text = "/"
                    seul2.resultat2.Text = "/"
                    seul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    seul2.chiffre5.Text = "/"
                    seul2.chiffre6.Text = "/"
                    seul2.resultat3.Text = "/"
                    seul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    seul2.total.Text = "/"
                    seul2.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    seul2.m1.Text = nombrechiffre & " x"
                    seul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        seul2.m3.Text = nombrechiffre & " x"
                        seul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        seul2.m5.Text = nombrechiffre & " x"
                        seul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third way, tried only when neither side placement matched: place the piece directly
        ' below a placed piece. That piece's "b" side must report couleur 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.name = triangle Then
                            If ctrl.enabled = False And triangle4_2.top < (socle1.top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Window of ±10 px around the spot 53 px below the candidate. For
                                ' example, a candidate at top 147, left 100 and a drop at top 205,
                                ' left 96 give dy = 205 − 147 − 53 = 5 and dx = −4, so the piece
                                ' snaps to top 200, left 100.
                                If triangle4_2.top - ctrl.top - 53 <= 10 And triangle4_2.top - ctrl.top - 53 >= -10 And triangle4_2.left - ctrl.left <= 10 And triangle4_2.left - ctrl.left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle4_2.top = ctrl.top + 53
                                        triangle4_2.left = ctrl.left
                                        triangle4_2.enabled = False
                                        trg3 = 1
                                    Else
                                        triangle4_2.top = triangle4_1.Top
                                        triangle4_2.left = triangle4_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After snapping below, the side neighbour is looked for exactly 30 px to the left,
            ' needing couleur 1 or 4 on its "d" side.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle4_2.left - 30 = ctrl2.left And triangle4_2.top = ctrl2.top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle4_2.top = triangle4_1.Top
                                            triangle4_2.left = triangle4_1.Left
                                            triangle4_2.enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This way's row-3 neighbour is not above the piece but exactly 30 px to its right, on
            ' its "g" side (couleur 2 or 4). It is flagged with trh3 and stored in chiffre4g.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle4_2.left + 30 = ctrl3.left And triangle4_2.top = ctrl3.top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle4_2.top = triangle4_1.Top
                                            triangle4_2.left = triangle4_1.Left
                                            triangle4_2.enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap check for the spot reached by the third way, with the same exclusion of the
            ' piece's own name.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.enabled = False Then
                                If triangle4_2.top = ctrl4.top And triangle4_2.left = ctrl4.left And ctrl4.name <> "triangle4_2" Then
                                    triangle4_2.enabled = True
                                    triangle4_2.top = triangle4_1.Top
                                    triangle4_2.left = triangle4_1.Left
                                    triangle4_2.enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The popup for the third way pairs chiffre2b with chiffre1h, chiffre3d with
            ' chiffre1g, and chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim seul3 As New calculseul
                seul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    seul3.chiffre1.Text = chiffre2b
                    seul3.chiffre2.Text = chiffre1h
                    seul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        seul3.chiffre1.Text = chiffre2b
                        seul3.chiffre2.Text = chiffre1h
                    Else
                        seul3.chiffre1.Text = chiffre1h
                        seul3.chiffre2.Text = chiffre2b
                    End If
                    seul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        seul3.chiffre1.Text = chiffre2b
                        seul3.chiffre2.Text = chiffre1h
                    Else
                        seul3.chiffre1.Text = chiffre1h
                        seul3.chiffre2.Text = chiffre2b
                    End If
                    seul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        seul3.chiffre1.Text = chiffre2b
                        seul3.chiffre2.Text = chiffre1h
                    Else
                        seul3.chiffre1.Text = chiffre1h
                        seul3.chiffre2.Text = chiffre2b
                    End If
                    seul3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        seul3.chiffre3.Text = chiffre3d
                        seul3.chiffre4.Text = chiffre1g
                        seul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            seul3.chiffre3.Text = chiffre3d
                            seul3.chiffre4.Text = chiffre1g
                        Else
                            seul3.chiffre3.Text = chiffre1g
                            seul3.chiffre4.Text = chiffre3d
                        End If
                        seul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            seul3.chiffre3.Text = chiffre3d
                            seul3.chiffre4.Text = chiffre1g
                        Else
                            seul3.chiffre3.Text = chiffre1g
                            seul3.chiffre4.Text = chiffre3d
                        End If
                        seul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            seul3.chiffre3.Text = chiffre3d
                            seul3.chiffre4.Text = chiffre1g
                        Else
                            seul3.chiffre3.Text = chiffre1g
                            seul3.chiffre4.Text = chiffre3d
                        End If
                        seul3.signe2.Text = ":"
                    End If
                End If
                ' Row 3 here uses the right-hand neighbour's value (chiffre4g) against chiffre1d,
                ' unlike the first two ways, where row 3 comes from the piece above.
                If trh3 = 1 Then
                    If operation = 1 Then
                        seul3.chiffre5.Text = chiffre4g
                        seul3.chiffre6.Text = chiffre1d
                        seul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            seul3.chiffre5.Text = chiffre4g
                            seul3.chiffre6.Text = chiffre1d
                        Else
                            seul3.chiffre5.Text = chiffre1d
                            seul3.chiffre6.Text = chiffre4g
                        End If
                        seul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            seul3.chiffre5.Text = chiffre4g
                            seul3.chiffre6.Text = chiffre1d
                        Else
                            seul3.chiffre5.Text = chiffre1d
                            seul3.chiffre6.Text = chiffre4g
                        End If
                        seul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            seul3.chiffre5.Text = chiffre4g
                            seul3.chiffre6.Text = chiffre1d
                        Else
                            seul3.chiffre5.Text = chiffre1d
                            seul3.chiffre6.Text = chiffre4g
                        End If
                        seul3.signe3.Text = ":"
                    End If
                End If
                If trd3 = 0 Then
                    seul3.chiffre3.Text = "/"
                    seul3.chiffre4.Text = "/"
                    seul3.resultat2.Text = "/"
                    seul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    seul3.chiffre5.Text = "/"
                    seul3.chiffre6.Text = "/"
                    seul3.resultat3.Text = "/"
                    seul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    seul3.total.Text = "/"
                    seul3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    seul3.m1.Text = nombrechiffre & " x"
                    seul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        seul3.m3.Text = nombrechiffre & " x"
                        seul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        seul3.m5.Text = nombrechiffre & " x"
                        seul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' When no way snapped the piece, it returns to triangle4_1's position. Paths that failed a
        ' colour or overlap check have already exited before this point.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle4_2.top = triangle4_1.Top
            triangle4_2.left = triangle4_1.Left
        End If
        ' The counter rises by one per successful release and is shown in compteur. Only releases
        ' that reached a popup get here with a flag set, because every rejection exits earlier.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
