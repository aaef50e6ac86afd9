' Handles the release of the draggable triangle piece triangle36_6 on Panel1. A right-button
' release swaps it for triangle36_1. Any other release tests the piece against already placed
' triangles (disabled controls) in up to three snap positions, tried in order: to the right of, to
' the left of, or 53 px below a placed odd-suffix triangle. For the snap edge and each further
' bordering triangle, couleur_triangle must leave an accepted code in the shared field couleur,
' and chiffrage supplies that neighbour's edge number, which is paired with this piece's fixed
' edge values 3, 6 and 6. A rejected code, or an overlap with another placed even-suffix triangle,
' sends the piece back to triangle36_1's position and ends the handler; a successful snap opens a
' calculseul form with one arithmetic row per matched edge and bumps the placed-piece counter.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' e.button is tested as 2 for the right button and 1 for the left. Any other value skips both
    ''' tests and still runs the full snap logic below.
    ''' </summary>
    Private Sub triangle36_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle36_6.MouseUpEvent
        ' A right release swaps pieces instead of placing one: this piece is hidden, triangle36_1
        ' is shown and raised above overlapping controls, and no snapping, form or counting
        ' happens.
        If e.button = 2 Then
            triangle36_6.Visible = False
            triangle36_1.Visible = True
            triangle36_1.BringToFront()
            Exit Sub
        End If
        ' Clearing _mouseDown on a left release ends the drag state; everything after this works
        ' on the position where the piece was dropped.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine match flags are reset on every release, so a previous drop's results never
        ' carry into this one. Each trgN flag records whether snap case N succeeded, and trdN and
        ' trhN record whether that case's second and third bordering triangles matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own edge numbers: chiffre1g is paired with the edge met on its left,
        ' chiffre1d with the edge met on its right, and chiffre1h with the edge of the triangle 53
        ' px above. Every pairing in the three forms uses these constants.
        chiffre1g = 3
        chiffre1d = 6
        chiffre1h = 6
        ' Case 1 looks for a placed triangle whose right edge meets this piece's left edge. Only
        ' the odd suffixes 1, 3 and 5 over indices 1 to 61 are scanned, so names such as
        ' triangle12_3 are candidates; a name with no matching control finds nothing in the inner
        ' loop.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' Controls are matched by name, so each candidate name costs a full pass over
                ' Panel1.Controls.
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled marks a triangle that is already placed. The drop must also be
                        ' at least one triangle height above socle1: with socle1.Top 500 and
                        ' triangle1_1.Height 50, a piece dropped at Top 460 is never snapped and
                        ' ends up back at triangle36_1.
                        If ctrl.Enabled = False And (triangle36_6.Top < socle1.Top - triangle1_1.Height) Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives the key coul12_3d. The trailing d selects the
                            ' entry for the candidate's right edge, which couleur_triangle turns
                            ' into the code read back from couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for every placed candidate before the position
                            ' test, so couleur always holds the code of the candidate currently
                            ' examined.
                            Call couleur_triangle()
                            ' The window is plus or minus 10 px around the spot 30 px right of the
                            ' candidate, at the same Top. Example: a candidate at Left 100, Top
                            ' 200 and a drop at Left 132, Top 205 give offsets 2 and 5, so the
                            ' piece matches and snaps to Left 130, Top 200.
                            If (triangle36_6.Top - ctrl.Top <= 10) And (triangle36_6.Top - ctrl.Top >= -10) And (triangle36_6.Left - (ctrl.Left + 30) <= 10) And (triangle36_6.Left - (ctrl.Left + 30) >= -10) Then
                                ' This edge accepts only codes 1 and 4. Throughout the handler, d
                                ' keys accept 1 or 4, g keys 2 or 4 and b keys 3 or 4, so code 4
                                ' is accepted on every edge.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the key held in chiffre, and its result is
                                    ' taken back from chiffred into chiffre2d, the number shown in
                                    ' row 1 of the form.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap sets the exact position, and disabling the piece
                                    ' gives it the same placed state that these searches look for
                                    ' on other triangles.
                                    triangle36_6.Top = ctrl.Top
                                    triangle36_6.Left = ctrl.Left + 30
                                    triangle36_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejected code sends the piece back to triangle36_1's
                                    ' position and ends the handler at once, so no form opens and
                                    ' the counter is not incremented.
                                    triangle36_6.Top = triangle36_1.Top
                                    triangle36_6.Left = triangle36_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If

                Next

            Next
        Next
        ' The right-hand neighbour of the snapped piece is matched by exact equality rather than
        ' the 10 px window, because the piece now sits exactly on the 30 px sideways spacing.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2
                    ' Only odd-suffix triangles are checked as neighbours, the same set as the
                    ' snap search.
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g key reads the candidate's left edge, the one that meets
                                ' this piece's right edge.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle36_6.Left + 30 = ctrl2.Left And triangle36_6.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre3g is kept for row 2 of the form, where it is
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Enabled is set back to True on this rejection because
                                        ' the piece was disabled when it snapped; without this it
                                        ' would sit at its home position still marked as placed.
                                        triangle36_6.Top = triangle36_1.Top
                                        triangle36_6.Left = triangle36_1.Left
                                        triangle36_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If
        ' The triangle above is a placed odd-suffix control exactly 53 px higher at the same Left.
        ' Its b edge must carry code 3 or 4, and its number becomes chiffre4b for row 3.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                ' Example: with the piece at Top 253 and Left 130, only a placed
                                ' candidate at exactly Top 200 and Left 130 qualifies.
                                If triangle36_6.Top - 53 = ctrl3.Top And triangle36_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle36_6.Top = triangle36_1.Top
                                        triangle36_6.Left = triangle36_1.Left
                                        triangle36_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This overlap check scans the even suffixes 2, 4 and 6. If another placed triangle of
        ' this kind already sits at exactly the piece's position, the drop is undone and the
        ' neighbour flags gathered above are discarded. It also runs when nothing snapped, and
        ' then compares the raw drop position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes the piece itself, which is disabled after a
                            ' snap and would always match its own position.
                            If triangle36_6.Top = ctrl4.Top And triangle36_6.Left = ctrl4.Left And ctrl4.Name <> "triangle36_6" Then
                                ' Enabled is set to True both before and after the move, so the
                                ' piece always leaves this path enabled, even after a snap had
                                ' disabled it.
                                triangle36_6.Enabled = True
                                triangle36_6.Top = triangle36_1.Top
                                triangle36_6.Left = triangle36_1.Left
                                triangle36_6.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A case-1 snap opens a new calculseul form. Row 1 always gets the snap-edge pair; rows 2
        ' and 3 are filled only when trd1 or trh1 is set, and otherwise get slashes further down.
        If trg1 = 1 Then
            Dim a As New calculseul
            a.Show()
            ' operation picks the operator. 1 shows the pair in fixed order with +; 2 and 4 put
            ' the value that compares greater first; 3 shows the pair in random order with x. Any
            ' other value leaves the number and sign fields as the form created them.
            If operation = 1 Then
                a.chiffre1.Text = chiffre2d
                a.chiffre2.Text = chiffre1g
                a.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Example: chiffre2d of 8 with chiffre1g of 3 shows 8 - 3, while chiffre2d of 2
                ' gives 3 - 2, so the larger operand always leads.
                If chiffre2d > chiffre1g Then
                    a.chiffre1.Text = chiffre2d
                    a.chiffre2.Text = chiffre1g
                Else
                    a.chiffre1.Text = chiffre1g
                    a.chiffre2.Text = chiffre2d
                End If

                a.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer before the draw. Rnd lies in [0, 1), so
                ' Int(2 * Rnd + 1) is 1 or 2: Rnd 0.3 gives Int(1.6) = 1 and keeps the order,
                ' while Rnd 0.7 gives Int(2.4) = 2 and swaps it.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    a.chiffre1.Text = chiffre2d
                    a.chiffre2.Text = chiffre1g
                Else
                    a.chiffre1.Text = chiffre1g
                    a.chiffre2.Text = chiffre2d
                End If

                a.signe1.Text = "x"
            ElseIf operation = 4 Then

                If chiffre2d > chiffre1g Then
                    a.chiffre1.Text = chiffre2d
                    a.chiffre2.Text = chiffre1g
                Else
                    a.chiffre1.Text = chiffre1g
                    a.chiffre2.Text = chiffre2d
                End If

                a.signe1.Text = ":"
            End If

            ' Row 2 pairs the right-hand neighbour's number with chiffre1d, using the same
            ' operator rules as row 1.
            If trd1 = 1 Then

                If operation = 1 Then
                    a.chiffre3.Text = chiffre3g
                    a.chiffre4.Text = chiffre1d
                    a.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        a.chiffre3.Text = chiffre3g
                        a.chiffre4.Text = chiffre1d
                    Else
                        a.chiffre3.Text = chiffre1d
                        a.chiffre4.Text = chiffre3g
                    End If
                    a.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        a.chiffre3.Text = chiffre3g
                        a.chiffre4.Text = chiffre1d
                    Else
                        a.chiffre3.Text = chiffre1d
                        a.chiffre4.Text = chiffre3g
                    End If
                    a.signe2.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        a.chiffre3.Text = chiffre3g
                        a.chiffre4.Text = chiffre1d
                    Else
                        a.chiffre3.Text = chiffre1d
                        a.chiffre4.Text = chiffre3g
                    End If
                    a.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the number from the triangle above with chiffre1h, again using the same
            ' operator rules.
            If trh1 = 1 Then

                If operation = 1 Then
                    a.chiffre5.Text = chiffre4b
                    a.chiffre6.Text = chiffre1h
                    a.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        a.chiffre5.Text = chiffre4b
                        a.chiffre6.Text = chiffre1h
                    Else
                        a.chiffre5.Text = chiffre1h
                        a.chiffre6.Text = chiffre4b
                    End If
                    a.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        a.chiffre5.Text = chiffre4b
                        a.chiffre6.Text = chiffre1h
                    Else
                        a.chiffre5.Text = chiffre1h
                        a.chiffre6.Text = chiffre4b
                    End If
                    a.signe3.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then
                        a.chiffre5.Text = chiffre4b
                        a.chiffre6.Text = chiffre1h
                    Else
                        a.chiffre5.Text = chiffre1h
                        a.chiffre6.Text = chiffre4b
                    End If
                    a.signe3.Text = ":"
                End If
            End If
            ' An edge with no matching neighbour gets slashes and a disabled answer box, so only
            ' existing rows take input.
            If trd1 = 0 Then
                a.chiffre3.Text = "/"
                a.chiffre4.Text = "/"
                a.resultat2.Text = "/"
                a.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                a.chiffre5.Text = "/"
                a.chiffre6.Text = "/"
                a.resultat3.Text = "/"
                a.resultat3.Enabled = False

            End If
            ' When only row 1 is filled, the total box is also shown as a slash and disabled.
            If trd1 = 0 And trh1 = 0 Then
                a.total.Text = "/"
                a.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row's operand labels get nombrechiffre
            ' followed by " x". Rows shown as slashes keep their labels unchanged.
            If chiffremultiple = 1 Then
                a.m1.Text = nombrechiffre & " x"
                a.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    a.m3.Text = nombrechiffre & " x"
                    a.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    a.m5.Text = nombrechiffre & " x"
                    a.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Case 2 runs only when case 1 found no snap: the piece is tried 30 px to the left of a
        ' placed triangle whose g key carries code 2 or 4. Case 3 is nested inside this block, so
        ' the three cases are tried strictly in order and at most one of trg1, trg2 and trg3 ends
        ' up set.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And (triangle36_6.Top < socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' This uses the same 10 px window, centred on ctrl.Left - 30.
                                ' Example: a candidate at Left 100 and a drop at Left 64 give 64 -
                                ' 70 = -6, inside the window, so the piece snaps to Left 70.
                                If (triangle36_6.Top - ctrl.Top <= 10) And (triangle36_6.Top - ctrl.Top >= -10) And (triangle36_6.Left - (ctrl.Left - 30) <= 10) And (triangle36_6.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        triangle36_6.Top = ctrl.Top
                                        triangle36_6.Left = ctrl.Left - 30
                                        triangle36_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this case; this handler never
                                        ' clears it.
                                        gauche = 1
                                    Else
                                        triangle36_6.Top = triangle36_1.Top
                                        triangle36_6.Left = triangle36_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next

                Next
            Next
            ' With the snap neighbour on the right, the other side's neighbour is sought exactly
            ' 30 px to the left. Its d key must carry code 1 or 4, and its number, chiffre3d, is
            ' paired with chiffre1g.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle36_6.Left - 30 = ctrl2.Left And triangle36_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle36_6.Top = triangle36_1.Top
                                            triangle36_6.Left = triangle36_1.Left
                                            triangle36_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' The triangle above is checked as in case 1, with the same b key, accepted codes and
            ' target field chiffre4b, now flagged by trh2.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle36_6.Top - 53 = ctrl3.Top And triangle36_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle36_6.Top = triangle36_1.Top
                                            triangle36_6.Left = triangle36_1.Left
                                            triangle36_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap check as case 1, repeated after the case-2 neighbour
            ' searches.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle36_6.Top = ctrl4.Top And triangle36_6.Left = ctrl4.Left And ctrl4.Name <> "triangle36_6" Then
                                    triangle36_6.Enabled = True
                                    triangle36_6.Top = triangle36_1.Top
                                    triangle36_6.Left = triangle36_1.Left
                                    triangle36_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form for case 2 pairs chiffre2g with chiffre1d in row 1, chiffre3d with
            ' chiffre1g in row 2, and chiffre4b with chiffre1h in row 3, choosing operators
            ' exactly as case 1 does.
            If trg2 = 1 Then
                Dim b As New calculseul
                b.Show()
                If operation = 1 Then
                    b.chiffre1.Text = chiffre2g
                    b.chiffre2.Text = chiffre1d
                    b.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        b.chiffre1.Text = chiffre2g
                        b.chiffre2.Text = chiffre1d
                    Else
                        b.chiffre1.Text = chiffre1d
                        b.chiffre2.Text = chiffre2g
                    End If
                    b.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        b.chiffre1.Text = chiffre2g
                        b.chiffre2.Text = chiffre1d
                    Else
                        b.chiffre1.Text = chiffre1d
                        b.chiffre2.Text = chiffre2g
                    End If

                    b.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        b.chiffre1.Text = chiffre2g
                        b.chiffre2.Text = chiffre1d
                    Else
                        b.chiffre1.Text = chiffre1d
                        b.chiffre2.Text = chiffre2g
                    End If
                    b.signe1.Text = ":"
                End If
                If trd2 = 1 Then

                    If operation = 1 Then
                        b.chiffre3.Text = chiffre3d
                        b.chiffre4.Text = chiffre1g
                        b.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            b.chiffre3.Text = chiffre3d
                            b.chiffre4.Text = chiffre1g
                        Else
                            b.chiffre3.Text = chiffre1g
                            b.chiffre4.Text = chiffre3d
                        End If
                        b.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            b.chiffre3.Text = chiffre3d
                            b.chiffre4.Text = chiffre1g
                        Else
                            b.chiffre3.Text = chiffre1g
                            b.chiffre4.Text = chiffre3d
                        End If

                        b.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            b.chiffre3.Text = chiffre3d
                            b.chiffre4.Text = chiffre1g
                        Else
                            b.chiffre3.Text = chiffre1g
                            b.chiffre4.Text = chiffre3d
                        End If
                        b.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then

                    If operation = 1 Then
                        b.chiffre5.Text = chiffre4b
                        b.chiffre6.Text = chiffre1h
                        b.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            b.chiffre5.Text = chiffre4b
                            b.chiffre6.Text = chiffre1h
                        Else
                            b.chiffre5.Text = chiffre1h
                            b.chiffre6.Text = chiffre4b
                        End If
                        b.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            b.chiffre5.Text = chiffre4b
                            b.chiffre6.Text = chiffre1h
                        Else
                            b.chiffre5.Text = chiffre1h
                            b.chiffre6.Text = chiffre4b
                        End If

                        b.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            b.chiffre5.Text = chiffre4b
                            b.chiffre6.Text = chiffre1h
                        Else
                            b.chiffre5.Text = chiffre1h
                            b.chiffre6.Text = chiffre4b
                        End If
                        b.signe3.Text = ":"
                    End If
                End If
                    ' The blank-row, total and label rules below match case 1, applied to trd2 and
                    ' trh2. They sit inside the trg2 test, so no form is touched when case 2 did
                    ' not snap.
                    If trd2 = 0 Then
                        b.chiffre3.Text = "/"
                        b.chiffre4.Text = "/"
                        b.resultat2.Text = "/"
                        b.resultat2.Enabled = False
                    End If
                    If trh2 = 0 Then
                        b.chiffre5.Text = "/"
                        b.chiffre6.Text = "/"
                        b.resultat3.Text = "/"
                        b.resultat3.Enabled = False

                    End If
                    If trd2 = 0 And trh2 = 0 Then
                        b.total.Text = "/"
                        b.total.Enabled = False
                    End If
                    If chiffremultiple = 1 Then
                        b.m1.Text = nombrechiffre & " x"
                        b.m2.Text = nombrechiffre & " x"
                        If trd2 = 1 Then
                            b.m3.Text = nombrechiffre & " x"
                            b.m4.Text = nombrechiffre & " x"
                        End If
                        If trh2 = 1 Then
                            b.m5.Text = nombrechiffre & " x"
                            b.m6.Text = nombrechiffre & " x"
                        End If
                    End If
                End If
            End If
        ' Case 3, reached only when neither earlier case snapped, tries the piece 53 px below a
        ' placed triangle at the same Left. That triangle's b key must carry code 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And (triangle36_6.Top < socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' The window is applied to the piece's offset from the spot 53 px
                                ' below the candidate. Example: a candidate at Top 200, Left 100
                                ' and a drop at Top 248, Left 95 give offsets -5 and -5, so the
                                ' piece snaps to Top 253, Left 100.
                                If (triangle36_6.Top - ctrl.Top - 53 <= 10) And (triangle36_6.Top - ctrl.Top - 53 >= -10) And (triangle36_6.Left - ctrl.Left <= 10) And (triangle36_6.Left - ctrl.Left >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        chiffre2b = chiffreb
                                        triangle36_6.Top = ctrl.Top + 53
                                        triangle36_6.Left = ctrl.Left
                                        triangle36_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle36_6.Top = triangle36_1.Top
                                        triangle36_6.Left = triangle36_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next

                Next
            Next

            ' The neighbour on the left must sit exactly 30 px away at the same Top. Its d key
            ' must carry code 1 or 4, and its number goes into chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle36_6.Left - 30 = ctrl2.Left And triangle36_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle36_6.Top = triangle36_1.Top
                                            triangle36_6.Left = triangle36_1.Left
                                            triangle36_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' The neighbour on the right must sit exactly 30 px away. Its g key must carry code 2
            ' or 4, its number goes into chiffre4g, and it is flagged by trh3 even though it lies
            ' to the side.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle36_6.Left + 30 = ctrl3.Left And triangle36_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle36_6.Top = triangle36_1.Top
                                            triangle36_6.Left = triangle36_1.Left
                                            triangle36_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap check again, run for case 3.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle36_6.Top = ctrl4.Top And triangle36_6.Left = ctrl4.Left And ctrl4.Name <> "triangle36_6" Then
                                    triangle36_6.Enabled = True
                                    triangle36_6.Top = triangle36_1.Top
                                    triangle36_6.Left = triangle36_1.Left
                                    triangle36_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        ' The form for case 3 pairs chiffre2b with chiffre1h in row 1, chiffre3d with chiffre1g in
        ' row 2, and chiffre4g with chiffre1d in row 3.
        If trg3 = 1 Then
            Dim c As New calculseul
            c.Show()
            If operation = 1 Then
                c.chiffre1.Text = chiffre2b
                c.chiffre2.Text = chiffre1h
                c.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2b > chiffre1h Then
                    c.chiffre1.Text = chiffre2b
                    c.chiffre2.Text = chiffre1h
                Else
                    c.chiffre1.Text = chiffre1h
                    c.chiffre2.Text = chiffre2b
                End If

                c.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    c.chiffre1.Text = chiffre2b
                    c.chiffre2.Text = chiffre1h
                Else
                    c.chiffre1.Text = chiffre1h
                    c.chiffre2.Text = chiffre2b
                End If
                c.signe1.Text = "x"
            ElseIf operation = 4 Then

                If chiffre2b > chiffre1h Then
                    c.chiffre1.Text = chiffre2b
                    c.chiffre2.Text = chiffre1h
                Else
                    c.chiffre1.Text = chiffre1h
                    c.chiffre2.Text = chiffre2b
                End If
                c.signe1.Text = ":"
            End If

            If trd3 = 1 Then

                If operation = 1 Then
                    c.chiffre3.Text = chiffre3d
                    c.chiffre4.Text = chiffre1g
                    c.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3d > chiffre1g Then
                        c.chiffre3.Text = chiffre3d
                        c.chiffre4.Text = chiffre1g
                    Else
                        c.chiffre3.Text = chiffre1g
                        c.chiffre4.Text = chiffre3d
                    End If

                    c.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        c.chiffre3.Text = chiffre3d
                        c.chiffre4.Text = chiffre1g
                    Else
                        c.chiffre3.Text = chiffre1g
                        c.chiffre4.Text = chiffre3d
                    End If

                    c.signe2.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre3d > chiffre1g Then
                        c.chiffre3.Text = chiffre3d
                        c.chiffre4.Text = chiffre1g
                    Else
                        c.chiffre3.Text = chiffre1g
                        c.chiffre4.Text = chiffre3d
                    End If
                    c.signe2.Text = ":"
                End If
            End If
            If trh3 = 1 Then

                If operation = 1 Then
                    c.chiffre5.Text = chiffre4g
                    c.chiffre6.Text = chiffre1d
                    c.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4g > chiffre1d Then
                        c.chiffre5.Text = chiffre4g
                        c.chiffre6.Text = chiffre1d
                    Else
                        c.chiffre5.Text = chiffre1d
                        c.chiffre6.Text = chiffre4g
                    End If

                    c.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        c.chiffre5.Text = chiffre4g
                        c.chiffre6.Text = chiffre1d
                    Else
                        c.chiffre5.Text = chiffre1d
                        c.chiffre6.Text = chiffre4g
                    End If

                    c.signe3.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre4g > chiffre1d Then
                        c.chiffre5.Text = chiffre4g
                        c.chiffre6.Text = chiffre1d
                    Else
                        c.chiffre5.Text = chiffre1d
                        c.chiffre6.Text = chiffre4g
                    End If
                    c.signe3.Text = ":"
                End If
            End If
            ' Blank rows, the total box and the label prefixes follow the same rules as in the
            ' other two forms.
            If trd3 = 0 Then
                c.chiffre3.Text = "/"
                c.chiffre4.Text = "/"
                c.resultat2.Text = "/"
                c.resultat2.Enabled = False
            End If
            If trh3 = 0 Then
                c.chiffre5.Text = "/"
                c.chiffre6.Text = "/"
                c.resultat3.Text = "/"
                c.resultat3.Enabled = False

            End If
            If trd3 = 0 And trh3 = 0 Then
                c.total.Text = "/"
                c.total.Enabled = False
            End If
            If chiffremultiple = 1 Then
                c.m1.Text = nombrechiffre & " x"
                c.m2.Text = nombrechiffre & " x"
                If trd3 = 1 Then
                    c.m3.Text = nombrechiffre & " x"
                    c.m4.Text = nombrechiffre & " x"
                End If
                If trh3 = 1 Then
                    c.m5.Text = nombrechiffre & " x"
                    c.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        End If
        ' When nothing snapped, the piece goes back to triangle36_1's position; this path opens no
        ' form and leaves the counter unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle36_6.Top = triangle36_1.Top
            triangle36_6.Left = triangle36_1.Left
        End If
        ' The counter rises by one per successful snap. Drops that end through one of the Exit Sub
        ' paths above never get here, so rejected placements are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
