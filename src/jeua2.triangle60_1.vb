' Handles the release of the draggable tile triangle60_1 on Panel1 and decides whether it can be
' placed. A right click swaps it for its twin triangle60_2. Otherwise three placements are tried
' in order: just to the right of a placed even-suffixed tile, just to its left, or directly above
' it. The first one that matches is used. A match is checked against the colour codes read through
' couleur_triangle, and the values read through chiffrage are collected from exactly adjacent
' neighbours. The drop is refused if a placed odd-suffixed tile already sits at the same spot;
' otherwise a calculseul form is opened with up to three operations and compteurtriangle is
' increased. Everything is passed through form-level fields: couleur1 is set before each
' couleur_triangle call and couleur is tested after it, chiffre is set before each chiffrage call
' and chiffred, chiffreg or chiffreh is read after it, and any rejection moves triangle60_1 back
' to triangle60_2's position.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle60_1. The three placement branches exclude
    ''' each other through the trg flags, so a successful drop opens exactly one calculseul window.
    ''' Any rejected drop moves the tile back to triangle60_2's position and leaves the handler
    ''' before the counter is touched.
    ''' </summary>
    Private Sub triangle60_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle60_1.MouseUpEvent
        ' One calculseul window per placement kind: verifpetittriangle for a tile set to the right
        ' of a placed tile, verifdemitriangle for one set to its left, and verifgrostriangle for
        ' one set above it.
        Dim verifpetittriangle As calculseul
        Dim verifgrostriangle As calculseul
        Dim verifdemitriangle As calculseul
        ' A right click swaps this tile for triangle60_2 and brings that one to the front so it is
        ' drawn above the tiles it overlaps. The rest of the handler does not run on triangle60_1.
        If e.button = 2 Then
            triangle60_1.Visible = False
            triangle60_2.Visible = True
            triangle60_2.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown. Other buttons apart from 2, such as the
        ' middle button, leave it as it is but still go through all the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The flags are form-level fields, so they are reset on every drop; otherwise values left
        ' from the previous drop would steer the branches. trg marks an anchor match, trd a second
        ' sideways neighbour and trh a tile below; they feed rows one, two and three of the
        ' calculseul form.
        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0
        ' Fixed values for triangle60_1's own sides. chiffre1g and chiffre1d are paired with the
        ' values read from sideways neighbours, and chiffre1b with the value of the tile found
        ' below.
        chiffre1g = 2 : chiffre1d = 7 : chiffre1b = 5
        ' First branch: look for a placed tile that triangle60_1 was dropped just to the right of.
        ' Only tiles with suffix 2, 4 or 6 are candidate anchors.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' Names are built as "triangle" & a & "_" & b, so a 12 and b 4 give
                ' "triangle12_4". All 183 names are tried against every control in Panel1, and a
                ' name with no control is simply skipped.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A tile counts only when it is disabled and its Top is less than
                        ' socle1.Top minus one tile height. For example, with socle1.Top 500 and a
                        ' height of 53, a tile at Top 447 or further down is not an anchor.
                        If Not (ctrl.Enabled) And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-letter prefix "triangle", so
                            ' "triangle12_4" yields "coul12_4d". The length 12 only caps the copy.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Accepts a drop within 10 pixels either way of the slot 30 pixels
                            ' right of the anchor. Example: an anchor at Top 200, Left 100 and a
                            ' drop at Top 207, Left 122 give 7 and -8, both in range, so the tile
                            ' snaps to Top 200, Left 130.
                            If (triangle60_1.Top - ctrl.Top <= 10 And triangle60_1.Top - ctrl.Top >= -10) And
                                 (triangle60_1.Left - (ctrl.Left + 30) <= 10 And triangle60_1.Left - (ctrl.Left + 30) >= -10) Then
                                ' On an anchor's d side any code from 1 to 4 is accepted; any
                                ' other value rejects the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffrage is given the same "coul..d" name as the colour
                                    ' lookup, so the value read belongs to the same side of the
                                    ' same tile.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffre2d is the anchor's operand for row one of the form,
                                    ' paired with chiffre1g.
                                    chiffre2d = chiffred
                                    ' Snaps to the exact slot and disables the tile, so it is
                                    ' treated like the disabled tiles this handler searches as
                                    ' placed.
                                    triangle60_1.Top = ctrl.Top
                                    triangle60_1.Left = ctrl.Left + 30
                                    triangle60_1.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejected colour sends the tile back to triangle60_2's
                                    ' position, and nothing else runs.
                                    triangle60_1.Top = triangle60_2.Top
                                    triangle60_1.Left = triangle60_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With an anchor found, look for a placed even tile exactly 30 pixels further right on the
        ' same Top. This search needs exact equality and has no socle1 limit; it relies on the
        ' tile having just been snapped to exact coordinates.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If Not (ctrl2.Enabled) Then
                                ' For the neighbour on the right, the g colour key and the
                                ' chiffreg value are used.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If (triangle60_1.Left + 30 = ctrl2.Left) And (triangle60_1.Top = ctrl2.Top) Then
                                    ' A g side accepts only codes 3 and 4, against 1 to 4 on a d
                                    ' side. A neighbour present with any other code undoes the
                                    ' whole placement.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds row two of the form, paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Undo: the tile goes back to triangle60_2's position and
                                        ' is re-enabled, because the anchor step had disabled it.
                                        ' The counter and the form are skipped.
                                        triangle60_1.Top = triangle60_2.Top
                                        triangle60_1.Left = triangle60_2.Left
                                        triangle60_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Then look for a placed even tile directly below, 53 pixels down at the same Left.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If Not (ctrl3.Enabled) Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: triangle60_1 snapped to Top 200, Left 130 matches a
                                ' tile at Top 253, Left 130.
                                If (triangle60_1.Top + 53 = ctrl3.Top) And (triangle60_1.Left = ctrl3.Left) Then
                                    ' An h side accepts only codes 2 and 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h feeds row three, paired with chiffre1b.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle60_1.Top = triangle60_2.Top
                                        triangle60_1.Left = triangle60_2.Left
                                        triangle60_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check: a placed tile with suffix 1, 3 or 5 at exactly this position sends
        ' triangle60_1 back. It also runs when trg1 is 0, so an unsnapped drop lying exactly on
        ' such a tile ends the handler here, before the other branches are tried.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If Not (ctrl4.Enabled) Then
                            ' The name test keeps triangle60_1, now disabled at its snapped spot,
                            ' from matching itself.
                            If (triangle60_1.Top = ctrl4.Top) And (triangle60_1.Left = ctrl4.Left) And Not (ctrl4.Name = "triangle60_1") Then
                                triangle60_1.Enabled = True
                                triangle60_1.Top = triangle60_2.Top
                                triangle60_1.Left = triangle60_2.Left
                                triangle60_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Opens the window first and then fills it row by row. operation selects the sign: 1 "+",
        ' 2 "-", 3 "x", 4 ":". Any other value writes no operands or signs, only the "/"
        ' placeholders further down.
        If trg1 = 1 Then
            verifpetittriangle = New calculseul
            verifpetittriangle.Show()
            ' For "+" the anchor's value always comes first.
            If operation = 1 Then
                verifpetittriangle.chiffre1.Text = chiffre2d
                verifpetittriangle.chiffre2.Text = chiffre1g
                verifpetittriangle.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" the operand that compares greater goes first. For example, chiffre2d 9
                ' against chiffre1g 2 shows 9 - 2, while chiffre2d 1 shows 2 - 1.
                If chiffre2d > chiffre1g Then
                    verifpetittriangle.chiffre1.Text = chiffre2d
                    verifpetittriangle.chiffre2.Text = chiffre1g
                Else
                    verifpetittriangle.chiffre1.Text = chiffre1g
                    verifpetittriangle.chiffre2.Text = chiffre2d
                End If
                verifpetittriangle.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For "x" the operand order is random. Rnd returns a value in [0, 1), so Int(2 *
                ' Rnd() + 1) is 1 or 2; Rnd 0.7 gives Int(2.4) = 2, which puts chiffre1g first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    verifpetittriangle.chiffre1.Text = chiffre2d
                    verifpetittriangle.chiffre2.Text = chiffre1g
                Else
                    verifpetittriangle.chiffre1.Text = chiffre1g
                    verifpetittriangle.chiffre2.Text = chiffre2d
                End If
                verifpetittriangle.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    verifpetittriangle.chiffre1.Text = chiffre2d
                    verifpetittriangle.chiffre2.Text = chiffre1g
                Else
                    verifpetittriangle.chiffre1.Text = chiffre1g
                    verifpetittriangle.chiffre2.Text = chiffre2d
                End If
                verifpetittriangle.signe1.Text = ":"
            End If
            ' Row two is filled only when a right-hand neighbour was accepted; the four operation
            ' cases mirror row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    verifpetittriangle.chiffre3.Text = chiffre3g
                    verifpetittriangle.chiffre4.Text = chiffre1d
                    verifpetittriangle.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        verifpetittriangle.chiffre3.Text = chiffre3g
                        verifpetittriangle.chiffre4.Text = chiffre1d
                    Else
                        verifpetittriangle.chiffre3.Text = chiffre1d
                        verifpetittriangle.chiffre4.Text = chiffre3g
                    End If
                    verifpetittriangle.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        verifpetittriangle.chiffre3.Text = chiffre3g
                        verifpetittriangle.chiffre4.Text = chiffre1d
                    Else
                        verifpetittriangle.chiffre3.Text = chiffre1d
                        verifpetittriangle.chiffre4.Text = chiffre3g
                    End If
                    verifpetittriangle.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        verifpetittriangle.chiffre3.Text = chiffre3g
                        verifpetittriangle.chiffre4.Text = chiffre1d
                    Else
                        verifpetittriangle.chiffre3.Text = chiffre1d
                        verifpetittriangle.chiffre4.Text = chiffre3g
                    End If
                    verifpetittriangle.signe2.Text = ":"
                End If
            End If
            ' Row three is filled only when a tile below was accepted, using chiffre4h against
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    verifpetittriangle.chiffre5.Text = chiffre4h
                    verifpetittriangle.chiffre6.Text = chiffre1b
                    verifpetittriangle.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        verifpetittriangle.chiffre5.Text = chiffre4h
                        verifpetittriangle.chiffre6.Text = chiffre1b
                    Else
                        verifpetittriangle.chiffre5.Text = chiffre1b
                        verifpetittriangle.chiffre6.Text = chiffre4h
                    End If
                    verifpetittriangle.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        verifpetittriangle.chiffre5.Text = chiffre4h
                        verifpetittriangle.chiffre6.Text = chiffre1b
                    Else
                        verifpetittriangle.chiffre5.Text = chiffre1b
                        verifpetittriangle.chiffre6.Text = chiffre4h
                    End If
                    verifpetittriangle.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        verifpetittriangle.chiffre5.Text = chiffre4h
                        verifpetittriangle.chiffre6.Text = chiffre1b
                    Else
                        verifpetittriangle.chiffre5.Text = chiffre1b
                        verifpetittriangle.chiffre6.Text = chiffre4h
                    End If
                    verifpetittriangle.signe3.Text = ":"
                End If
            End If
            ' A row without a neighbour shows "/" in both operand boxes and in its result box, and
            ' that result box is disabled.
            If trd1 = 0 Then
                verifpetittriangle.chiffre3.Text = "/"
                verifpetittriangle.chiffre4.Text = "/"
                verifpetittriangle.resultat2.Text = "/"
                verifpetittriangle.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                verifpetittriangle.chiffre5.Text = "/"
                verifpetittriangle.chiffre6.Text = "/"
                verifpetittriangle.resultat3.Text = "/"
                verifpetittriangle.resultat3.Enabled = False
            End If
            ' With only row one in use, total is also set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                verifpetittriangle.total.Text = "/"
                verifpetittriangle.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand of a row in use gets the prefix
            ' nombrechiffre & " x"; a nombrechiffre of 3 shows "3 x". Rows marked "/" keep their m
            ' labels unchanged.
            If chiffremultiple = 1 Then
                verifpetittriangle.m1.Text = nombrechiffre & " x"
                verifpetittriangle.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    verifpetittriangle.m3.Text = nombrechiffre & " x"
                    verifpetittriangle.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    verifpetittriangle.m5.Text = nombrechiffre & " x"
                    verifpetittriangle.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second branch, tried only when the first found no anchor: the same search for a drop
        ' just to the left of a placed even tile, in the slot 30 pixels left of the anchor.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not (ctrl.Enabled) And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the anchor touches with its g side, so the g key applies
                                ' and only codes 3 or 4 are accepted.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: an anchor at Top 200, Left 100 and a drop at Top 195,
                                ' Left 78 give -5 and 8, so the tile snaps to Top 200, Left 70.
                                If (triangle60_1.Top - ctrl.Top <= 10 And triangle60_1.Top - ctrl.Top >= -10) And
                                     (triangle60_1.Left - (ctrl.Left - 30) <= 10 And triangle60_1.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle60_1.Top = ctrl.Top
                                        triangle60_1.Left = ctrl.Left - 30
                                        triangle60_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this branch; nothing else in this
                                        ' handler reads it.
                                        gauche = 1
                                    Else
                                        triangle60_1.Top = triangle60_2.Top
                                        triangle60_1.Left = triangle60_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Look for a placed even tile 30 pixels further left. Its d side accepts codes 1 to 4,
            ' and its value goes to chiffre3d for row two.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not (ctrl2.Enabled) Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Exact match only: a snapped Left of 70 matches a tile at
                                    ' Left 40 on the same Top.
                                    If (triangle60_1.Left - 30 = ctrl2.Left) And (triangle60_1.Top = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle60_1.Top = triangle60_2.Top
                                            triangle60_1.Left = triangle60_2.Left
                                            triangle60_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same tile-below check as in the first branch, writing chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not (ctrl3.Enabled) Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    ' 53 below the snapped Top: Top 200 matches a tile at Top 253.
                                    If (triangle60_1.Top + 53 = ctrl3.Top) And (triangle60_1.Left = ctrl3.Left) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle60_1.Top = triangle60_2.Top
                                            triangle60_1.Left = triangle60_2.Left
                                            triangle60_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check, now against the position this branch just snapped to.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not (ctrl4.Enabled) Then
                                If (triangle60_1.Top = ctrl4.Top) And (triangle60_1.Left = ctrl4.Left) And Not (ctrl4.Name = "triangle60_1") Then
                                    triangle60_1.Enabled = True
                                    triangle60_1.Top = triangle60_2.Top
                                    triangle60_1.Left = triangle60_2.Left
                                    triangle60_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Fills verifdemitriangle like the first form: chiffre2g against chiffre1d in row one,
            ' chiffre3d against chiffre1g in row two, and chiffre4h against chiffre1b in row
            ' three.
            If trg2 = 1 Then
                verifdemitriangle = New calculseul
                verifdemitriangle.Show()
                If operation = 1 Then
                    verifdemitriangle.chiffre1.Text = chiffre2g
                    verifdemitriangle.chiffre2.Text = chiffre1d
                    verifdemitriangle.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger-first order for "-" here compares chiffre2g with chiffre1d.
                    If chiffre2g > chiffre1d Then
                        verifdemitriangle.chiffre1.Text = chiffre2g
                        verifdemitriangle.chiffre2.Text = chiffre1d
                    Else
                        verifdemitriangle.chiffre1.Text = chiffre1d
                        verifdemitriangle.chiffre2.Text = chiffre2g
                    End If
                    verifdemitriangle.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Random operand order for "x", as in the first form.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        verifdemitriangle.chiffre1.Text = chiffre2g
                        verifdemitriangle.chiffre2.Text = chiffre1d
                    Else
                        verifdemitriangle.chiffre1.Text = chiffre1d
                        verifdemitriangle.chiffre2.Text = chiffre2g
                    End If
                    verifdemitriangle.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        verifdemitriangle.chiffre1.Text = chiffre2g
                        verifdemitriangle.chiffre2.Text = chiffre1d
                    Else
                        verifdemitriangle.chiffre1.Text = chiffre1d
                        verifdemitriangle.chiffre2.Text = chiffre2g
                    End If
                    verifdemitriangle.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        verifdemitriangle.chiffre3.Text = chiffre3d
                        verifdemitriangle.chiffre4.Text = chiffre1g
                        verifdemitriangle.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            verifdemitriangle.chiffre3.Text = chiffre3d
                            verifdemitriangle.chiffre4.Text = chiffre1g
                        Else
                            verifdemitriangle.chiffre3.Text = chiffre1g
                            verifdemitriangle.chiffre4.Text = chiffre3d
                        End If
                        verifdemitriangle.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            verifdemitriangle.chiffre3.Text = chiffre3d
                            verifdemitriangle.chiffre4.Text = chiffre1g
                        Else
                            verifdemitriangle.chiffre3.Text = chiffre1g
                            verifdemitriangle.chiffre4.Text = chiffre3d
                        End If
                        verifdemitriangle.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            verifdemitriangle.chiffre3.Text = chiffre3d
                            verifdemitriangle.chiffre4.Text = chiffre1g
                        Else
                            verifdemitriangle.chiffre3.Text = chiffre1g
                            verifdemitriangle.chiffre4.Text = chiffre3d
                        End If
                        verifdemitriangle.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        verifdemitriangle.chiffre5.Text = chiffre4h
                        verifdemitriangle.chiffre6.Text = chiffre1b
                        verifdemitriangle.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            verifdemitriangle.chiffre5.Text = chiffre4h
                            verifdemitriangle.chiffre6.Text = chiffre1b
                        Else
                            verifdemitriangle.chiffre5.Text = chiffre1b
                            verifdemitriangle.chiffre6.Text = chiffre4h
                        End If
                        verifdemitriangle.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            verifdemitriangle.chiffre5.Text = chiffre4h
                            verifdemitriangle.chiffre6.Text = chiffre1b
                        Else
                            verifdemitriangle.chiffre5.Text = chiffre1b
                            verifdemitriangle.chiffre6.Text = chiffre4h
                        End If
                        verifdemitriangle.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            verifdemitriangle.chiffre5.Text = chiffre4h
                            verifdemitriangle.chiffre6.Text = chiffre1b
                        Else
                            verifdemitriangle.chiffre5.Text = chiffre1b
                            verifdemitriangle.chiffre6.Text = chiffre4h
                        End If
                        verifdemitriangle.signe3.Text = ":"
                    End If
                End If
                ' The placeholder and total rules are the same as for the first form, keyed on
                ' trd2 and trh2.
                If trd2 = 0 Then
                    verifdemitriangle.chiffre3.Text = "/"
                    verifdemitriangle.chiffre4.Text = "/"
                    verifdemitriangle.resultat2.Text = "/"
                    verifdemitriangle.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    verifdemitriangle.chiffre5.Text = "/"
                    verifdemitriangle.chiffre6.Text = "/"
                    verifdemitriangle.resultat3.Text = "/"
                    verifdemitriangle.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    verifdemitriangle.total.Text = "/"
                    verifdemitriangle.total.Enabled = False
                End If
                ' Multiplier prefixes follow the same rule, applied only to rows in use.
                If chiffremultiple = 1 Then
                    verifdemitriangle.m1.Text = nombrechiffre & " x"
                    verifdemitriangle.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        verifdemitriangle.m3.Text = nombrechiffre & " x"
                        verifdemitriangle.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        verifdemitriangle.m5.Text = nombrechiffre & " x"
                        verifdemitriangle.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third branch, only when neither sideways anchor was found: triangle60_1 sits above a
        ' placed even tile, 53 pixels higher and at the same Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If Not (ctrl.Enabled) And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor touches from below, so its h key applies and only
                                ' codes 2 or 4 are accepted.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Example: an anchor at Top 300, Left 100 and a drop at Top 250,
                                ' Left 105 give 250 - 300 + 53 = 3 and 5, so the tile snaps to Top
                                ' 247, Left 100.
                                If (triangle60_1.Top - ctrl.Top + 53 <= 10 And triangle60_1.Top - ctrl.Top + 53 >= -10) And
                                     (triangle60_1.Left - ctrl.Left <= 10 And triangle60_1.Left - ctrl.Left >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle60_1.Top = ctrl.Top - 53
                                        triangle60_1.Left = ctrl.Left
                                        triangle60_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle60_1.Top = triangle60_2.Top
                                        triangle60_1.Left = triangle60_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-hand neighbour: d side, codes 1 to 4, value into chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If Not (ctrl2.Enabled) Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' With a snapped Left of 100, this matches a tile at Left 70
                                    ' on the same Top.
                                    If (triangle60_1.Left - 30 = ctrl2.Left) And (triangle60_1.Top = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle60_1.Top = triangle60_2.Top
                                            triangle60_1.Left = triangle60_2.Left
                                            triangle60_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right-hand neighbour: g side, codes 3 or 4, value into chiffre3g. It raises the same
            ' trd3 flag as the left-hand check.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If Not (ctrl3.Enabled) Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' With a snapped Left of 100, this matches a tile at Left 130
                                    ' on the same Top.
                                    If (triangle60_1.Left + 30 = ctrl3.Left) And (triangle60_1.Top = ctrl3.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle60_1.Top = triangle60_2.Top
                                            triangle60_1.Left = triangle60_2.Left
                                            triangle60_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check, now against the position the third branch snapped to.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If Not (ctrl4.Enabled) Then
                                If (triangle60_1.Top = ctrl4.Top) And (triangle60_1.Left = ctrl4.Left) And Not (ctrl4.Name = "triangle60_1") Then
                                    triangle60_1.Enabled = True
                                    triangle60_1.Top = triangle60_2.Top
                                    triangle60_1.Left = triangle60_2.Left
                                    triangle60_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' verifgrostriangle row one pairs the anchor's chiffre2h with chiffre1b, and row two
            ' pairs chiffre3d with chiffre1g.
            If trg3 = 1 Then
                verifgrostriangle = New calculseul
                verifgrostriangle.Show()
                If operation = 1 Then
                    verifgrostriangle.chiffre1.Text = chiffre2h
                    verifgrostriangle.chiffre2.Text = chiffre1b
                    verifgrostriangle.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For "-" and ":" the operand that compares greater goes first, as in the
                    ' other forms.
                    If chiffre2h > chiffre1b Then
                        verifgrostriangle.chiffre1.Text = chiffre2h
                        verifgrostriangle.chiffre2.Text = chiffre1b
                    Else
                        verifgrostriangle.chiffre1.Text = chiffre1b
                        verifgrostriangle.chiffre2.Text = chiffre2h
                    End If
                    verifgrostriangle.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Random operand order for "x": Int(2 * Rnd() + 1) picks 1 or 2.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        verifgrostriangle.chiffre1.Text = chiffre2h
                        verifgrostriangle.chiffre2.Text = chiffre1b
                    Else
                        verifgrostriangle.chiffre1.Text = chiffre1b
                        verifgrostriangle.chiffre2.Text = chiffre2h
                    End If
                    verifgrostriangle.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        verifgrostriangle.chiffre1.Text = chiffre2h
                        verifgrostriangle.chiffre2.Text = chiffre1b
                    Else
                        verifgrostriangle.chiffre1.Text = chiffre1b
                        verifgrostriangle.chiffre2.Text = chiffre2h
                    End If
                    verifgrostriangle.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        verifgrostriangle.chiffre3.Text = chiffre3d
                        verifgrostriangle.chiffre4.Text = chiffre1g
                        verifgrostriangle.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            verifgrostriangle.chiffre3.Text = chiffre3d
                            verifgrostriangle.chiffre4.Text = chiffre1g
                        Else
                            verifgrostriangle.chiffre3.Text = chiffre1g
                            verifgrostriangle.chiffre4.Text = chiffre3d
                        End If
                        verifgrostriangle.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            verifgrostriangle.chiffre3.Text = chiffre3d
                            verifgrostriangle.chiffre4.Text = chiffre1g
                        Else
                            verifgrostriangle.chiffre3.Text = chiffre1g
                            verifgrostriangle.chiffre4.Text = chiffre3d
                        End If
                        verifgrostriangle.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            verifgrostriangle.chiffre3.Text = chiffre3d
                            verifgrostriangle.chiffre4.Text = chiffre1g
                        Else
                            verifgrostriangle.chiffre3.Text = chiffre1g
                            verifgrostriangle.chiffre4.Text = chiffre3d
                        End If
                        verifgrostriangle.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        verifgrostriangle.chiffre5.Text = chiffre4h
                        verifgrostriangle.chiffre6.Text = chiffre1b
                        verifgrostriangle.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            verifgrostriangle.chiffre5.Text = chiffre4h
                            verifgrostriangle.chiffre6.Text = chiffre1b
                        Else
                            verifgrostriangle.chiffre5.Text = chiffre1b
                            verifgrostriangle.chiffre6.Text = chiffre4h
                        End If
                        verifgrostriangle.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            verifgrostriangle.chiffre5.Text = chiffre4h
                            verifgrostriangle.chiffre6.Text = chiffre1b
                        Else
                            verifgrostriangle.chiffre5.Text = chiffre1b
                            verifgrostriangle.chiffre6.Text = chiffre4h
                        End If
                        verifgrostriangle.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            verifgrostriangle.chiffre5.Text = chiffre4h
                            verifgrostriangle.chiffre6.Text = chiffre1b
                        Else
                            verifgrostriangle.chiffre5.Text = chiffre1b
                            verifgrostriangle.chiffre6.Text = chiffre4h
                        End If
                        verifgrostriangle.signe3.Text = ":"
                    End If
                End If
                ' The placeholder rules are as above, keyed on trd3 and trh3.
                If trd3 = 0 Then
                    verifgrostriangle.chiffre3.Text = "/"
                    verifgrostriangle.chiffre4.Text = "/"
                    verifgrostriangle.resultat2.Text = "/"
                    verifgrostriangle.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    verifgrostriangle.chiffre5.Text = "/"
                    verifgrostriangle.chiffre6.Text = "/"
                    verifgrostriangle.resultat3.Text = "/"
                    verifgrostriangle.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    verifgrostriangle.total.Text = "/"
                    verifgrostriangle.total.Enabled = False
                End If
                ' Multiplier prefixes go only on rows two and three when their flags are set.
                If chiffremultiple = 1 Then
                    verifgrostriangle.m1.Text = nombrechiffre & " x"
                    verifgrostriangle.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        verifgrostriangle.m3.Text = nombrechiffre & " x"
                        verifgrostriangle.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        verifgrostriangle.m5.Text = nombrechiffre & " x"
                        verifgrostriangle.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' A successful placement in any branch adds one to compteurtriangle and shows the new
        ' count in compteur, so a count of 4 becomes 5.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' No anchor was found in any branch, for example a drop more than 10 pixels from every
        ' slot, so the tile goes back to triangle60_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle60_1.Top = triangle60_2.Top
            triangle60_1.Left = triangle60_2.Left
            Exit Sub
        End If
    End Sub
End Class
