' Handles the mouse release on the draggable piece triangle6_1 inside Panel1. A right-button
' release swaps it for triangle6_2, and a left release tries to snap it next to an already placed
' piece. Three placement cases are tried in turn: an anchor to its left, then one to its right,
' then one below. After a snap, the other sides are matched exactly against placed pieces; each
' match is accepted only for certain couleur values, and its number comes from the chiffre fields
' after chiffrage. On success a calculseul window is filled with one operation row per matched
' side and compteur is updated; any refusal sends the piece back to triangle6_2's position.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The left-release path runs in a fixed order. It resets the flags, tries case one, tries case
    ''' two only if case one did not snap, and tries case three only if neither did. Inside each
    ''' case the anchor scan must come first, because the exact side tests and the occupancy test
    ''' all read the position that scan snapped the piece to.
    ''' </summary>
    Private Sub triangle6_1_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle6_1.MouseUpEvent
        ' Button codes follow the VB6 convention: 2 is the right button, 1 the left. After a
        ' right-button release the placement checks below do not run.
        If e.button = 2 Then
            ' Visible = 0 converts to False. triangle6_1 keeps its position, and BringToFront
            ' raises triangle6_2 within its container's z-order so it is not hidden behind other
            ' controls.
            Me.triangle6_1.Visible = 0
            Me.triangle6_2.Visible = True
            Me.triangle6_2.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' The drag state in _mouseDown is cleared only for a left-button release.
            _mouseDown = False
        End If
        ' The nine match flags are not declared here, so they keep their values between releases
        ' and must be reset each time. trg1, trg2 and trg3 record which placement case snapped the
        ' piece. The trd and trh flags record whether its second and third sides also touched a
        ' placed piece. Stale values would open the window or add rows for a drop that matched
        ' nothing.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers for this piece's own sides, as the operation rows below show. chiffre1g is
        ' paired with a neighbour lying to its left, chiffre1d with one to its right, and
        ' chiffre1b with one below.
        chiffre1g = 8
        chiffre1d = 8
        chiffre1b = 5

        'triangle à droite du triangle déplacé
        For a = 1 To 61 Step 1
            ' Candidate names are triangleN_M for N from 1 to 61 and even M of 2, 4 and 6. Each
            ' name is found by walking all of Panel1's controls, which makes 183 passes over the
            ' panel per scan. Only even-numbered pieces can serve as an anchor here.
            For b = 2 To 6 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                    ' Only placed pieces count, and a placed piece is disabled, as triangle6_1
                    ' itself becomes once it snaps. The Top test also excludes pieces near socle1.
                    ' For example, with socle1.Top 400 and triangle1_1.Height 50, only Tops under
                    ' 350 qualify.
                    If Not ctrl.Enabled And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                        ' Mid$ from character 9 skips the eight letters of "triangle", so
                        ' triangle12_4 gives "coul12_4d"; the length 12 simply takes the rest of
                        ' the name. The d suffix goes with an anchor lying to the left, whose
                        ' value is later paired with chiffre1g.
                        couleur1 = "coul" + Mid$(triangle, 9, 12) + "d"
                        ' couleur is tested right after this call, so couleur1 has to be set
                        ' before it and the position test comes after it.
                        couleur_triangle()
                        ' The drop counts when triangle6_1 is within 10 pixels vertically of the
                        ' anchor and within 10 pixels of the spot 30 pixels to its right. Example:
                        ' an anchor at Left 100, Top 200 and a drop at Left 137, Top 195 give 137
                        ' - 130 = 7 and 195 - 200 = -5. Both are in range, so the piece snaps to
                        ' Left 130, Top 200.
                        If (Me.triangle6_1.Top - ctrl.Top <= 10 And Me.triangle6_1.Top - ctrl.Top >= -10) And (Me.triangle6_1.Left - ((ctrl.Left) + 30) <= 10 And Me.triangle6_1.Left - ((ctrl.Left) + 30) >= -10) Then
                            ' Values 2 and 4 accept the anchor. Any other value sends the piece
                            ' back and ends the handler at once, even if a later candidate would
                            ' have fitted.
                            If couleur = 2 Or couleur = 4 Then
                                chiffre = "coul" + Mid$(triangle, 9, 12) + "d"
                                ' chiffrage works from the name in chiffre, and chiffred is read
                                ' right after it. The result becomes chiffre2d, the anchor's
                                ' operand in the first row.
                                chiffrage()
                                chiffre2d = chiffred
                                ' Snapping copies the anchor's Top and places the piece exactly 30
                                ' pixels to its right. The exact equality tests below depend on
                                ' this spacing.
                                Me.triangle6_1.Top = ctrl.Top
                                Me.triangle6_1.Left = ctrl.Left + 30
                                ' Disabling the piece marks it as placed, so the scans treat it
                                ' like the other placed pieces. The later refusal branches in this
                                ' handler enable it again.
                                triangle6_1.Enabled = 0
                                ' The scan keeps going after a snap, so the remaining candidate
                                ' names are still checked against the new position.
                                trg1 = 1
                            Else
                                ' The piece returns to triangle6_2's position. Exiting here also
                                ' skips the counter update at the end.
                                Me.triangle6_1.Top = triangle6_2.Top
                                Me.triangle6_1.Left = triangle6_2.Left
                                Exit Sub
                            End If
                        End If
                    End If
                    End If
                Next
            Next
        Next
        'triangle en haut droite du triangle déplacé
        If trg1 = 1 Then
            ' This runs only after a case-one snap. Because the position is now known, the
            ' neighbour must line up exactly, with no tolerance. A placed piece whose Left is 30
            ' greater at the same Top sits on the moved piece's right.
            For c = 1 To 61 Step 1
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                        If Not ctrl2.Enabled Then
                            ' The g suffix takes this right-hand neighbour's value, which is later
                            ' paired with chiffre1d in the second row.
                            couleur1 = "coul" + Mid$(triangle2, 9, 12) + "g"
                            couleur_triangle()
                            If (Me.triangle6_1.Left + 30 = ctrl2.Left And Me.triangle6_1.Top = ctrl2.Top) Then
                                ' Values 3 and 4 accept. Any other value undoes the whole
                                ' placement, including the disabled mark set at the snap, and
                                ' exits.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" + Mid$(triangle2, 9, 12) + "g"
                                    chiffrage()
                                    chiffre3g = chiffreg
                                    trd1 = 1
                                Else
                                    Me.triangle6_1.Top = triangle6_2.Top
                                    Me.triangle6_1.Left = triangle6_2.Left
                                    triangle6_1.Enabled = 1
                                    Exit Sub
                                End If
                            End If
                        End If
                        End If
                    Next
                Next
            Next
        End If
        'triangle en bas droite du triangle déplacé
        If trg1 = 1 Then
            ' Third side: a placed piece exactly 53 pixels lower at the same Left is the neighbour
            ' below. Its h value ends up in chiffre4h and is paired with chiffre1b.
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                        If Not ctrl3.Enabled Then
                            couleur1 = "coul" + Mid$(triangle3, 9, 12) + "h"
                            couleur_triangle()
                            If (Me.triangle6_1.Top + 53 = ctrl3.Top And Me.triangle6_1.Left = ctrl3.Left) Then
                                ' Values 1 and 4 accept here. Across all the side tests in this
                                ' handler, 4 is the one value every test accepts.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" + Mid$(triangle3, 9, 12) + "h"
                                    chiffrage()
                                    ' chiffre4h is shared by all three placement cases for the row
                                    ' below.
                                    chiffre4h = chiffreh
                                    trh1 = 1
                                Else
                                    Me.triangle6_1.Top = triangle6_2.Top
                                    Me.triangle6_1.Left = triangle6_2.Left
                                    triangle6_1.Enabled = 1
                                    Exit Sub
                                End If
                            End If
                        End If
                        End If
                    Next
                Next
            Next
        End If
        'case de l'opération a chercher
        For h = 1 To 61 Step 1
            ' Occupancy check. Names with odd second numbers 1, 3 and 5 are scanned, and a placed
            ' one sitting at exactly triangle6_1's position means the spot is taken. triangle6_1
            ' has such a name and, once snapped and disabled, would match itself, so it is
            ' excluded by name.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                    If Not ctrl4.Enabled Then

                            ' The test runs whether or not case one snapped.
                            If (Me.triangle6_1.Top = ctrl4.Top And Me.triangle6_1.Left = ctrl4.Left And ctrl4.Name <> "triangle6_1") Then
                            ' Both Enabled assignments restore the loose state. The piece goes
                            ' back to triangle6_2's position, and the handler exits before any
                            ' window opens or the counter changes.
                            triangle6_1.Enabled = 1
                            Me.triangle6_1.Top = triangle6_2.Top
                            Me.triangle6_1.Left = triangle6_2.Left
                            Me.triangle6_1.Enabled = True

                            Exit Sub
                            End If

                    End If
                    End If
                Next
            Next
        Next

        If trg1 = 1 Then
            ' Each successful drop creates a new calculseul window. The values written into its
            ' labels come from the fields set by the scans above.
            Dim operation10 As New calculseul
            operation10.Show()
            Timer2.Enabled = 1 'pour que la fenetre de valie dans calcul soit active et qu'on puisse agir dessus
            valide.Text = "1"
            ' operation chooses the arithmetic. 1 writes the pair in fixed order with +; 2 and 4
            ' put the operand that compares greater first, for - and :; 3 picks the order at
            ' random, for x.
            If operation = 1 Then
                operation10.chiffre1.Text = chiffre2d
                operation10.chiffre2.Text = chiffre1g
                operation10.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the greater operand comes first. With chiffre2d 3 and chiffre1g
                ' 8, the row reads 8 - 3.
                If chiffre2d > chiffre1g Then
                    operation10.chiffre1.Text = chiffre2d
                    operation10.chiffre2.Text = chiffre1g
                Else
                    operation10.chiffre1.Text = chiffre1g
                    operation10.chiffre2.Text = chiffre2d
                End If
                operation10.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer before each draw. Int(2 * Rnd() + 1)
                ' yields 1 or 2: Rnd below 0.5 gives 1 and keeps the anchor first, otherwise the
                ' pair is swapped. For example, Rnd 0.7 gives Int(2.4) = 2.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    operation10.chiffre1.Text = chiffre2d
                    operation10.chiffre2.Text = chiffre1g
                Else
                    operation10.chiffre1.Text = chiffre1g
                    operation10.chiffre2.Text = chiffre2d
                End If
                operation10.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the operand that compares greater on the left of the : sign.
                If chiffre2d > chiffre1g Then
                    operation10.chiffre1.Text = chiffre2d
                    operation10.chiffre2.Text = chiffre1g
                Else
                    operation10.chiffre1.Text = chiffre1g
                    operation10.chiffre2.Text = chiffre2d
                End If
                operation10.signe1.Text = ":"
            End If
            '################################################################
            If trd1 = 1 Then
                ' The second row uses signe2 and the pair chiffre3g and chiffre1d, with the same
                ' per-operation rules as the first row.
                If operation = 1 Then
                    operation10.chiffre3.Text = chiffre3g
                    operation10.chiffre4.Text = chiffre1d
                    operation10.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        operation10.chiffre3.Text = chiffre3g
                        operation10.chiffre4.Text = chiffre1d
                    Else
                        operation10.chiffre3.Text = chiffre1d
                        operation10.chiffre4.Text = chiffre3g
                    End If
                    operation10.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row makes its own random draw, so the rows of one multiplication window
                    ' can come out in different orders.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        operation10.chiffre3.Text = chiffre3g
                        operation10.chiffre4.Text = chiffre1d
                    Else
                        operation10.chiffre3.Text = chiffre1d
                        operation10.chiffre4.Text = chiffre3g
                    End If
                    operation10.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        operation10.chiffre3.Text = chiffre3g
                        operation10.chiffre4.Text = chiffre1d
                    Else
                        operation10.chiffre3.Text = chiffre1d
                        operation10.chiffre4.Text = chiffre3g
                    End If
                    operation10.signe2.Text = ":"
                End If
            End If
            '########################################
            If trh1 = 1 Then
                ' Third row: the piece below (chiffre4h) against chiffre1b, under the same rules.
                If operation = 1 Then
                    operation10.chiffre5.Text = chiffre4h
                    operation10.chiffre6.Text = chiffre1b
                    operation10.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        operation10.chiffre5.Text = chiffre4h
                        operation10.chiffre6.Text = chiffre1b
                    Else
                        operation10.chiffre5.Text = chiffre1b
                        operation10.chiffre6.Text = chiffre4h
                    End If
                    operation10.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        operation10.chiffre5.Text = chiffre4h
                        operation10.chiffre6.Text = chiffre1b
                    Else
                        operation10.chiffre5.Text = chiffre1b
                        operation10.chiffre6.Text = chiffre4h
                    End If
                    operation10.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        operation10.chiffre5.Text = chiffre4h
                        operation10.chiffre6.Text = chiffre1b
                    Else
                        operation10.chiffre5.Text = chiffre1b
                        operation10.chiffre6.Text = chiffre4h
                    End If
                    operation10.signe3.Text = ":"
                End If
            End If
            '############################################
            If trd1 = 0 Then
                ' An unmatched side gets "/" in its operands and its result. The result box is
                ' disabled so nothing can be entered for that row.
                operation10.chiffre3.Text = "/"
                operation10.chiffre4.Text = "/"
                operation10.resultat2.Text = "/"
                operation10.resultat2.Enabled = 0
            End If
            ' The row below is blanked the same way when no placed piece sat under the moved one.
            If trh1 = 0 Then
                operation10.chiffre5.Text = "/"
                operation10.chiffre6.Text = "/"
                operation10.resultat3.Text = "/"
                operation10.resultat3.Enabled = 0
            End If
            ' total is blanked and disabled only when both extra rows are empty, which leaves the
            ' first row alone without a total.
            If trd1 = 0 And trh1 = 0 Then
                operation10.total.Text = "/"
                operation10.total.Enabled = 0
            End If
            ' When chiffremultiple is 1, each operand label of a filled row gets a prefix of
            ' nombrechiffre followed by " x". The first row's labels are always set; the other
            ' rows' labels are set only for matched sides.
            If chiffremultiple = 1 Then
                operation10.m1.Text = CStr(nombrechiffre) + " x"
                operation10.m2.Text = CStr(nombrechiffre) + " x"
                If trd1 = 1 Then
                    operation10.m3.Text = CStr(nombrechiffre) + " x"
                    operation10.m4.Text = CStr(nombrechiffre) + " x"
                End If
                If trh1 = 1 Then
                    operation10.m5.Text = CStr(nombrechiffre) + " x"
                    operation10.m6.Text = CStr(nombrechiffre) + " x"
                End If
            End If
        '####################################################################################
        End If
        ' Case two is tried only when case one did not snap. It looks for an anchor lying about 30
        ' pixels to the right of the drop.
        If trg1 = 0 Then
        'triangle à gauche du triangle déplacé
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                    If Not ctrl.Enabled And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                        ' Suffix g: the right-hand anchor's value, paired with chiffre1d in the
                        ' first row.
                        couleur1 = "coul" + Mid$(triangle, 9, 12) + "g"
                        couleur_triangle()
                        ' The same plus or minus 10 tolerance, aimed at the spot 30 pixels left of
                        ' the anchor. An anchor at Left 200, Top 100 and a drop at 165, 108 give
                        ' 165 - 170 = -5 and 8, so the piece snaps to Left 170, Top 100.
                        If (Me.triangle6_1.Top - ctrl.Top <= 10 And Me.triangle6_1.Top - ctrl.Top >= -10) And (Me.triangle6_1.Left - ((ctrl.Left) - 30) <= 10 And Me.triangle6_1.Left - ((ctrl.Left) - 30) >= -10) Then
                            If couleur = 3 Or couleur = 4 Then
                                chiffre = "coul" + Mid$(triangle, 9, 12) + "g"
                                chiffrage()
                                chiffre2g = chiffreg
                                    ' The snap places the piece exactly 30 pixels left of the
                                    ' anchor at the same Top, and disabling marks it as placed.
                                    Me.triangle6_1.Top = ctrl.Top
                                    Me.triangle6_1.Left = ctrl.Left - 30
                                    triangle6_1.Enabled = 0
                                    trg2 = 1
                                    gauche = 1
                                Else
                                    ' A right-hand anchor with a refused value sends the piece
                                    ' back at once.
                                    Me.triangle6_1.Top = triangle6_2.Top
                                    Me.triangle6_1.Left = triangle6_2.Left
                                    Exit Sub
                                End If
                        End If
                    End If
                End If
                Next
            Next
        Next
            'triangle en haut droite du triangle déplacé
            If trg2 = 1 Then
                ' With the anchor on the right, the second side sought is a piece exactly 30
                ' pixels to the left at the same Top. Its d value becomes chiffre3d and is paired
                ' with chiffre1g.
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                        If Not ctrl2.Enabled Then
                                couleur1 = "coul" + Mid$(triangle2, 9, 12) + "d"
                                couleur_triangle()
                            If (Me.triangle6_1.Left - 30 = ctrl2.Left And Me.triangle6_1.Top = ctrl2.Top) Then
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" + Mid$(triangle2, 9, 12) + "d"
                                    chiffrage()
                                    chiffre3d = chiffred
                                    trd2 = 1
                                Else
                                    ' Refusal here also re-enables the piece, undoing the placed
                                    ' mark set at the snap.
                                    Me.triangle6_1.Top = triangle6_2.Top
                                    Me.triangle6_1.Left = triangle6_2.Left
                                    triangle6_1.Enabled = 1
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                        Next
                    Next
                Next
            End If


        'triangle en bas droite du triangle déplacé
        If trg2 = 1 Then
            ' The test for a neighbour below is the same as in case one: 53 pixels lower, same
            ' Left, h suffix, result in chiffre4h.
            For f = 1 To 61 Step 1
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                        If Not ctrl3.Enabled Then
                            couleur1 = "coul" + Mid$(triangle3, 9, 12) + "h"
                            couleur_triangle()
                            If (Me.triangle6_1.Top + 53 = ctrl3.Top And Me.triangle6_1.Left = ctrl3.Left) Then
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" + Mid$(triangle3, 9, 12) + "h"
                                    chiffrage()
                                    chiffre4h = chiffreh
                                    trh2 = 1
                                Else
                                    Me.triangle6_1.Top = triangle6_2.Top
                                    Me.triangle6_1.Left = triangle6_2.Left
                                    triangle6_1.Enabled = 1
                                    Exit Sub
                                End If
                            End If
                        End If
                        End If
                    Next
                Next
            Next
        End If

        'case de l'opération a chercher
        For h = 1 To 61 Step 1
            ' The occupancy check is repeated so that a case-two snap onto a taken spot is
            ' refused.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                    If Not ctrl4.Enabled Then

                        If (Me.triangle6_1.Top = ctrl4.Top And Me.triangle6_1.Left = ctrl4.Left And ctrl4.Name <> "triangle6_1") Then
                            triangle6_1.Enabled = 1
                            Me.triangle6_1.Top = triangle6_2.Top
                            Me.triangle6_1.Left = triangle6_2.Left
                            Me.triangle6_1.Enabled = True
                            Exit Sub
                        End If

                    End If
                    End If
                Next
            Next
        Next

        ' The case-two window is built the same way. Its first row holds chiffre2g and chiffre1d,
        ' and its second row holds chiffre3d and chiffre1g, so the anchor's value comes first
        ' wherever order is fixed.
        If trg2 = 1 Then
            Dim operation10 As New calculseul
            operation10.Show()
            Timer2.Enabled = 1 'pour que la fenetre de valie dans calcul soit active et qu'on puisse agir dessus
            valide.Text = "1"
            If operation = 1 Then
                operation10.chiffre1.Text = chiffre2g
                operation10.chiffre2.Text = chiffre1d
                operation10.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' With chiffre2g 9 and chiffre1d 8 the row reads 9 - 8. With chiffre2g 5 it would
                ' read 8 - 5.
                If chiffre2g > chiffre1d Then
                    operation10.chiffre1.Text = chiffre2g
                    operation10.chiffre2.Text = chiffre1d
                Else
                    operation10.chiffre1.Text = chiffre1d
                    operation10.chiffre2.Text = chiffre2g
                End If
                operation10.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    operation10.chiffre1.Text = chiffre2g
                    operation10.chiffre2.Text = chiffre1d
                Else
                    operation10.chiffre1.Text = chiffre1d
                    operation10.chiffre2.Text = chiffre2g
                End If
                operation10.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2g > chiffre1d Then
                    operation10.chiffre1.Text = chiffre2g
                    operation10.chiffre2.Text = chiffre1d
                Else
                    operation10.chiffre1.Text = chiffre1d
                    operation10.chiffre2.Text = chiffre2g
                End If
                operation10.signe1.Text = ":"
            End If
            '################################################################
            If trd2 = 1 Then
                If operation = 1 Then
                    operation10.chiffre3.Text = chiffre3d
                    operation10.chiffre4.Text = chiffre1g
                    operation10.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3d > chiffre1g Then
                        operation10.chiffre3.Text = chiffre3d
                        operation10.chiffre4.Text = chiffre1g
                    Else
                        operation10.chiffre3.Text = chiffre1g
                        operation10.chiffre4.Text = chiffre3d
                    End If
                    operation10.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Each row reseeds and draws separately, as in case one.
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        operation10.chiffre3.Text = chiffre3d
                        operation10.chiffre4.Text = chiffre1g
                    Else
                        operation10.chiffre3.Text = chiffre1g
                        operation10.chiffre4.Text = chiffre3d
                    End If
                    operation10.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3d > chiffre1g Then
                        operation10.chiffre3.Text = chiffre3d
                        operation10.chiffre4.Text = chiffre1g
                    Else
                        operation10.chiffre3.Text = chiffre1g
                        operation10.chiffre4.Text = chiffre3d
                    End If
                    operation10.signe2.Text = ":"
                End If
            End If
            '########################################
            If trh2 = 1 Then
                If operation = 1 Then
                    operation10.chiffre5.Text = chiffre4h
                    operation10.chiffre6.Text = chiffre1b
                    operation10.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        operation10.chiffre5.Text = chiffre4h
                        operation10.chiffre6.Text = chiffre1b
                    Else
                        operation10.chiffre5.Text = chiffre1b
                        operation10.chiffre6.Text = chiffre4h
                    End If
                    operation10.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        operation10.chiffre5.Text = chiffre4h
                        operation10.chiffre6.Text = chiffre1b
                    Else
                        operation10.chiffre5.Text = chiffre1b
                        operation10.chiffre6.Text = chiffre4h
                    End If
                    operation10.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        operation10.chiffre5.Text = chiffre4h
                        operation10.chiffre6.Text = chiffre1b
                    Else
                        operation10.chiffre5.Text = chiffre1b
                        operation10.chiffre6.Text = chiffre4h
                    End If
                    operation10.signe3.Text = ":"
                End If
            End If
            '############################################
            If trd2 = 0 Then
                operation10.chiffre3.Text = "/"
                operation10.chiffre4.Text = "/"
                operation10.resultat2.Text = "/"
                operation10.resultat2.Enabled = 0
            End If
            If trh2 = 0 Then
                operation10.chiffre5.Text = "/"
                operation10.chiffre6.Text = "/"
                operation10.resultat3.Text = "/"
                operation10.resultat3.Enabled = 0
            End If
            If trd2 = 0 And trh2 = 0 Then
                operation10.total.Text = "/"
                operation10.total.Enabled = 0
            End If
            ' Prefix labels follow the same rule as in case one, keyed on trd2 and trh2.
            If chiffremultiple = 1 Then
                operation10.m1.Text = CStr(nombrechiffre) + " x"
                operation10.m2.Text = CStr(nombrechiffre) + " x"
                If trd2 = 1 Then
                    operation10.m3.Text = CStr(nombrechiffre) + " x"
                    operation10.m4.Text = CStr(nombrechiffre) + " x"
                End If
                If trh2 = 1 Then
                    operation10.m5.Text = CStr(nombrechiffre) + " x"
                    operation10.m6.Text = CStr(nombrechiffre) + " x"
                End If
            End If
            '############################################

        End If
        End If
        '#############################################################################
        If trg1 = 0 And trg2 = 0 Then
            'triangle en bas de la position a cherchée
            For a = 1 To 61 Step 1
                ' Case three runs only when neither side case snapped. Its anchor is a placed
                ' even-numbered piece lying one row lower.
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                        If Not ctrl.Enabled And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Suffix h: the anchor below supplies its value for the first row,
                            ' paired with chiffre1b.
                            couleur1 = "coul" + Mid$(triangle, 9, 12) + "h"
                            couleur_triangle()
                            ' Adding 53 compares the drop with the spot one row above the anchor.
                            ' An anchor at Top 300, Left 120 and a drop at Top 240, Left 126 give
                            ' 240 - 300 + 53 = -7 and 6, so the piece snaps to Top 247, Left 120.
                            If (Me.triangle6_1.Top - ctrl.Top + 53 <= 10 And Me.triangle6_1.Top - ctrl.Top + 53 >= -10) And (Me.triangle6_1.Left - (ctrl.Left) <= 10 And Me.triangle6_1.Left - (ctrl.Left) >= -10) Then
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" + Mid$(triangle, 9, 12) + "h"
                                    chiffrage()
                                    chiffre2h = chiffreh
                                    ' The snap places the piece exactly 53 pixels above the anchor
                                    ' at its Left and marks it as placed by disabling it.
                                    Me.triangle6_1.Top = ctrl.Top - 53
                                    Me.triangle6_1.Left = ctrl.Left
                                    triangle6_1.Enabled = 0
                                    trg3 = 1
                                Else
                                    ' A refused anchor below sends the piece back and exits.
                                    Me.triangle6_1.Top = triangle6_2.Top
                                    Me.triangle6_1.Left = triangle6_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                        End If
                    Next
                Next
            Next
            'triangle en haut droite du triangle déplacé
            If trg3 = 1 Then
                ' After a case-three snap, a piece exactly 30 pixels to the left at the same Top
                ' supplies its d value as chiffre3d, which is paired with chiffre1g in the second
                ' row.
                For c = 1 To 61 Step 1
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                            If Not ctrl2.Enabled Then
                                couleur1 = "coul" + Mid$(triangle2, 9, 12) + "d"
                                couleur_triangle()
                                If (Me.triangle6_1.Left - 30 = ctrl2.Left And Me.triangle6_1.Top = ctrl2.Top) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid$(triangle2, 9, 12) + "d"
                                        chiffrage()
                                        chiffre3d = chiffred
                                        trd3 = 1
                                    Else
                                        ' Refusal undoes the snap, re-enables the piece and exits.
                                        Me.triangle6_1.Top = triangle6_2.Top
                                        Me.triangle6_1.Left = triangle6_2.Left
                                        triangle6_1.Enabled = 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                            End If
                        Next
                    Next
                Next
            End If

            'triangle en bas droite du triangle déplacé
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                            If Not ctrl3.Enabled Then
                                couleur1 = "coul" + Mid$(triangle3, 9, 12) + "g"
                                couleur_triangle()
                                If (Me.triangle6_1.Left + 30 = ctrl3.Left And Me.triangle6_1.Top = ctrl3.Top) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid$(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd3 = 1
                                    Else
                                        Me.triangle6_1.Top = triangle6_2.Top
                                        Me.triangle6_1.Left = triangle6_2.Left
                                        triangle6_1.Enabled = 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                            End If
                        Next
                    Next
                Next
            End If
            'case de l'opération a chercher
            For h = 1 To 61 Step 1
                ' The occupancy check is repeated for case three, with the same exclusion of
                ' triangle6_1 by name.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                        If Not ctrl4.Enabled Then

                                If (Me.triangle6_1.Top = ctrl4.Top And Me.triangle6_1.Left = ctrl4.Left And ctrl4.Name <> "triangle6_1") Then
                                    triangle6_1.Enabled = 1
                                    Me.triangle6_1.Top = triangle6_2.Top
                                    Me.triangle6_1.Left = triangle6_2.Left
                                    Me.triangle6_1.Enabled = True
                                    Exit Sub
                                End If

                        End If
                        End If
                    Next
                Next
            Next

            ' The case-three window starts from the neighbour below: chiffre2h against chiffre1b
            ' in the first row.
            If trg3 = 1 Then
                Dim operation10 As New calculseul
                operation10.Show()
                Timer2.Enabled = 1 'pour que la fenetre de valie dans calcul soit active et qu'on puisse agir dessus
                valide.Text = "1"
                If operation = 1 Then
                    operation10.chiffre1.Text = chiffre2h
                    operation10.chiffre2.Text = chiffre1b
                    operation10.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre2h 7 and chiffre1b 5, the subtraction reads 7 - 5.
                    If chiffre2h > chiffre1b Then
                        operation10.chiffre1.Text = chiffre2h
                        operation10.chiffre2.Text = chiffre1b
                    Else
                        operation10.chiffre1.Text = chiffre1b
                        operation10.chiffre2.Text = chiffre2h
                    End If
                    operation10.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        operation10.chiffre1.Text = chiffre2h
                        operation10.chiffre2.Text = chiffre1b
                    Else
                        operation10.chiffre1.Text = chiffre1b
                        operation10.chiffre2.Text = chiffre2h
                    End If
                    operation10.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        operation10.chiffre1.Text = chiffre2h
                        operation10.chiffre2.Text = chiffre1b
                    Else
                        operation10.chiffre1.Text = chiffre1b
                        operation10.chiffre2.Text = chiffre2h
                    End If
                    operation10.signe1.Text = ":"
                End If
                '################################################################
                If trd3 = 1 Then
                    ' Second row: chiffre3d against chiffre1g under the same ordering rules.
                    If operation = 1 Then
                        operation10.chiffre3.Text = chiffre3d
                        operation10.chiffre4.Text = chiffre1g
                        operation10.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            operation10.chiffre3.Text = chiffre3d
                            operation10.chiffre4.Text = chiffre1g
                        Else
                            operation10.chiffre3.Text = chiffre1g
                            operation10.chiffre4.Text = chiffre3d
                        End If
                        operation10.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            operation10.chiffre3.Text = chiffre3d
                            operation10.chiffre4.Text = chiffre1g
                        Else
                            operation10.chiffre3.Text = chiffre1g
                            operation10.chiffre4.Text = chiffre3d
                        End If
                        operation10.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            operation10.chiffre3.Text = chiffre3d
                            operation10.chiffre4.Text = chiffre1g
                        Else
                            operation10.chiffre3.Text = chiffre1g
                            operation10.chiffre4.Text = chiffre3d
                        End If
                        operation10.signe2.Text = ":"
                    End If
                End If
                '########################################
                If trh3 = 1 Then
                    If operation = 1 Then
                        operation10.chiffre5.Text = chiffre4h
                        operation10.chiffre6.Text = chiffre1b
                        operation10.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            operation10.chiffre5.Text = chiffre4h
                            operation10.chiffre6.Text = chiffre1b
                        Else
                            operation10.chiffre5.Text = chiffre1b
                            operation10.chiffre6.Text = chiffre4h
                        End If
                        operation10.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            operation10.chiffre5.Text = chiffre4h
                            operation10.chiffre6.Text = chiffre1b
                        Else
                            operation10.chiffre5.Text = chiffre1b
                            operation10.chiffre6.Text = chiffre4h
                        End If
                        operation10.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            operation10.chiffre5.Text = chiffre4h
                            operation10.chiffre6.Text = chiffre1b
                        Else
                            operation10.chiffre5.Text = chiffre1b
                            operation10.chiffre6.Text = chiffre4h
                        End If
                        operation10.signe3.Text = ":"
                    End If
                End If
                '########################################
                If trd3 = 0 Then
                    operation10.chiffre3.Text = "/"
                    operation10.chiffre4.Text = "/"
                    operation10.resultat2.Text = "/"
                    operation10.resultat2.Enabled = 0
                End If
                If trh3 = 0 Then
                    operation10.chiffre5.Text = "/"
                    operation10.chiffre6.Text = "/"
                    operation10.resultat3.Text = "/"
                    operation10.resultat3.Enabled = 0
                End If
                If trd3 = 0 And trh3 = 0 Then
                    operation10.total.Text = "/"
                    operation10.total.Enabled = 0
                End If
                ' The prefix labels follow the same rule as in the other cases.
                If chiffremultiple = 1 Then
                    operation10.m1.Text = CStr(nombrechiffre) + " x"
                    operation10.m2.Text = CStr(nombrechiffre) + " x"
                    If trd3 = 1 Then
                        operation10.m3.Text = CStr(nombrechiffre) + " x"
                        operation10.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh3 = 1 Then
                        operation10.m5.Text = CStr(nombrechiffre) + " x"
                        operation10.m6.Text = CStr(nombrechiffre) + " x"
                    End If
                End If
                '############################################

            End If
        End If
        ' When no case snapped, the piece returns to triangle6_2's position. Every refusal branch
        ' has already exited before reaching this point.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            Me.triangle6_1.Top = triangle6_2.Top
            Me.triangle6_1.Left = triangle6_2.Left
        End If
        ' The counter rises only for a drop that snapped and passed every later check, because
        ' each refusal exits first. compteur shows the new count as text.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = CStr(compteurtriangle)
        End If
    End Sub
End Class
