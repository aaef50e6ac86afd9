' Handles the release of the draggable tile triangle60_5. It tries to snap the tile beside an
' already placed tile, checks the colour codes of the touching sides, and on success opens a
' calculseul window with up to three exercises built from the side values. Three alternative
' phases try an anchor on the left, then on the right, then below. Each phase then looks for
' further neighbours at exact offsets and rejects a drop onto an occupied slot. couleur_triangle
' and chiffrage exchange data through shared fields that are set before each call and read after
' it. Any rejection returns the tile to triangle60_2's position and leaves the handler.
Partial Public Class jeua3
    Inherits Form

    'fin de carré
    Private Sub triangle60_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle60_5.MouseUpEvent
        ' Button 2 is the right button, which swaps this tile for triangle60_6. The handler leaves
        ' here, so the code below does not run.
        If e.button = 2 Then
            ' Only visibility and z-order change here; neither control is moved, so triangle60_6
            ' appears wherever it already stands.
            triangle60_5.Visible = False
            triangle60_6.Visible = True
            triangle60_6.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is cleared only for the left button; any other button except the right one
        ' falls through to the placement logic with the flag untouched.
        If e.button = 1 Then _mouseDown = False

        ' Every release starts with all nine flags at 0. The digit 1, 2 or 3 names the anchoring
        ' phase. trg marks that phase's anchor, and trd and trh mark extra neighbours found in it.
        ' Later phases test the earlier trg flags, so values left over from a previous drop would
        ' change which phases run.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed side values of this tile. chiffre1g is paired with the value of a neighbour on its
        ' left, chiffre1d with one on its right, and chiffre1b with one below it when the exercise
        ' rows are written.
        chiffre1g = 7
        chiffre1d = 5
        chiffre1b = 2

        ' Phase 1 looks for an anchor on the left. It builds every name triangleA_B with A from 1
        ' to 61 and B in 2, 4, 6, and scans all of Panel1's controls for each name: 183 full
        ' passes over the panel.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled controls are treated as placed, matching how this handler
                        ' disables triangle60_5 once it snaps. The height test keeps only anchors
                        ' whose top lies more than one triangle1_1 height above socle1's top. With
                        ' socle1.Top = 500 and a height of 53, a candidate at Top 447 or lower is
                        ' ignored.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-letter prefix "triangle", so
                            ' "triangle12_4" yields "12_4" and couleur1 becomes "coul12_4d". The
                            ' trailing letter picks which side's entry is read; "d" is used
                            ' whenever the neighbour lies to the left of this tile.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" 'Gestion Des Couleurs Des Triangles 
                            ' couleur1 is set before this call and couleur is tested after it. The
                            ' call runs for every placed candidate, including ones far from the
                            ' drop point.
                            couleur_triangle() 'Appel 
                            ' Snap test with a 10-pixel tolerance around the slot 30 px right of
                            ' the candidate. Candidate at Left 100, Top 200 and release at Left
                            ' 137, Top 195 give 137 - 130 = 7 and 195 - 200 = -5, both within ±10,
                            ' so the tile snaps to Left 130, Top 200.
                            If triangle60_5.Top - ctrl.Top <= 10 And triangle60_5.Top - ctrl.Top >= -10 And triangle60_5.Left - (ctrl.Left + 30) <= 10 And triangle60_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 3 and 4 fit this side. Any other code on a
                                ' tile within range rejects the drop at once, even if another
                                ' candidate further on would have fitted.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage is given the same "coul…d" name through chiffre,
                                    ' and its side value is read from chiffred and kept in
                                    ' chiffre2d before any further chiffrage call.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile is aligned exactly on the slot because the
                                    ' neighbour and overlap scans that follow compare positions
                                    ' with = rather than with a tolerance.
                                    triangle60_5.Top = ctrl.Top
                                    triangle60_5.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed. The later rejection
                                    ' branches set Enabled back to True so it no longer counts as
                                    ' placed.
                                    triangle60_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejection sends the tile back to triangle60_2's current
                                    ' position and leaves before the window and the counter are
                                    ' reached.
                                    triangle60_5.Top = triangle60_2.Top
                                    triangle60_5.Left = triangle60_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Phase 1, right neighbour. This runs only after an anchor was found, because it relies on
        ' the tile's exact snapped position. A placed even-numbered tile exactly 30 px to the
        ' right at the same Top is read through its "g" entry.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" 'Gestion Des Couleurs Des Triangles 
                                couleur_triangle()
                                ' Exact match only. For a tile at Left 130, Top 200, the neighbour
                                ' must be at Left 160, Top 200.
                                If triangle60_5.Left + 30 = ctrl2.Left And triangle60_5.Top = ctrl2.Top Then 'triangle 8 scotties
                                    ' The right neighbour is accepted for codes 2 or 4, unlike the
                                    ' 3 or 4 asked of a left neighbour. Any other code undoes the
                                    ' whole placement, including the anchor already accepted.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' Kept as chiffre3g and paired later with chiffre1d in the
                                        ' second exercise row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle60_5.Top = triangle60_2.Top
                                        triangle60_5.Left = triangle60_2.Left
                                        ' Enabled is restored because the anchor step had already
                                        ' disabled the tile.
                                        triangle60_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Phase 1, lower neighbour. A placed tile exactly 53 px below, with the same Left, is read
        ' through its "h" entry.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" 'Gestion Des Couleurs Des Triangles 
                                couleur_triangle()
                                ' For a tile at Top 200, Left 130, the neighbour must be at Top
                                ' 253, Left 130.
                                If triangle60_5.Top + 53 = ctrl3.Top And triangle60_5.Left = ctrl3.Left Then 'triangle 8 scotties
                                    ' Every colour code from 1 to 4 is accepted for the lower
                                    ' neighbour; only a code outside that range rejects the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is shared by all three phases. It is paired
                                        ' with chiffre1b in the third exercise row.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle60_5.Top = triangle60_2.Top
                                        triangle60_5.Left = triangle60_2.Left
                                        triangle60_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check, run whether or not an anchor was found. A placed odd-numbered tile (B in
        ' 1, 3, 5) at exactly this tile's Top and Left means the slot is taken.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes triangle60_5 itself. This loop also visits
                            ' it, and it is disabled after snapping, so it would always match its
                            ' own position.
                            If triangle60_5.Top = ctrl4.Top And triangle60_5.Left = ctrl4.Left And ctrl4.Name <> "triangle60_5" Then
                                ' The tile is unmarked as placed and sent back to triangle60_2's
                                ' position. Leaving here skips the exercise window and the
                                ' counter.
                                triangle60_5.Enabled = True
                                triangle60_5.Top = triangle60_2.Top
                                triangle60_5.Left = triangle60_2.Left
                                triangle60_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'calcul seul
        If trg1 = 1 Then
            ' One calculseul window opens per successful first-phase drop. It is shown first and
            ' its fields are filled afterwards on the visible form.
            Dim form15 As New calculseul
            form15.Show()
            ' operation selects the exercise type for all rows: 1 addition, 2 subtraction, 3
            ' multiplication, 4 division. For any other value, the operand and sign fields keep
            ' whatever calculseul starts with.
            If operation = 1 Then
                form15.chiffre1.Text = chiffre2d
                form15.chiffre2.Text = chiffre1g
                form15.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the greater operand first, so the expected difference is not
                ' negative. With chiffre2d = 3 and chiffre1g = 7 the row reads 7 - 3. Equal values
                ' take the Else branch, which gives the same row.
                If chiffre2d > chiffre1g Then
                    form15.chiffre1.Text = chiffre2d
                    form15.chiffre2.Text = chiffre1g
                Else
                    form15.chiffre1.Text = chiffre1g
                    form15.chiffre2.Text = chiffre2d
                End If
                form15.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer, and since Rnd is in [0, 1), Int(2 *
                ' Rnd() + 1) is 1 or 2. For example, Rnd = 0.73 gives Int(2.46) = 2, which puts
                ' chiffre1g first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    form15.chiffre1.Text = chiffre2d
                    form15.chiffre2.Text = chiffre1g
                Else
                    form15.chiffre1.Text = chiffre1g
                    form15.chiffre2.Text = chiffre2d
                End If
                form15.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same ordering as subtraction: operands 2 and 7 are shown as 7
                ' : 2.
                If chiffre2d > chiffre1g Then
                    form15.chiffre1.Text = chiffre2d
                    form15.chiffre2.Text = chiffre1g
                Else
                    form15.chiffre1.Text = chiffre1g
                    form15.chiffre2.Text = chiffre2d
                End If
                form15.signe1.Text = ":"
            End If

            ' The second row is filled only when a right neighbour was found: its chiffre3g
            ' against this tile's chiffre1d, with the same ordering rule per operation as the
            ' first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    form15.chiffre3.Text = chiffre3g
                    form15.chiffre4.Text = chiffre1d
                    form15.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        form15.chiffre3.Text = chiffre3g
                        form15.chiffre4.Text = chiffre1d
                    Else
                        form15.chiffre3.Text = chiffre1d
                        form15.chiffre4.Text = chiffre3g
                    End If
                    form15.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        form15.chiffre3.Text = chiffre3g
                        form15.chiffre4.Text = chiffre1d
                    Else
                        form15.chiffre3.Text = chiffre1d
                        form15.chiffre4.Text = chiffre3g
                    End If
                    form15.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        form15.chiffre3.Text = chiffre3g
                        form15.chiffre4.Text = chiffre1d
                    Else
                        form15.chiffre3.Text = chiffre1d
                        form15.chiffre4.Text = chiffre3g
                    End If
                    form15.signe2.Text = ":"
                End If
            End If

            ' The third row is filled only when a lower neighbour was found, pairing chiffre4h
            ' with chiffre1b under the same ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    form15.chiffre5.Text = chiffre4h
                    form15.chiffre6.Text = chiffre1b
                    form15.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        form15.chiffre5.Text = chiffre4h
                        form15.chiffre6.Text = chiffre1b
                    Else
                        form15.chiffre5.Text = chiffre1b
                        form15.chiffre6.Text = chiffre4h
                    End If
                    form15.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        form15.chiffre5.Text = chiffre4h
                        form15.chiffre6.Text = chiffre1b
                    Else
                        form15.chiffre5.Text = chiffre1b
                        form15.chiffre6.Text = chiffre4h
                    End If
                    form15.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        form15.chiffre5.Text = chiffre4h
                        form15.chiffre6.Text = chiffre1b
                    Else
                        form15.chiffre5.Text = chiffre1b
                        form15.chiffre6.Text = chiffre4h
                    End If
                    form15.signe3.Text = ":"
                End If
            End If

            ' Rows without a neighbour show "/" in both operands and the result, and their result
            ' box is disabled, leaving input only on rows that have an operand pair.
            If trd1 = 0 Then
                form15.chiffre3.Text = "/"
                form15.chiffre4.Text = "/"
                form15.resultat2.Text = "/"
                form15.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                form15.chiffre5.Text = "/"
                form15.chiffre6.Text = "/"
                form15.resultat3.Text = "/"
                form15.resultat3.Enabled = False
            End If
            ' The total box is disabled only when the first row stands alone; with a second or
            ' third row it stays active.
            If trd1 = 0 And trh1 = 0 Then
                form15.total.Text = "/"
                form15.total.Enabled = False
            End If

            'Chiffre multiple remplacement du x par un signe 
            If chiffremultiple = 1 Then
                ' Each label of the first row gets nombrechiffre followed by " x"; the labels of
                ' rows two and three change only when those rows exist.
                form15.m1.Text = nombrechiffre & " x"
                form15.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    form15.m3.Text = nombrechiffre & " x"
                    form15.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    form15.m5.Text = nombrechiffre & " x"
                    form15.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Phase 2 runs only when no left anchor was found. It is the same search mirrored, looking
        ' for a placed tile 30 px to the right of the drop, whose "g" entry must have code 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" 'Gestion Des Couleurs Des Triangles 
                                couleur_triangle() 'Appel 
                                ' Tolerance test around the slot 30 px left of the candidate.
                                ' Candidate at Left 160, Top 200 and drop at Left 125, Top 208
                                ' give 125 - 130 = -5 and 208 - 200 = 8, so the tile snaps to Left
                                ' 130, Top 200.
                                If triangle60_5.Top - ctrl.Top <= 10 And triangle60_5.Top - ctrl.Top >= -10 And triangle60_5.Left - (ctrl.Left - 30) <= 10 And triangle60_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's value is kept in chiffre2g and paired with
                                        ' chiffre1d in this phase's first row.
                                        chiffre2g = chiffreg
                                        triangle60_5.Top = ctrl.Top
                                        triangle60_5.Left = ctrl.Left - 30
                                        triangle60_5.Enabled = False
                                        trg2 = 1
                                        ' gauche = 1 records that this drop was anchored on a
                                        ' neighbour to the right of the tile.
                                        gauche = 1
                                    Else
                                        triangle60_5.Top = triangle60_2.Top
                                        triangle60_5.Left = triangle60_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'triangle 6

            If trg2 = 1 Then
                ' Phase 2, left neighbour. A placed tile exactly 30 px to the left, read through
                ' "d" and accepted for codes 3 or 4, gives chiffre3d for the second row.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'Gestion Des Couleurs Des Triangles 
                                    couleur_triangle()
                                    ' For a tile snapped at Left 130, the neighbour must be at
                                    ' Left 100 with the same Top.
                                    If triangle60_5.Left - 30 = ctrl2.Left And triangle60_5.Top = ctrl2.Top Then 'triangle 8 scotties
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle60_5.Top = triangle60_2.Top
                                            triangle60_5.Left = triangle60_2.Left
                                            triangle60_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'triangle 7
            If trg2 = 1 Then
                ' Phase 2, lower neighbour. Same rule as in phase 1, with the same shared
                ' chiffre4h, flagged with trh2.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" 'Gestion Des Couleurs Des Triangles 
                                    couleur_triangle()
                                    If triangle60_5.Top + 53 = ctrl3.Top And triangle60_5.Left = ctrl3.Left Then 'triangle 8 scotties
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle60_5.Top = triangle60_2.Top
                                            triangle60_5.Left = triangle60_2.Left
                                            triangle60_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated because the mirrored snap may have moved the tile onto
            ' a slot another tile already holds.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle60_5.Top = ctrl4.Top And triangle60_5.Left = ctrl4.Left And ctrl4.Name <> "triangle60_5" Then
                                    triangle60_5.Enabled = True
                                    triangle60_5.Top = triangle60_2.Top
                                    triangle60_5.Left = triangle60_2.Left
                                    triangle60_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second-phase window. The anchor's chiffre2g is paired with chiffre1d, the left
            ' neighbour's chiffre3d with chiffre1g, and chiffre4h with chiffre1b.
            If trg2 = 1 Then
                'calcul seul
                Dim form16 As New calculseul
                form16.Show()
                If operation = 1 Then
                    form16.chiffre1.Text = chiffre2g
                    form16.chiffre2.Text = chiffre1d
                    form16.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        form16.chiffre1.Text = chiffre2g
                        form16.chiffre2.Text = chiffre1d
                    Else
                        form16.chiffre1.Text = chiffre1d
                        form16.chiffre2.Text = chiffre2g
                    End If
                    form16.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        form16.chiffre1.Text = chiffre2g
                        form16.chiffre2.Text = chiffre1d
                    Else
                        form16.chiffre1.Text = chiffre1d
                        form16.chiffre2.Text = chiffre2g
                    End If
                    form16.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        form16.chiffre1.Text = chiffre2g
                        form16.chiffre2.Text = chiffre1d
                    Else
                        form16.chiffre1.Text = chiffre1d
                        form16.chiffre2.Text = chiffre2g
                    End If
                    form16.signe1.Text = ":"
                End If

                ' Same ordering rules as in the first window: addition keeps the neighbour value
                ' first, subtraction and division put the greater first, and multiplication picks
                ' the order at random.
                If trd2 = 1 Then
                    If operation = 1 Then
                        form16.chiffre3.Text = chiffre3d
                        form16.chiffre4.Text = chiffre1g
                        form16.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            form16.chiffre3.Text = chiffre3d
                            form16.chiffre4.Text = chiffre1g
                        Else
                            form16.chiffre3.Text = chiffre1g
                            form16.chiffre4.Text = chiffre3d
                        End If
                        form16.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            form16.chiffre3.Text = chiffre3d
                            form16.chiffre4.Text = chiffre1g
                        Else
                            form16.chiffre3.Text = chiffre1g
                            form16.chiffre4.Text = chiffre3d
                        End If
                        form16.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            form16.chiffre3.Text = chiffre3d
                            form16.chiffre4.Text = chiffre1g
                        Else
                            form16.chiffre3.Text = chiffre1g
                            form16.chiffre4.Text = chiffre3d

                        End If
                        form16.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        form16.chiffre5.Text = chiffre4h
                        form16.chiffre6.Text = chiffre1b
                        form16.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            form16.chiffre5.Text = chiffre4h
                            form16.chiffre6.Text = chiffre1b
                        Else
                            form16.chiffre5.Text = chiffre1b
                            form16.chiffre6.Text = chiffre4h
                        End If
                        form16.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            form16.chiffre5.Text = chiffre4h
                            form16.chiffre6.Text = chiffre1b
                        Else
                            form16.chiffre5.Text = chiffre1b
                            form16.chiffre6.Text = chiffre4h
                        End If
                        form16.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            form16.chiffre5.Text = chiffre4h
                            form16.chiffre6.Text = chiffre1b
                        Else
                            form16.chiffre5.Text = chiffre1b
                            form16.chiffre6.Text = chiffre4h
                        End If
                        form16.signe3.Text = ":"
                    End If
                End If

                ' As in the first window, missing rows are blanked with "/" and their result boxes
                ' disabled. The total is disabled only when the first row is alone.
                If trd2 = 0 Then
                    form16.chiffre3.Text = "/"
                    form16.chiffre4.Text = "/"
                    form16.resultat2.Text = "/"
                    form16.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    form16.chiffre5.Text = "/"
                    form16.chiffre6.Text = "/"
                    form16.resultat3.Text = "/"
                    form16.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    form16.total.Text = "/"
                    form16.total.Enabled = False
                End If

                'Chiffre multiple remplacement du x par un signe 
                If chiffremultiple = 1 Then
                    ' The multiplier labels follow the same rule as the first window: rows two and
                    ' three get them only when present.
                    form16.m1.Text = nombrechiffre & " x"
                    form16.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        form16.m3.Text = nombrechiffre & " x"
                        form16.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        form16.m5.Text = nombrechiffre & " x"
                        form16.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Phase 3 runs only when neither lateral anchor matched. The tile is placed directly above
        ' a placed tile, whose "h" entry may carry any code from 1 to 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h" 'Gestion Des Couleurs Des Triangles 
                                couleur_triangle() 'Appel 
                                ' Vertical tolerance around the slot 53 px above the candidate.
                                ' With candidate Top 300 and drop Top 250, 250 - 300 + 53 = 3, so
                                ' the tile snaps to Top 247 at the candidate's Left, provided Left
                                ' also differs by at most 10.
                                If triangle60_5.Top - ctrl.Top + 53 <= 10 And triangle60_5.Top - ctrl.Top + 53 >= -10 And triangle60_5.Left - ctrl.Left <= 10 And triangle60_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre2h is paired with chiffre1b in the first row of
                                        ' this phase's window.
                                        chiffre2h = chiffreh
                                        triangle60_5.Top = ctrl.Top - 53
                                        triangle60_5.Left = ctrl.Left
                                        ' The tile is marked as placed; the neighbour scans below
                                        ' re-enable it if they reject the drop.
                                        triangle60_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle60_5.Top = triangle60_2.Top
                                        triangle60_5.Left = triangle60_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'triangle 6

            If trg3 = 1 Then
                ' Phase 3, left neighbour. A placed tile exactly 30 px to the left, with code 3 or
                ' 4 on its "d" entry, is stored in chiffre3d and flagged with trd3.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'Gestion Des Couleurs Des Triangles 
                                    couleur_triangle()
                                    If triangle60_5.Left - 30 = ctrl2.Left And triangle60_5.Top = ctrl2.Top Then 'triangle 8 scotties
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle60_5.Top = triangle60_2.Top
                                            triangle60_5.Left = triangle60_2.Left
                                            triangle60_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'triangle 7
            If trg3 = 1 Then
                ' Phase 3, right neighbour. A placed tile exactly 30 px to the right, with code 2
                ' or 4 on its "g" entry, is stored in chiffre3g and sets the same trd3 flag as the
                ' left neighbour scan.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g" 'Gestion Des Couleurs Des Triangles 
                                    couleur_triangle()
                                    If triangle60_5.Left + 30 = ctrl3.Left And triangle60_5.Top = ctrl3.Top Then 'triangle 8 scotties
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle60_5.Top = triangle60_2.Top
                                            triangle60_5.Left = triangle60_2.Left
                                            triangle60_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap check for the position chosen by phase 3, with the same exclusion of
            ' triangle60_5 itself.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle60_5.Top = ctrl4.Top And triangle60_5.Left = ctrl4.Left And ctrl4.Name <> "triangle60_5" Then
                                    triangle60_5.Enabled = True
                                    triangle60_5.Top = triangle60_2.Top
                                    triangle60_5.Left = triangle60_2.Left
                                    triangle60_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Third-phase window. The first row pairs chiffre2h with chiffre1b, and the second row
            ' pairs chiffre3d with chiffre1g when trd3 is set.
            If trg3 = 1 Then
                'calcul seul
                Dim form17 As New calculseul
                form17.Show()
                ' Same operation codes and ordering rules as the other two windows.
                If operation = 1 Then
                    form17.chiffre1.Text = chiffre2h
                    form17.chiffre2.Text = chiffre1b
                    form17.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        form17.chiffre1.Text = chiffre2h
                        form17.chiffre2.Text = chiffre1b
                    Else
                        form17.chiffre1.Text = chiffre1b
                        form17.chiffre2.Text = chiffre2h
                    End If
                    form17.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        form17.chiffre1.Text = chiffre2h
                        form17.chiffre2.Text = chiffre1b
                    Else
                        form17.chiffre1.Text = chiffre1b
                        form17.chiffre2.Text = chiffre2h
                    End If
                    form17.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        form17.chiffre1.Text = chiffre2h
                        form17.chiffre2.Text = chiffre1b
                    Else
                        form17.chiffre1.Text = chiffre1b
                        form17.chiffre2.Text = chiffre2h
                    End If
                    form17.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        form17.chiffre3.Text = chiffre3d
                        form17.chiffre4.Text = chiffre1g
                        form17.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            form17.chiffre3.Text = chiffre3d
                            form17.chiffre4.Text = chiffre1g
                        Else
                            form17.chiffre3.Text = chiffre1g
                            form17.chiffre4.Text = chiffre3d
                        End If
                        form17.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            form17.chiffre3.Text = chiffre3d
                            form17.chiffre4.Text = chiffre1g
                        Else
                            form17.chiffre3.Text = chiffre1g
                            form17.chiffre4.Text = chiffre3d
                        End If
                        form17.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            form17.chiffre3.Text = chiffre3d
                            form17.chiffre4.Text = chiffre1g
                        Else
                            form17.chiffre3.Text = chiffre1g
                            form17.chiffre4.Text = chiffre3d

                        End If
                        form17.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        form17.chiffre5.Text = chiffre4h
                        form17.chiffre6.Text = chiffre1b
                        form17.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            form17.chiffre5.Text = chiffre4h
                            form17.chiffre6.Text = chiffre1b
                        Else
                            form17.chiffre5.Text = chiffre1b
                            form17.chiffre6.Text = chiffre4h
                        End If
                        form17.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            form17.chiffre5.Text = chiffre4h
                            form17.chiffre6.Text = chiffre1b
                        Else
                            form17.chiffre5.Text = chiffre1b
                            form17.chiffre6.Text = chiffre4h
                        End If
                        form17.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            form17.chiffre5.Text = chiffre4h
                            form17.chiffre6.Text = chiffre1b
                        Else
                            form17.chiffre5.Text = chiffre1b
                            form17.chiffre6.Text = chiffre4h
                        End If
                        form17.signe3.Text = ":"
                    End If
                End If

                ' Rows whose flag is 0 are blanked and their result boxes disabled, and the total
                ' is disabled when only the first row remains, as in the other windows.
                If trd3 = 0 Then
                    form17.chiffre3.Text = "/"
                    form17.chiffre4.Text = "/"
                    form17.resultat2.Text = "/"
                    form17.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    form17.chiffre5.Text = "/"
                    form17.chiffre6.Text = "/"
                    form17.resultat3.Text = "/"
                    form17.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    form17.total.Text = "/"
                    form17.total.Enabled = False
                End If

                'Chiffre multiple remplacement du x par un signe 
                If chiffremultiple = 1 Then
                    ' Multiplier labels for the rows of this window, added only when
                    ' chiffremultiple is 1.
                    form17.m1.Text = nombrechiffre & " x"
                    form17.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        form17.m3.Text = nombrechiffre & " x"
                        form17.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        form17.m5.Text = nombrechiffre & " x"
                        form17.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' compteurtriangle counts accepted drops and is shown in the compteur label. Drops
        ' rejected above have already left the handler, so they never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No anchor was found in any phase, so the tile goes back to triangle60_2's position.
        ' Enabled is left as is, since no snap disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle60_5.Top = triangle60_2.Top
            triangle60_5.Left = triangle60_2.Left
        End If
    End Sub
End Class
