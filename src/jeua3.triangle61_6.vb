' Handles the release of the draggable triangle61_6 piece on Panel1. A right click swaps it back
' for triangle61_1. Any other release tries to snap it next to a piece that is already placed.
' Three placements are tried in a fixed order, each only if the earlier ones found no anchor:
' beside a piece on its left, beside a piece on its right, then under a piece above. Each snap
' checks the anchor's edge colour through couleur_triangle and its number through chiffrage, then
' checks the other two edges against exactly aligned neighbours. It then opens a calculseul form
' with one arithmetic row per matched edge. The shared field operation picks the sign,
' chiffremultiple and nombrechiffre add multiplier labels, and compteurtriangle counts successful
' drops.
Partial Public Class jeua3
    Inherits Form

    Private Sub triangle61_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle61_6.MouseUpEvent
        ' The drop checks below do not run after this swap, on the now hidden triangle61_6.
        If e.button = 2 Then 'click droit de la souris
            ' Hides this piece and shows triangle61_1 in its place; BringToFront keeps the shown
            ' piece drawn over any overlapping control in the panel.
            triangle61_6.Visible = False
            triangle61_1.Visible = True
            triangle61_1.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; a middle or other button leaves the flag as it
        ' was and still runs every drop check below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine flags record, per branch, whether the anchor (trg), the second neighbour (trd)
        ' and the third neighbour (trh) matched. They are reset on every release so a previous
        ' drop cannot open a calculation form or bump the counter.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers on this piece's three edges: 1 on the edge facing a left neighbour, 5 on
        ' the edge facing a right neighbour, 6 on the edge facing a piece above. Every calculation
        ' row pairs one of these with the matching neighbour's number.
        chiffre1g = 1 : chiffre1d = 5 : chiffre1h = 6
        '      PUZZLE DU NORD
        '    <----------->
        '<triangle7_1> {7_2} <triangle7_3>
        '<triangle6_1> {6_2} <triangle6_3>
        '<triangle5_1> {5_2} <triangle5_3>
        '<triangle4_1> {4_2} <triangle4_3>
        '<triangle3_1> {3_2} <triangle3_3>
        '<triangle2_1> {2_2} <triangle2_3>
        '<triangle1_1>      <triangle1_3>
        '	   {1_2}                 {1_4}
        '	 <triangle61_5> <triangle61_6>
        For a = 1 To 61
            ' Only the odd suffixes 1, 3 and 5 are tried as anchors. Each name is built and then
            ' found by scanning every control in Panel1, and the whole nest keeps running even
            ' after a snap.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must be a disabled, already placed control. The piece's Top
                        ' must also be above socle1.Top by more than the height of triangle1_1; a
                        ' lower drop skips every anchor in this branch.
                        If ctrl.Enabled = False And triangle61_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the eight letters of "triangle", so
                            ' triangle12_3 yields coul12_3d, the name for the anchor's right edge;
                            ' the check below reads couleur after couleur_triangle runs on this
                            ' name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window of ±10 pixels around the slot 30 pixels right of the
                            ' anchor. With the anchor at Left 200, Top 100, a drop at Left 235,
                            ' Top 95 gives differences 5 and -5, so the piece snaps to Left 230,
                            ' Top 100.
                            If triangle61_6.Top - ctrl.Top <= 10 And triangle61_6.Top - ctrl.Top >= -10 And triangle61_6.Left - (ctrl.Left + 30) <= 10 And triangle61_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour codes 1 to 4 all accept a neighbour on the anchor's right
                                ' edge. Any other code sends the piece back to triangle61_1's
                                ' position and ends the handler before a form is shown or the
                                ' counter moves.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage runs on the same coul name, and the anchor's
                                    ' right-edge number is read back from chiffred into chiffre2d
                                    ' for the first calculation row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Aligns the piece exactly to the slot. The neighbour and
                                    ' overlap tests below use exact equality and would miss a
                                    ' piece left a few pixels off.
                                    triangle61_6.Top = ctrl.Top
                                    triangle61_6.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, so later scans treat
                                    ' it like any other placed control. The overlap check further
                                    ' down excludes it by name.
                                    triangle61_6.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle61_6.Top = triangle61_1.Top
                                    triangle61_6.Left = triangle61_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The second-neighbour check runs only once the piece has snapped, because its
        ' exact-equality test depends on the snapped coordinates.
        If trg1 = 1 Then
            '---------------------
            '    PUZZLE DROIT
            '<>---------------->
            '<triangle7_1> <triangle7_2>
            '<triangle6_1> <triangle6_2>
            '<triangle5_1> <triangle5_2>
            '<triangle4_1> <triangle4_2>
            '<triangle3_1> <triangle3_2>
            '<triangle2_1> <triangle2_2>
            '<triangle1_1> <triangle1_2>
            '	 <triangle61_5> <triangle61_6>
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact match with no tolerance: a placed piece 30 pixels to the
                                ' right at the same Top is the right neighbour, and its left-edge
                                ' colour (suffix g) must be 2 or 4.
                                If triangle61_6.Left + 30 = ctrl2.Left And triangle61_6.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's left-edge number is kept in chiffre3g
                                        ' for the second calculation row, where it meets this
                                        ' piece's right number chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A wrong colour sends the piece back and re-enables it so
                                        ' it can be dragged again. trg1 stays 1, but Exit Sub
                                        ' skips the form and the counter.
                                        triangle61_6.Top = triangle61_1.Top
                                        triangle61_6.Left = triangle61_1.Left
                                        triangle61_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        If trg1 = 1 Then
            '---------------
            '   PUZZLE DU BAS
            '<------------->
            '<triangle7_1> <triangle7_2>
            '<triangle6_1> <triangle6_2>
            '<triangle5_1> <triangle5_2>
            '<triangle4_1> <triangle4_2>
            '<triangle3_1> <triangle3_2>
            '<triangle2_1> <triangle2_2>
            '<triangle1_1> <triangle1_2>
            '<>            <>
            ' <triangle61_5> <triangle61_6>
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Exact match: a placed piece whose Top is 53 pixels higher and
                                ' whose Left is equal sits above. Its bottom-edge colour must be 3
                                ' or 4, and its number goes to chiffre4b.
                                If triangle61_6.Top - 53 = ctrl3.Top And triangle61_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle61_6.Top = triangle61_1.Top
                                        triangle61_6.Left = triangle61_1.Left
                                        triangle61_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check over the even suffixes 2, 4 and 6. If a placed control already sits at
        ' exactly the piece's Top and Left, the piece is re-enabled, returned to triangle61_1's
        ' position, and the handler ends without a form or count. The name test stops the piece,
        ' itself a disabled suffix-6 control after a snap, from matching itself.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle61_6.Top = ctrl4.Top And triangle61_6.Left = ctrl4.Left And ctrl4.Name <> "triangle61_6" Then
                                triangle61_6.Enabled = True
                                triangle61_6.Top = triangle61_1.Top
                                triangle61_6.Left = triangle61_1.Left
                                triangle61_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Opens a calculseul form, then fills its labels. The first row pairs the anchor's number
        ' chiffre2d with this piece's left number chiffre1g.
        If trg1 = 1 Then
            Dim x As New calculseul
            x.Show()
            ' operation picks the sign. 1 adds in fixed order, 2 and 4 put the larger number first
            ' in subtraction and division rows, and 3 multiplies with the operand order chosen at
            ' random. For example, chiffre2d 3 and chiffre1g 1 give the row 3 - 1.
            If operation = 1 Then
                x.chiffre1.Text = chiffre2d
                x.chiffre2.Text = chiffre1g
                x.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Ties fall into the Else branch, which puts chiffre1g first; with equal values
                ' the row reads the same either way.
                If chiffre2d > chiffre1g Then
                    x.chiffre1.Text = chiffre2d
                    x.chiffre2.Text = chiffre1g
                Else
                    x.chiffre1.Text = chiffre1g
                    x.chiffre2.Text = chiffre2d
                End If
                x.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd() + 1) is 1 or 2: 0.3 gives Int(1.6) = 1, and 0.7 gives Int(2.4) = 2.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    x.chiffre1.Text = chiffre2d
                    x.chiffre2.Text = chiffre1g
                Else
                    x.chiffre1.Text = chiffre1g
                    x.chiffre2.Text = chiffre2d
                End If
                x.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    x.chiffre1.Text = chiffre2d
                    x.chiffre2.Text = chiffre1g
                Else
                    x.chiffre1.Text = chiffre1g
                    x.chiffre2.Text = chiffre2d
                End If
                x.signe1.Text = ":"
            End If

            ' The second row is filled only when the right neighbour matched. It pairs chiffre3g
            ' with the right-edge number chiffre1d under the same sign rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    x.chiffre3.Text = chiffre3g
                    x.chiffre4.Text = chiffre1d
                    x.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        x.chiffre3.Text = chiffre3g
                        x.chiffre4.Text = chiffre1d
                    Else
                        x.chiffre3.Text = chiffre1d
                        x.chiffre4.Text = chiffre3g
                    End If
                    x.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        x.chiffre3.Text = chiffre3g
                        x.chiffre4.Text = chiffre1d
                    Else
                        x.chiffre3.Text = chiffre1d
                        x.chiffre4.Text = chiffre3g
                    End If
                    x.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        x.chiffre3.Text = chiffre3g
                        x.chiffre4.Text = chiffre1d
                    Else
                        x.chiffre3.Text = chiffre1d
                        x.chiffre4.Text = chiffre3g
                    End If
                    x.signe2.Text = ":"
                End If
            End If

            ' The third row pairs the upper piece's number chiffre4b with the top-edge number
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    x.chiffre5.Text = chiffre4b
                    x.chiffre6.Text = chiffre1h
                    x.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        x.chiffre5.Text = chiffre4b
                        x.chiffre6.Text = chiffre1h
                    Else
                        x.chiffre5.Text = chiffre1h
                        x.chiffre6.Text = chiffre4b
                    End If
                    x.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        x.chiffre5.Text = chiffre4b
                        x.chiffre6.Text = chiffre1h
                    Else
                        x.chiffre5.Text = chiffre1h
                        x.chiffre6.Text = chiffre4b
                    End If
                    x.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        x.chiffre5.Text = chiffre4b
                        x.chiffre6.Text = chiffre1h
                    Else
                        x.chiffre5.Text = chiffre1h
                        x.chiffre6.Text = chiffre4b
                    End If
                    x.signe3.Text = ":"
                End If
            End If

            ' A row with no matching neighbour shows "/" in both operand labels and in its result.
            ' Its result control is disabled so nothing can be entered there.
            If trd1 = 0 Then
                x.chiffre3.Text = "/"
                x.chiffre4.Text = "/"
                x.resultat2.Text = "/"
                x.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                x.chiffre5.Text = "/"
                x.chiffre6.Text = "/"
                x.resultat3.Text = "/"
                x.resultat3.Enabled = False
            End If
            ' When only the anchor row is filled there is nothing to add up, so the total control
            ' is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                x.total.Text = "/"
                x.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled operand gets a label reading nombrechiffre
            ' followed by " x"; rows without a neighbour get no labels.
            If chiffremultiple = 1 Then
                x.m1.Text = nombrechiffre & " x"
                x.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    x.m3.Text = nombrechiffre & " x"
                    x.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    x.m5.Text = nombrechiffre & " x"
                    x.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' This branch is tried only when no anchor was found on the piece's left. The piece snaps
        ' 30 pixels left of a placed piece, and that piece's left edge (suffix g) must have colour
        ' 2 or 4.
        If trg1 = 0 Then
            '      PUZZLE GAUCHE
            '    <----------->
            '<triangle7_1> {7_2} <triangle7_3>
            '<triangle6_1> {6_2} <triangle6_3>
            '<triangle5_1> {5_2} <triangle5_3>
            '<triangle4_1> {4_2} <triangle4_3>
            '<triangle3_1> {3_2} <triangle3_3>
            '<triangle2_1> {2_2} <triangle2_3>
            '<triangle1_1>      <triangle1_3>
            '	   {1_2}                 {1_4}
            '	 <triangle61_5> <triangle61_6>
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle61_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same ±10 window, centred 30 pixels left of the anchor. An anchor
                                ' at Left 200, Top 100 and a drop at Left 165, Top 108 give 165 -
                                ' 170 = -5 and 8, so the piece snaps to Left 170, Top 100.
                                If triangle61_6.Top - ctrl.Top <= 10 And triangle61_6.Top - ctrl.Top >= - _
                                    10 And triangle61_6.Left - (ctrl.Left - 30) <= 10 And triangle61_6.Left - (ctrl.Left - 30) >= - _
                                    10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's left-edge number pairs with this piece's
                                        ' right number chiffre1d in the first row.
                                        chiffre2g = chiffreg
                                        triangle61_6.Top = ctrl.Top
                                        triangle61_6.Left = ctrl.Left - 30
                                        triangle61_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this branch and is not read
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle61_6.Top = triangle61_1.Top
                                        triangle61_6.Left = triangle61_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' With the anchor on the right, the second neighbour is looked for 30 pixels to the
            ' left, and its right edge (suffix d) accepts any colour 1 to 4.
            If trg2 = 1 Then
                '---------------------
                '    PUZZLE DROIT
                '<>---------------->
                '<triangle7_1> <triangle7_2>
                '<triangle6_1> <triangle6_2>
                '<triangle5_1> <triangle5_2>
                '<triangle4_1> <triangle4_2>
                '<triangle3_1> <triangle3_2>
                '<triangle2_1> <triangle2_2>
                '<triangle1_1> <triangle1_2>
                '	 <triangle61_5> <triangle61_6>
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' After the snap the anchor sits at Left + 30, so a control at
                                    ' Left - 30 is on the opposite side and can never be the
                                    ' anchor itself.
                                    If triangle61_6.Left - 30 = ctrl2.Left And triangle61_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle61_6.Top = triangle61_1.Top
                                            triangle61_6.Left = triangle61_1.Left
                                            triangle61_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The upper-neighbour test matches the first branch's test and writes the same
            ' chiffre4b field; its result goes to trh2.
            If trg2 = 1 Then
                '---------------
                '   PUZZLE DU BAS
                '<------------->
                '<triangle7_1> <triangle7_2>
                '<triangle6_1> <triangle6_2>
                '<triangle5_1> <triangle5_2>
                '<triangle4_1> <triangle4_2>
                '<triangle3_1> <triangle3_2>
                '<triangle2_1> <triangle2_2>
                '<triangle1_1> <triangle1_2>
                '<>            <>
                ' <triangle61_5> <triangle61_6>
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle61_6.Top - 53 = ctrl3.Top And triangle61_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle61_6.Top = triangle61_1.Top
                                            triangle61_6.Left = triangle61_1.Left
                                            triangle61_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated here because the earlier copy ran before this branch
            ' moved the piece.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle61_6.Top = ctrl4.Top And triangle61_6.Left = ctrl4.Left And ctrl4.Name <> "triangle61_6" Then
                                    triangle61_6.Enabled = True
                                    triangle61_6.Top = triangle61_1.Top
                                    triangle61_6.Left = triangle61_1.Left
                                    triangle61_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form filling mirrors the first branch with the sides swapped. The anchor's left-edge
            ' number chiffre2g meets chiffre1d, and the left neighbour's chiffre3d meets
            ' chiffre1g.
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
                    mul = Int(2 * Rnd() + 1)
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
                        mul = Int(2 * Rnd() + 1)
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

                ' The third row is the same upper pairing as in the first branch, chiffre4b with
                ' chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        x.chiffre5.Text = chiffre4b
                        x.chiffre6.Text = chiffre1h
                        x.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            x.chiffre5.Text = chiffre4b
                            x.chiffre6.Text = chiffre1h
                        Else
                            x.chiffre5.Text = chiffre1h
                            x.chiffre6.Text = chiffre4b
                        End If
                        x.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            x.chiffre5.Text = chiffre4b
                            x.chiffre6.Text = chiffre1h
                        Else
                            x.chiffre5.Text = chiffre1h
                            x.chiffre6.Text = chiffre4b
                        End If
                        x.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            x.chiffre5.Text = chiffre4b
                            x.chiffre6.Text = chiffre1h
                        Else
                            x.chiffre5.Text = chiffre1h
                            x.chiffre6.Text = chiffre4b
                        End If
                        x.signe3.Text = ":"
                    End If
                End If

                ' Unmatched rows are blanked and disabled exactly as in the first branch, keyed
                ' here on trd2 and trh2.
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
        ' Tried only when neither side anchor matched. A placed piece above whose bottom edge
        ' (suffix b) has colour 3 or 4 holds this piece 53 pixels lower.
        If trg1 = 0 And trg2 = 0 Then
            '    PUZZLE MOYEN
            '    <----------->
            '<triangle7_1> {7_2} <triangle7_3>
            '<triangle6_1> {6_2} <triangle6_3>
            '<triangle5_1> {5_2} <triangle5_3>
            '<triangle4_1> {4_2} <triangle4_3>
            '<triangle3_1> {3_2} <triangle3_3>
            '<triangle2_1> {2_2} <triangle2_3>
            '<triangle1_1>      <triangle1_3>
            '	   {1_2}                 {1_4}
            '	 <triangle61_5> <triangle61_6>
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle61_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Window of ±10 around the slot 53 pixels below the anchor, at the
                                ' same Left. An anchor at Top 100, Left 200 and a drop at Top 160,
                                ' Left 196 give 160 - 100 - 53 = 7 and -4, so the piece snaps to
                                ' Top 153, Left 200.
                                If triangle61_6.Top - ctrl.Top - 53 <= 10 And triangle61_6.Top - ctrl.Top - 53 >= -10 And triangle61_6.Left - ctrl.Left <= 10 And triangle61_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Setting Top to exactly ctrl.Top + 53 lines the piece up
                                        ' for the exact side-neighbour and overlap tests that
                                        ' follow.
                                        triangle61_6.Top = ctrl.Top + 53
                                        triangle61_6.Left = ctrl.Left
                                        triangle61_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle61_6.Top = triangle61_1.Top
                                        triangle61_6.Left = triangle61_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the anchor above, the other two neighbours are the pieces exactly 30 pixels
            ' left and right. The left one's right-edge number goes into chiffre3d to pair with
            ' chiffre1g.
            If trg3 = 1 Then
                '---------------------
                '    PUZZLE DROIT
                '<>---------------->
                '<triangle7_1> <triangle7_2>
                '<triangle6_1> <triangle6_2>
                '<triangle5_1> <triangle5_2>
                '<triangle4_1> <triangle4_2>
                '<triangle3_1> <triangle3_2>
                '<triangle2_1> <triangle2_2>
                '<triangle1_1> <triangle1_2>
                '	 <triangle61_5> <triangle61_6>
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle61_6.Left - 30 = ctrl2.Left And triangle61_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle61_6.Top = triangle61_1.Top
                                            triangle61_6.Left = triangle61_1.Left
                                            triangle61_6.Enabled = True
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
                '---------------
                '   PUZZLE DU BAS
                '<------------->
                '<triangle7_1> <triangle7_2>
                '<triangle6_1> <triangle6_2>
                '<triangle5_1> <triangle5_2>
                '<triangle4_1> <triangle4_2>
                '<triangle3_1> <triangle3_2>
                '<triangle2_1> <triangle2_2>
                '<triangle1_1> <triangle1_2>
                '<>            <>
                ' <triangle61_5> <triangle61_6>

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' This right-side test fills trh3 and chiffre4g, so in this
                                    ' branch the third calculation row carries the right neighbour
                                    ' instead of a piece above.
                                    If triangle61_6.Left + 30 = ctrl3.Left And triangle61_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle61_6.Top = triangle61_1.Top
                                            triangle61_6.Left = triangle61_1.Left
                                            triangle61_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check runs again for the position set by this branch's snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle61_6.Top = ctrl4.Top And triangle61_6.Left = ctrl4.Left And ctrl4.Name <> "triangle61_6" Then
                                    triangle61_6.Enabled = True
                                    triangle61_6.Top = triangle61_1.Top
                                    triangle61_6.Left = triangle61_1.Left
                                    triangle61_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The first row here pairs the upper anchor's number chiffre2b with the top-edge
            ' number chiffre1h.
            If trg3 = 1 Then
                Dim x As New calculseul
                x.Show()
                If operation = 1 Then
                    x.chiffre1.Text = chiffre2b
                    x.chiffre2.Text = chiffre1h
                    x.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        x.chiffre1.Text = chiffre2b
                        x.chiffre2.Text = chiffre1h
                    Else
                        x.chiffre1.Text = chiffre1h
                        x.chiffre2.Text = chiffre2b
                    End If
                    x.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        x.chiffre1.Text = chiffre2b
                        x.chiffre2.Text = chiffre1h
                    Else
                        x.chiffre1.Text = chiffre1h
                        x.chiffre2.Text = chiffre2b
                    End If
                    x.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        x.chiffre1.Text = chiffre2b
                        x.chiffre2.Text = chiffre1h
                    Else
                        x.chiffre1.Text = chiffre1h
                        x.chiffre2.Text = chiffre2b
                    End If
                    x.signe1.Text = ":"
                End If

                ' The second row pairs the left neighbour's chiffre3d with the left-edge number
                ' chiffre1g.
                If trd3 = 1 Then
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
                        mul = Int(2 * Rnd() + 1)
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

                ' The third row uses chiffre4g from the right neighbour with the right-edge number
                ' chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        x.chiffre5.Text = chiffre4g
                        x.chiffre6.Text = chiffre1d
                        x.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            x.chiffre5.Text = chiffre4g
                            x.chiffre6.Text = chiffre1d
                        Else
                            x.chiffre5.Text = chiffre1d
                            x.chiffre6.Text = chiffre4g
                        End If
                        x.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            x.chiffre5.Text = chiffre4g
                            x.chiffre6.Text = chiffre1d
                        Else
                            x.chiffre5.Text = chiffre1d
                            x.chiffre6.Text = chiffre4g
                        End If
                        x.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            x.chiffre5.Text = chiffre4g
                            x.chiffre6.Text = chiffre1d
                        Else
                            x.chiffre5.Text = chiffre1d
                            x.chiffre6.Text = chiffre4g
                        End If
                        x.signe3.Text = ":"
                    End If
                End If

                If trd3 = 0 Then
                    x.chiffre3.Text = "/"
                    x.chiffre4.Text = "/"
                    x.resultat2.Text = "/"
                    x.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    x.chiffre5.Text = "/"
                    x.chiffre6.Text = "/"
                    x.resultat3.Text = "/"
                    x.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    x.total.Text = "/"
                    x.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    x.m1.Text = nombrechiffre & " x"
                    x.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        x.m3.Text = nombrechiffre & " x"
                        x.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        x.m5.Text = nombrechiffre & " x"
                        x.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No branch found an anchor, so the piece returns to triangle61_1's position; its Enabled
        ' state is left untouched.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle61_6.Top = triangle61_1.Top
            triangle61_6.Left = triangle61_1.Left
        End If
        ' Any successful anchor counts as one placed piece: compteurtriangle goes up by one and is
        ' shown in the compteur label. Drops rejected by a colour or overlap check already left
        ' through Exit Sub and are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
