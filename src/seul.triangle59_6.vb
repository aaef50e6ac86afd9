' Handles the release of the draggable triangle tile triangle59_6 on Panel1: a right release swaps
' it for triangle59_1, and a left release tries to lock it against a tile already placed, first
' beside that tile's right edge, then beside its left edge, then below it. A snap is accepted only
' when the touching edge's colour code is in an allowed set; the code sets couleur1, calls
' couleur_triangle, then reads couleur. Each touching edge also yields a number, taken by setting
' chiffre, calling chiffrage and reading chiffred, chiffreg or chiffreb. Up to three pairs, each a
' neighbour's edge number against this tile's fixed edge number, are written into a new calculseul
' form with the sign chosen by operation. A rejected colour or an overlap sends the tile back to
' triangle59_1's position and ends the method early; a snap raises compteurtriangle.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The three placement attempts run in order, and each runs only if the earlier ones did not
    ''' snap: trg1 for beside a placed tile's right edge, trg2 for beside its left edge, trg3 for
    ''' below it. After a snap, further neighbours are looked for at exact offsets, one number pair
    ''' is collected for each, and a calculseul form shows them. A rejected colour or an overlap
    ''' leaves the method before any form opens or compteur changes.
    ''' </summary>
    Private Sub triangle59_6_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle59_6.MouseUpEvent
        ' The right button swaps this tile for triangle59_1, whose position is also where every
        ' rejected drop returns. The placement checks below do not run after a right release.
        If e.button = 2 Then
            ' Only visibility and z-order change here; neither control is moved, so triangle59_1
            ' appears wherever it last sat.
            triangle59_6.Visible = False
            triangle59_1.Visible = True
            triangle59_1.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown; a release of any button other than 1 or 2 still
        ' runs the placement checks below and leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags are shared fields: the suffix 1, 2 or 3 names the placement attempt,
        ' and trg, trd and trh record whether that attempt's first, second and third pair was
        ' found. They must start at 0 on every release, because the If tests further down read
        ' them, and a stale 1 would fill a form row from an earlier drop.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This tile's fixed edge numbers: chiffre1g for its left edge, chiffre1d for its right
        ' edge, and chiffre1h for its upper edge, which meets the b edge of a tile above. Every
        ' pair the form shows puts one of these against a neighbour's number.
        chiffre1g = 1
        chiffre1d = 9
        chiffre1h = 3
        ' Attempt 1 puts this tile's left edge against the d edge of a placed tile. Only
        ' odd-numbered tiles (_1, _3, _5) are candidates, and a tile counts as placed when it is
        ' disabled, the same state a successful snap gives this tile.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' Each name, such as triangle12_3, is found by a linear scan of Panel1.Controls,
                ' so the 61 x 3 = 183 names each cost a full pass over the panel.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' The drop only counts when the tile's Top is above socle1.Top minus one
                        ' tile height; e.g. with socle1.Top = 500 and triangle1_1.Height = 53 the
                        ' limit is 447, so Top 440 is tested and Top 460 is ignored.
                        If ctrl.Enabled = False And triangle59_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' triangle12_3 gives coul12_3d; the length 12 just takes the rest of
                            ' the name. couleur1 must be set before couleur_triangle is called,
                            ' and couleur is read only after the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop window is ±10 px around the spot 30 px right of the
                            ' candidate on the same row: a candidate at Left 100, Top 200 accepts
                            ' a tile at Left 135, Top 195 (differences 5 and -5), which then snaps
                            ' to Left 130, Top 200.
                            If triangle59_6.Top - ctrl.Top <= 10 And triangle59_6.Top - ctrl.Top >= -10 And triangle59_6.Left - (ctrl.Left + 30) <= 10 And triangle59_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Any colour code from 1 to 4 on the candidate's d edge is
                                ' accepted; any other value rejects the drop at once, even if a
                                ' candidate later in the scan would have fitted.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffrage is driven through the chiffre field the same way
                                    ' couleur_triangle is driven through couleur1, and its result
                                    ' is read from chiffred and kept in chiffre2d for row 1 of the
                                    ' form.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile takes the candidate's Top and the Left 30 px to its
                                    ' right, so the neighbour tests below can compare exact
                                    ' coordinates.
                                    triangle59_6.Top = ctrl.Top
                                    triangle59_6.Left = ctrl.Left + 30
                                    ' Disabling marks this tile as placed. The scan keeps going,
                                    ' so a later candidate whose window also holds the new
                                    ' position would snap the tile again and overwrite chiffre2d.
                                    triangle59_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Exit Sub here skips attempts 2 and 3 as well as the counter,
                                    ' so a colour mismatch on the nearest tile ends the whole
                                    ' drop.
                                    triangle59_6.Top = triangle59_1.Top
                                    triangle59_6.Left = triangle59_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a
        ' With the tile snapped, look for a placed tile exactly 30 px to its right on the same
        ' row; exact equality is enough because the snap copied the neighbour's Top and placed
        ' Left on the 30 px step.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The right-hand neighbour touches with its g edge, so its g
                                ' colour and number are read; only colour 2 or 4 is accepted
                                ' there.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle59_6.Left + 30 = ctrl2.Left And triangle59_6.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' This number goes into row 2 of the form, paired with
                                        ' chiffre1d, this tile's right edge.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' This rejection also re-enables the tile, which the snap
                                        ' above had disabled; chiffre2d keeps its value, but no
                                        ' form is shown and the counter is not raised.
                                        triangle59_6.Top = triangle59_1.Top
                                        triangle59_6.Left = triangle59_1.Left
                                        triangle59_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Next, a placed tile exactly 53 px above with the same Left; 53 is the vertical step used
        ' by every above or below test in this method.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' The tile above touches with its bottom (b) edge, which must have
                                ' colour 3 or 4; its number becomes chiffre4b for row 3, paired
                                ' with chiffre1h.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle59_6.Top - 53 = ctrl3.Top And triangle59_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle59_6.Top = triangle59_1.Top
                                        triangle59_6.Left = triangle59_1.Left
                                        triangle59_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The overlap check runs whether or not attempt 1 snapped: a placed even-numbered tile
        ' (_2, _4, _6) at exactly this position sends the tile back.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle59_6 is itself even-numbered
                            ' and, after a snap, is disabled at this very spot, so it would
                            ' otherwise match itself.
                            If triangle59_6.Top = ctrl4.Top And triangle59_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle59_6" Then
                                triangle59_6.Enabled = True
                                triangle59_6.Top = triangle59_1.Top
                                triangle59_6.Left = triangle59_1.Left
                                triangle59_6.Enabled = True
                                ' Leaving here also skips attempts 2 and 3, so an overlap found
                                ' after a failed attempt 1 ends the drop without trying the other
                                ' sides.
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h
        ' A successful attempt 1 opens a new calculseul form on every such release; Timer2 and
        ' valide are set each time a form opens.
        If trg1 = 1 Then
            Dim calcul1 As New calculseul
            calcul1.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the sign: 1 adds, 2 subtracts, 3 multiplies and 4 divides. Any other
            ' value leaves chiffre1, chiffre2 and signe1 unwritten by this method.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the greater value goes first, e.g. chiffre2d = 4 against
                ' chiffre1g = 1 gives 4 - 1; when the two are equal, the Else branch writes the
                ' same pair.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer, and Int(2 * Rnd() + 1) is 1 or 2: Rnd
                ' 0.3 gives Int(1.6) = 1 and Rnd 0.7 gives Int(2.4) = 2, so each operand order
                ' comes up with equal odds.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands like subtraction, greater first, e.g. chiffre2d = 6
                ' against chiffre1g = 1 gives 6 : 1.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbour was found; it pairs chiffre3g
            ' with chiffre1d under the same four operation rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when the tile above was found; it pairs chiffre4b with
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4b
                    calcul1.chiffre6.Text = chiffre1h
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If
            ' A missing row shows "/" in both operands and in its result box, and the box is
            ' disabled so it cannot take an answer.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If
            ' total is disabled only when both extra rows are missing, that is, when the form
            ' holds the single pair from row 1.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of a filled row gets nombrechiffre
            ' followed by " x"; the m labels of rows shown as "/" are not written.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Attempt 2 runs only if attempt 1 did not snap: this tile's right edge goes against the g
        ' edge of a placed tile, with the drop spot 30 px left of the candidate.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle59_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This is the same ±10 px window as attempt 1, centred on
                                ' ctrl.Left - 30: a candidate at Left 100, Top 200 accepts Left 60
                                ' to 80 and Top 190 to 210, and snaps the tile to Left 70, Top
                                ' 200.
                                If triangle59_6.Top - ctrl.Top <= 10 And triangle59_6.Top - ctrl.Top >= -10 And triangle59_6.Left - (ctrl.Left - 30) <= 10 And triangle59_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The candidate's g edge must have colour 2 or 4, the same set
                                    ' attempt 1 demands of a right-hand neighbour's g edge.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle59_6.Top = ctrl.Top
                                        triangle59_6.Left = ctrl.Left - 30
                                        triangle59_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path and is never
                                        ' cleared in this method.
                                        gauche = 1
                                    Else
                                        triangle59_6.Top = triangle59_1.Top
                                        triangle59_6.Left = triangle59_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' The second pair in attempt 2 is a placed tile exactly 30 px to the left; its d edge
            ' accepts colours 1 to 4, and its number goes into chiffre3d, paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle59_6.Left - 30 = ctrl2.Left And triangle59_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle59_6.Top = triangle59_1.Top
                                            triangle59_6.Left = triangle59_1.Left
                                            triangle59_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The third pair is the tile 53 px above, checked as in attempt 1 and written to
            ' chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle59_6.Top - 53 = ctrl3.Top And triangle59_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle59_6.Top = triangle59_1.Top
                                            triangle59_6.Left = triangle59_1.Left
                                            triangle59_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap test is repeated because attempt 2 may have moved the tile to a spot
            ' that attempt 1's check never saw.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle59_6.Top = ctrl4.Top And triangle59_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle59_6" Then
                                    triangle59_6.Enabled = True
                                    triangle59_6.Top = triangle59_1.Top
                                    triangle59_6.Left = triangle59_1.Left
                                    triangle59_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' Attempt 2's form follows the same layout: row 1 is the snapped neighbour's chiffre2g
            ' against chiffre1d, row 2 the left neighbour's chiffre3d against chiffre1g, and row 3
            ' the tile above.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                ' Here chiffre1d is the partner, because the snapped neighbour lies on this tile's
                ' right side.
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
                    mul = Int((2 * Rnd()) + 1)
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
                ' Row 2 uses chiffre1g, since the neighbour found at Left - 30 touches this tile's
                ' left edge.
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
                        mul = Int((2 * Rnd()) + 1)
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
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If
                ' Blank rows and total follow the same "/" and disable rules as in attempt 1.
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
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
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
        ' Attempt 3 runs only if both side attempts failed: the tile hangs below a placed tile,
        ' with its upper edge against that tile's b edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle59_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is ±10 px around the spot 53 px below the candidate
                                ' in the same column: a candidate at Top 200, Left 100 accepts Top
                                ' 243 to 263 and Left 90 to 110, and the snap sets Top 253, Left
                                ' 100.
                                If triangle59_6.Top - ctrl.Top - 53 <= 10 And triangle59_6.Top - ctrl.Top - 53 >= -10 And triangle59_6.Left - ctrl.Left <= 10 And triangle59_6.Left - ctrl.Left >= -10 Then
                                    ' Only colour 3 or 4 on the b edge is accepted, the same set
                                    ' the upper-neighbour checks of attempts 1 and 2 use.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle59_6.Top = ctrl.Top + 53
                                        triangle59_6.Left = ctrl.Left
                                        triangle59_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle59_6.Top = triangle59_1.Top
                                        triangle59_6.Left = triangle59_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' In attempt 3, row 2 is the left neighbour (d edge, colours 1 to 4) and row 3 the
            ' right neighbour (g edge, colours 2 or 4), so trh3 and chiffre4g describe a side
            ' pair, not a tile above as in the other attempts.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle59_6.Left - 30 = ctrl2.Left And triangle59_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle59_6.Top = triangle59_1.Top
                                            triangle59_6.Left = triangle59_1.Left
                                            triangle59_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right-hand neighbour sits exactly 30 px to the right on the row the tile was
            ' just snapped to.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle59_6.Left + 30 = ctrl3.Left And triangle59_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle59_6.Top = triangle59_1.Top
                                            triangle59_6.Left = triangle59_1.Left
                                            triangle59_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap test runs a third time for the position attempt 3 may have set.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle59_6.Top = ctrl4.Top And triangle59_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle59_6" Then
                                    triangle59_6.Enabled = True
                                    triangle59_6.Top = triangle59_1.Top
                                    triangle59_6.Left = triangle59_1.Left
                                    triangle59_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' Row 1 of this form pairs chiffre2b, the number of the tile above, with chiffre1h.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = ":"
                End If
                ' Row 2 pairs the left neighbour's chiffre3d with chiffre1g, as in attempt 2.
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Row 3 pairs the right neighbour's chiffre4g with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If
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
                ' The " x" labels follow the same row rules as in the other two attempts.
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
        ' No attempt snapped, whether because the drop was too low against socle1 or lay outside
        ' every window, so the tile returns to triangle59_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle59_6.Top = triangle59_1.Top
            triangle59_6.Left = triangle59_1.Left
        End If
        ' compteurtriangle counts accepted drops: it rises once per release however many pairs
        ' were found, and only when no rejection or overlap ended the method earlier.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
