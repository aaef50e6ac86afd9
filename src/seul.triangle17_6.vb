' Handles the release of the draggable triangle piece triangle17_6 on Panel1. A right click swaps
' it for triangle17_1; any other button tries to attach it to triangles already placed (disabled)
' on the panel. Up to three snapping passes run in order: beside a neighbour on its left, then
' beside one on its right, then under one above. Each pass runs only if the earlier ones found
' nothing, so at most one snap happens per drop. An edge is accepted only when couleur, read right
' after couleur_triangle runs on the neighbour's edge name, holds an allowed value; the
' neighbour's digit comes back through chiffre, chiffrage and chiffreg, chiffred or chiffreb. A
' wrong colour or an overlap sends the piece back to triangle17_1's coordinates and ends the
' handler; a snap opens a calculseul window filled from the edge digits and operation, and bumps
' compteurtriangle.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Fires on every button release over the piece. The value 2 leads to the swap branch and 1
    ''' clears the drag flag. Every value other than 2, including 1, falls through to the placement
    ''' tests.
    ''' </summary>
    Private Sub triangle17_6_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle17_6.MouseUpEvent
        ' The right-button branch exits before the flags are reset. Positions, counters and
        ' calculation state from the last drop are left exactly as they were.
        If e.button = 2 Then
            Me.triangle17_6.Visible = False
            Me.triangle17_1.Visible = True
            triangle17_1.BringToFront()
            Exit Sub
        End If
        '==========PREGREP2=========
        If e.button = 1 Then       ' si clic gauche
            ' Only _mouseDown is touched here; the snapping logic below does not depend on it.
            _mouseDown = False
        End If
        '========================
        
        
        trg1 = 0
        ' Each pass records its outcome in three flags: trgN for the main snap, trdN and trhN for
        ' the two extra neighbours it may find. All nine start at 0 so nothing from an earlier
        ' drop carries over.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The piece's own digits for its left (g), right (d) and top (h) edges. They are fixed for
        ' triangle17_6 and always serve as the piece's side of each calculation, e.g. the left
        ' digit 4 is paired with a left-hand neighbour's right digit.
        chiffre1g = 4
        chiffre1d = 2
        chiffre1h = 5

        'test gauche

        For a = 1 To 61 'colonne
            ' Only odd suffixes 1, 3 and 5 are candidate neighbours here; even suffixes are used
            ' by the overlap test further down. That gives names triangle1_1 to triangle61_5, 183
            ' in all, each looked up by a full scan of Panel1.Controls.
            For b = 1 To 5 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                ' Matching by Name means a generated name with no control on the panel is simply
                ' passed over.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' Enabled = False marks a triangle that has already been placed, so only
                        ' settled pieces attract this one. The Top condition limits this first
                        ' scan to drops more than one triangle1_1 height above the top of socle1.
                        If ctrl.Enabled = False And triangle17_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle" and keeps
                            ' the grid suffix, so triangle17_3 gives couleur1 = "coul17_3d", the
                            ' name of that neighbour's right edge.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur_triangle runs for every placed candidate, before the
                            ' distance test. The couleur tested below therefore always belongs to
                            ' the candidate currently in hand.
                            couleur_triangle()
                            ' A 10-pixel tolerance in each direction around the spot 30 pixels
                            ' right of the neighbour at the same Top. A neighbour at Left 100, Top
                            ' 200 accepts a drop with Left 120 to 140 and Top 190 to 210.
                            If triangle17_6.Top - ctrl.Top <= 10 And triangle17_6.Top - ctrl.Top >= -10 And triangle17_6.Left - (ctrl.Left + 30) <= 10 And triangle17_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' The neighbour's right edge must hold 2 or 4; the value 4 is also
                                ' accepted on every other edge tested in this handler.
                                If couleur = 2 Or couleur = 4 Then 'gauche
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage receives the same edge name through chiffre, and
                                    ' its answer is read from chiffred straight after.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap copies the neighbour's exact Top and its Left plus
                                    ' 30. The exact-equality checks for the other neighbours rely
                                    ' on these snapped coordinates, and disabling the piece marks
                                    ' it as placed for later drops.
                                    triangle17_6.Top = ctrl.Top
                                    triangle17_6.Left = ctrl.Left + 30
                                    triangle17_6.Enabled = False
                                    ' The scan is not stopped after a match. Any later placed
                                    ' triangle still within 10 pixels of the snapped position is
                                    ' tested as well and can re-snap the piece or reject it.
                                    trg1 = 1
                                Else
                                    ' A wrong colour on an edge that is within tolerance sends the
                                    ' piece back to triangle17_1's coordinates and ends the
                                    ' handler. The other passes, the overlap test and the counter
                                    ' are never reached.
                                    triangle17_6.Top = triangle17_1.Top
                                    triangle17_6.Left = triangle17_1.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next
            Next
        Next



        'test droit

        If trg1 = 1 Then
            ' Runs only after a snap, because the neighbour tests below use exact pixel equality
            ' against the snapped position.
            For c = 1 To 61 'colonne
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                ' A triangle on the right faces this piece with its left edge,
                                ' hence the "g" suffix.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' The neighbour must sit exactly 30 pixels to the right at the
                                ' same Top, which is where any piece snapped by the +30 rule would
                                ' be.
                                If triangle17_6.Left + 30 = ctrl2.Left And triangle17_6.Top = ctrl2.Top Then
                                    ' The neighbour's left edge must hold 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then 'droite
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g is later paired with this piece's right digit
                                        ' chiffre1d = 2 on the second calculation line.
                                        chiffre3g = chiffreg
                                        ' If no triangle sits on the right, trd1 stays 0 and the
                                        ' second line is blanked later.
                                        trd1 = 1
                                    Else
                                        ' This rejection also re-enables the piece, because the
                                        ' snap above had already disabled it.
                                        triangle17_6.Top = triangle17_1.Top
                                        triangle17_6.Left = triangle17_1.Left
                                        triangle17_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If

        'test haut

        If trg1 = 1 Then
            ' The triangle above is found by exact position: its Top is 53 pixels smaller and its
            ' Left is equal.
            For f = 1 To 61 'colonne
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                ' The piece above faces down with its bottom edge "b".
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If triangle17_6.Top - 53 = ctrl3.Top And triangle17_6.Left = ctrl3.Left Then
                                    ' The bottom edge must hold 3 or 4.
                                    If couleur = 3 Or couleur = 4 Then 'haut
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        ' chiffre4b is later paired with this piece's top digit
                                        ' chiffre1h = 5.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle17_6.Top = triangle17_1.Top
                                        triangle17_6.Left = triangle17_1.Left
                                        triangle17_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If

        'test hypothenuse

        For h = 1 To 61 'colonne
            ' Even suffixes 2, 4 and 6 are checked for overlap: any placed one at exactly this
            ' piece's Top and Left counts as a collision.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then
                            ' The name test excludes the piece itself. Its suffix 6 is even, and
                            ' once snapped it is disabled at its own position, so without this
                            ' test it would always collide with itself.
                            If triangle17_6.Top = ctrl4.Top And triangle17_6.Left = ctrl4.Left And ctrl4.Name <> "triangle17_6" Then
                                ' On collision the piece goes back to triangle17_1's spot,
                                ' enabled, and the handler ends. This runs even when trg1 is 0, so
                                ' an unsnapped piece lying exactly on a placed even triangle ends
                                ' the handler before the other passes.
                                triangle17_6.Enabled = True
                                triangle17_6.Top = triangle17_1.Top
                                triangle17_6.Left = triangle17_1.Left
                                triangle17_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The first calculation line always exists after a snap; the second and third depend on
        ' trd1 and trh1.
        If trg1 = 1 Then
            ' A new calculseul is created for each successful drop. Show is non-modal, so the
            ' handler keeps running and fills the boxes after the window is on screen.
            Dim fenetreCalcul As New calculseul()
            fenetreCalcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation picks the sign: 1 gives "+", 2 "-", 3 "x" and 4 ":". For any other value
            ' the first line's operands and sign stay as calculseul creates them.
            If operation = 1 Then
                fenetreCalcul.chiffre1.Text = chiffre2d
                fenetreCalcul.chiffre2.Text = chiffre1g
                fenetreCalcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger digit first, keeping the difference at zero or
                ' above. With chiffre2d = 7 the line reads 7 - 4, with 3 it reads 4 - 3, and equal
                ' digits take the Else branch.
                If chiffre2d > chiffre1g Then
                    fenetreCalcul.chiffre1.Text = chiffre2d
                    fenetreCalcul.chiffre2.Text = chiffre1g
                Else
                    fenetreCalcul.chiffre1.Text = chiffre1g
                    fenetreCalcul.chiffre2.Text = chiffre2d
                End If
                fenetreCalcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2. For example, 0.7 gives Int(2.4) = 2, which puts chiffre1g first; Randomize
                ' reseeds before each draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    fenetreCalcul.chiffre1.Text = chiffre2d
                    fenetreCalcul.chiffre2.Text = chiffre1g
                Else
                    fenetreCalcul.chiffre1.Text = chiffre1g
                    fenetreCalcul.chiffre2.Text = chiffre2d
                End If
                fenetreCalcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, e.g. digits 8 and 4
                ' give 8 : 4.
                If chiffre2d > chiffre1g Then
                    fenetreCalcul.chiffre1.Text = chiffre2d
                    fenetreCalcul.chiffre2.Text = chiffre1g
                Else
                    fenetreCalcul.chiffre1.Text = chiffre1g
                    fenetreCalcul.chiffre2.Text = chiffre2d
                End If
                fenetreCalcul.signe1.Text = ":"
            End If
            ' The second line pairs the right neighbour's left digit chiffre3g with this piece's
            ' right digit, 2.
            If trd1 = 1 Then
                If operation = 1 Then
                    fenetreCalcul.chiffre3.Text = chiffre3g
                    fenetreCalcul.chiffre4.Text = chiffre1d
                    fenetreCalcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre3g = 6 gives 6 - 2, while chiffre3g = 1 gives 2 - 1.
                    If chiffre3g > chiffre1d Then
                        fenetreCalcul.chiffre3.Text = chiffre3g
                        fenetreCalcul.chiffre4.Text = chiffre1d
                    Else
                        fenetreCalcul.chiffre3.Text = chiffre1d
                        fenetreCalcul.chiffre4.Text = chiffre3g
                    End If
                    fenetreCalcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each line draws its own random order, so the three multiplication lines can
                    ' come out in different orders.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetreCalcul.chiffre3.Text = chiffre3g
                        fenetreCalcul.chiffre4.Text = chiffre1d
                    Else
                        fenetreCalcul.chiffre3.Text = chiffre1d
                        fenetreCalcul.chiffre4.Text = chiffre3g
                    End If
                    fenetreCalcul.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        fenetreCalcul.chiffre3.Text = chiffre3g
                        fenetreCalcul.chiffre4.Text = chiffre1d
                    Else
                        fenetreCalcul.chiffre3.Text = chiffre1d
                        fenetreCalcul.chiffre4.Text = chiffre3g
                    End If
                    fenetreCalcul.signe2.Text = ":"
                End If
            End If

            ' The third line pairs the digit above, chiffre4b, with this piece's top digit, 5.
            If trh1 = 1 Then
                If operation = 1 Then
                    fenetreCalcul.chiffre5.Text = chiffre4b
                    fenetreCalcul.chiffre6.Text = chiffre1h
                    fenetreCalcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre4b = 9 gives 9 - 5; chiffre4b = 5 falls to the Else
                    ' branch and gives 5 - 5.
                    If chiffre4b > chiffre1h Then
                        fenetreCalcul.chiffre5.Text = chiffre4b
                        fenetreCalcul.chiffre6.Text = chiffre1h
                    Else
                        fenetreCalcul.chiffre5.Text = chiffre1h
                        fenetreCalcul.chiffre6.Text = chiffre4b
                    End If
                    fenetreCalcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetreCalcul.chiffre5.Text = chiffre4b
                        fenetreCalcul.chiffre6.Text = chiffre1h
                    Else
                        fenetreCalcul.chiffre5.Text = chiffre1h
                        fenetreCalcul.chiffre6.Text = chiffre4b
                    End If
                    fenetreCalcul.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        fenetreCalcul.chiffre5.Text = chiffre4b
                        fenetreCalcul.chiffre6.Text = chiffre1h
                    Else
                        fenetreCalcul.chiffre5.Text = chiffre1h
                        fenetreCalcul.chiffre6.Text = chiffre4b
                    End If
                    fenetreCalcul.signe3.Text = ":"
                End If
            End If
            ' These checks come after the operand blocks. A missing neighbour shows "/" in both
            ' operand boxes and in its result box, which is also disabled.
            If trd1 = 0 Then
                fenetreCalcul.chiffre3.Text = "/"
                fenetreCalcul.chiffre4.Text = "/"
                fenetreCalcul.resultat2.Text = "/"
                fenetreCalcul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                fenetreCalcul.chiffre5.Text = "/"
                fenetreCalcul.chiffre6.Text = "/"
                fenetreCalcul.resultat3.Text = "/"
                fenetreCalcul.resultat3.Enabled = False
            End If

            ' total is blanked only when both extra lines are missing; with either neighbour
            ' present it stays usable.
            If trd1 = 0 And trh1 = 0 Then
                fenetreCalcul.total.Text = "/"
                fenetreCalcul.total.Enabled = False
            End If

            ' With chiffremultiple = 1 each shown operand gets a multiplier prefix, e.g.
            ' nombrechiffre 3 gives "3 x". The second and third lines get it only when their
            ' neighbour was found.
            If chiffremultiple = 1 Then
                fenetreCalcul.m1.Text = nombrechiffre & " x"
                fenetreCalcul.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    fenetreCalcul.m3.Text = nombrechiffre & " x"
                    fenetreCalcul.m4.Text = nombrechiffre & " x"
                End If

                If trh1 = 1 Then
                    fenetreCalcul.m5.Text = nombrechiffre & " x"
                    fenetreCalcul.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        '====================================================





        'test droite


        If trg1 = 0 Then

            ' The second pass mirrors the first: the piece is tried on the left of a placed
            ' neighbour, at its Left minus 30. It is reached only when the first pass did not
            ' snap.
            For a = 1 To 61 'colonne
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle17_6.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the neighbour lies to the right of the piece, so its left
                                ' edge "g" is read.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' A neighbour at Left 100, Top 200 accepts a drop with Left 60 to
                                ' 80 and Top 190 to 210.
                                If triangle17_6.Top - ctrl.Top <= 10 And triangle17_6.Top - ctrl.Top >= -10 And triangle17_6.Left - (ctrl.Left - 30) <= 10 And triangle17_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The neighbour's left edge must hold 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then 'gauche
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle17_6.Top = ctrl.Top
                                        triangle17_6.Left = ctrl.Left - 30
                                        triangle17_6.Enabled = False
                                        trg2 = 1
                                        ' Only this pass sets gauche, and nothing in this handler
                                        ' clears it again.
                                        gauche = 1
                                    Else
                                        ' The same rejection as in the first scan: the piece
                                        ' returns to triangle17_1's spot, the handler exits, and
                                        ' Enabled is left as it is.
                                        triangle17_6.Top = triangle17_1.Top
                                        triangle17_6.Left = triangle17_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next


            'test droit 

            If trg2 = 1 Then
                ' The extra neighbour now sits exactly 30 pixels to the left and faces the piece
                ' with its right edge "d".
                For c = 1 To 61 'colonne
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle17_6.Left - 30 = ctrl2.Left And triangle17_6.Top = ctrl2.Top Then
                                        ' The right edge must hold 2 or 4.
                                        If couleur = 2 Or couleur = 4 Then 'droite
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            ' chiffre3d is later paired with this piece's left
                                            ' digit, 4.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle17_6.Top = triangle17_1.Top
                                            triangle17_6.Left = triangle17_1.Left
                                            triangle17_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'test haut

            If trg2 = 1 Then
                ' The triangle above is matched as in the first pass, feeding chiffre4b and trh2
                ' for the third line.
                For f = 1 To 61 'colonne
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle17_6.Top - 53 = ctrl3.Top And triangle17_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then 'haut
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle17_6.Top = triangle17_1.Top
                                            triangle17_6.Left = triangle17_1.Left
                                            triangle17_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'test hypothenuse

            For h = 1 To 61 'colonne
                ' The same overlap test is repeated against the position chosen by this pass, and
                ' it ends the handler on collision whether or not trg2 was set.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle17_6.Top = ctrl4.Top And triangle17_6.Left = ctrl4.Left And ctrl4.Name <> "triangle17_6" Then
                                    triangle17_6.Enabled = True
                                    triangle17_6.Top = triangle17_1.Top
                                    triangle17_6.Left = triangle17_1.Left
                                    triangle17_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Pass-two pairs: the neighbour's chiffre2g against the right digit 2, chiffre3d
            ' against the left digit 4, and chiffre4b against the top digit 5.
            If trg2 = 1 Then
                Dim fenetreCalcul As New calculseul()
                fenetreCalcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    fenetreCalcul.chiffre1.Text = chiffre2g
                    fenetreCalcul.chiffre2.Text = chiffre1d
                    fenetreCalcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2g = 8 shows 8 - 2, and chiffre2g = 2 shows 2 - 2.
                    If chiffre2g > chiffre1d Then
                        fenetreCalcul.chiffre1.Text = chiffre2g
                        fenetreCalcul.chiffre2.Text = chiffre1d
                    Else
                        fenetreCalcul.chiffre1.Text = chiffre1d
                        fenetreCalcul.chiffre2.Text = chiffre2g
                    End If
                    fenetreCalcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' A draw of 1 keeps the neighbour's digit first; a draw of 2 puts the piece's
                    ' digit first.
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetreCalcul.chiffre1.Text = chiffre2g
                        fenetreCalcul.chiffre2.Text = chiffre1d
                    Else
                        fenetreCalcul.chiffre1.Text = chiffre1d
                        fenetreCalcul.chiffre2.Text = chiffre2g
                    End If
                    fenetreCalcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        fenetreCalcul.chiffre1.Text = chiffre2g
                        fenetreCalcul.chiffre2.Text = chiffre1d
                    Else
                        fenetreCalcul.chiffre1.Text = chiffre1d
                        fenetreCalcul.chiffre2.Text = chiffre2g
                    End If
                    fenetreCalcul.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        fenetreCalcul.chiffre3.Text = chiffre3d
                        fenetreCalcul.chiffre4.Text = chiffre1g
                        fenetreCalcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' For example, chiffre3d = 3 shows 4 - 3, since the piece's left digit is
                        ' larger.
                        If chiffre3d > chiffre1g Then
                            fenetreCalcul.chiffre3.Text = chiffre3d
                            fenetreCalcul.chiffre4.Text = chiffre1g
                        Else
                            fenetreCalcul.chiffre3.Text = chiffre1g
                            fenetreCalcul.chiffre4.Text = chiffre3d
                        End If
                        fenetreCalcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetreCalcul.chiffre3.Text = chiffre3d
                            fenetreCalcul.chiffre4.Text = chiffre1g
                        Else
                            fenetreCalcul.chiffre3.Text = chiffre1g
                            fenetreCalcul.chiffre4.Text = chiffre3d
                        End If
                        fenetreCalcul.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetreCalcul.chiffre3.Text = chiffre3d
                            fenetreCalcul.chiffre4.Text = chiffre1g
                        Else
                            fenetreCalcul.chiffre3.Text = chiffre1g
                            fenetreCalcul.chiffre4.Text = chiffre3d
                        End If
                        fenetreCalcul.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        fenetreCalcul.chiffre5.Text = chiffre4b
                        fenetreCalcul.chiffre6.Text = chiffre1h
                        fenetreCalcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            fenetreCalcul.chiffre5.Text = chiffre4b
                            fenetreCalcul.chiffre6.Text = chiffre1h
                        Else
                            fenetreCalcul.chiffre5.Text = chiffre1h
                            fenetreCalcul.chiffre6.Text = chiffre4b
                        End If
                        fenetreCalcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetreCalcul.chiffre5.Text = chiffre4b
                            fenetreCalcul.chiffre6.Text = chiffre1h
                        Else
                            fenetreCalcul.chiffre5.Text = chiffre1h
                            fenetreCalcul.chiffre6.Text = chiffre4b
                        End If
                        fenetreCalcul.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            fenetreCalcul.chiffre5.Text = chiffre4b
                            fenetreCalcul.chiffre6.Text = chiffre1h
                        Else
                            fenetreCalcul.chiffre5.Text = chiffre1h
                            fenetreCalcul.chiffre6.Text = chiffre4b
                        End If
                        fenetreCalcul.signe3.Text = ":"
                    End If
                End If
                ' Blanking works as in the first pass, but is driven by trd2 and trh2.
                If trd2 = 0 Then
                    fenetreCalcul.chiffre3.Text = "/"
                    fenetreCalcul.chiffre4.Text = "/"
                    fenetreCalcul.resultat2.Text = "/"
                    fenetreCalcul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    fenetreCalcul.chiffre5.Text = "/"
                    fenetreCalcul.chiffre6.Text = "/"
                    fenetreCalcul.resultat3.Text = "/"
                    fenetreCalcul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    fenetreCalcul.total.Text = "/"
                    fenetreCalcul.total.Enabled = False
                End If

                ' The multiplier prefixes follow the same rules as in the first pass, gated by
                ' trd2 and trh2.
                If chiffremultiple = 1 Then
                    fenetreCalcul.m1.Text = nombrechiffre & " x"
                    fenetreCalcul.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        fenetreCalcul.m3.Text = nombrechiffre & " x"
                        fenetreCalcul.m4.Text = nombrechiffre & " x"
                    End If

                    If trh2 = 1 Then
                        fenetreCalcul.m5.Text = nombrechiffre & " x"
                        fenetreCalcul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        '================================================


        ''test centre

        If trg1 = 0 And trg2 = 0 Then

            ' The third pass runs only when neither side snap worked. The piece must hang 53
            ' pixels below a placed triangle at the same Left, within 10 pixels each way.
            For a = 1 To 61 'colonne
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle17_6.Top < socle1.Top - triangle1_1.Height Then
                                ' The neighbour above faces down with its bottom edge "b".
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' A neighbour at Top 200, Left 100 accepts a drop with Top 243 to
                                ' 263 and Left 90 to 110, then snaps it to Top 253, Left 100.
                                If triangle17_6.Top - ctrl.Top - 53 <= 10 And triangle17_6.Top - ctrl.Top - 53 >= -10 And triangle17_6.Left - ctrl.Left <= 10 And triangle17_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then 'haut
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The +53 snap produces the exact Top that the left and
                                        ' right checks below compare against.
                                        triangle17_6.Top = ctrl.Top + 53
                                        triangle17_6.Left = ctrl.Left
                                        triangle17_6.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle17_6.Top = triangle17_1.Top
                                        triangle17_6.Left = triangle17_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next


            'test droit 

            If trg3 = 1 Then
                ' Looks for a placed triangle exactly 30 pixels to the left at the same Top and
                ' reads its right edge "d". Its digit goes to chiffre3d with flag trd3.
                For c = 1 To 61 'colonne
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle17_6.Left - 30 = ctrl2.Left And triangle17_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then 'droite
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle17_6.Top = triangle17_1.Top
                                            triangle17_6.Left = triangle17_1.Left
                                            triangle17_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'test gauche

            If trg3 = 1 Then
                ' Looks for a placed triangle exactly 30 pixels to the right and reads its left
                ' edge "g". The digit is kept in chiffre4g with flag trh3, which drives the third
                ' line here.
                For f = 1 To 61 'colonne
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle17_6.Left + 30 = ctrl3.Left And triangle17_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then 'gauche
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle17_6.Top = triangle17_1.Top
                                            triangle17_6.Left = triangle17_1.Left
                                            triangle17_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'test hypothenuse

            For h = 1 To 61 'colonne
                ' The overlap test is repeated at the position chosen by this pass.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle17_6.Top = ctrl4.Top And triangle17_6.Left = ctrl4.Left And ctrl4.Name <> "triangle17_6" Then
                                    triangle17_6.Enabled = True
                                    triangle17_6.Top = triangle17_1.Top
                                    triangle17_6.Left = triangle17_1.Left
                                    triangle17_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Pass-three pairs: the neighbour's chiffre2b against the top digit 5, chiffre3d
            ' against the left digit 4, and chiffre4g against the right digit 2.
            If trg3 = 1 Then
                Dim fenetreCalcul As New calculseul()
                fenetreCalcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    fenetreCalcul.chiffre1.Text = chiffre2b
                    fenetreCalcul.chiffre2.Text = chiffre1h
                    fenetreCalcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2b = 7 gives 7 - 5, and chiffre2b = 3 gives 5 - 3.
                    If chiffre2b > chiffre1h Then
                        fenetreCalcul.chiffre1.Text = chiffre2b
                        fenetreCalcul.chiffre2.Text = chiffre1h
                    Else
                        fenetreCalcul.chiffre1.Text = chiffre1h
                        fenetreCalcul.chiffre2.Text = chiffre2b
                    End If
                    fenetreCalcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        fenetreCalcul.chiffre1.Text = chiffre2b
                        fenetreCalcul.chiffre2.Text = chiffre1h
                    Else
                        fenetreCalcul.chiffre1.Text = chiffre1h
                        fenetreCalcul.chiffre2.Text = chiffre2b
                    End If
                    fenetreCalcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        fenetreCalcul.chiffre1.Text = chiffre2b
                        fenetreCalcul.chiffre2.Text = chiffre1h
                    Else
                        fenetreCalcul.chiffre1.Text = chiffre1h
                        fenetreCalcul.chiffre2.Text = chiffre2b
                    End If
                    fenetreCalcul.signe1.Text = ":"
                End If
                ' The second line of this pass uses the neighbour on the left, found with the Left
                ' - 30 test.
                If trd3 = 1 Then
                    If operation = 1 Then
                        fenetreCalcul.chiffre3.Text = chiffre3d
                        fenetreCalcul.chiffre4.Text = chiffre1g
                        fenetreCalcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetreCalcul.chiffre3.Text = chiffre3d
                            fenetreCalcul.chiffre4.Text = chiffre1g
                        Else
                            fenetreCalcul.chiffre3.Text = chiffre1g
                            fenetreCalcul.chiffre4.Text = chiffre3d
                        End If
                        fenetreCalcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetreCalcul.chiffre3.Text = chiffre3d
                            fenetreCalcul.chiffre4.Text = chiffre1g
                        Else
                            fenetreCalcul.chiffre3.Text = chiffre1g
                            fenetreCalcul.chiffre4.Text = chiffre3d
                        End If
                        fenetreCalcul.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetreCalcul.chiffre3.Text = chiffre3d
                            fenetreCalcul.chiffre4.Text = chiffre1g
                        Else
                            fenetreCalcul.chiffre3.Text = chiffre1g
                            fenetreCalcul.chiffre4.Text = chiffre3d
                        End If
                        fenetreCalcul.signe2.Text = ":"
                    End If
                End If

                ' The third line of this pass uses the neighbour on the right rather than one
                ' above.
                If trh3 = 1 Then
                    If operation = 1 Then
                        fenetreCalcul.chiffre5.Text = chiffre4g
                        fenetreCalcul.chiffre6.Text = chiffre1d
                        fenetreCalcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        ' For example, chiffre4g = 1 gives 2 - 1, and chiffre4g = 6 gives 6 - 2.
                        If chiffre4g > chiffre1d Then
                            fenetreCalcul.chiffre5.Text = chiffre4g
                            fenetreCalcul.chiffre6.Text = chiffre1d
                        Else
                            fenetreCalcul.chiffre5.Text = chiffre1d
                            fenetreCalcul.chiffre6.Text = chiffre4g
                        End If
                        fenetreCalcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            fenetreCalcul.chiffre5.Text = chiffre4g
                            fenetreCalcul.chiffre6.Text = chiffre1d
                        Else
                            fenetreCalcul.chiffre5.Text = chiffre1d
                            fenetreCalcul.chiffre6.Text = chiffre4g
                        End If
                        fenetreCalcul.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            fenetreCalcul.chiffre5.Text = chiffre4g
                            fenetreCalcul.chiffre6.Text = chiffre1d
                        Else
                            fenetreCalcul.chiffre5.Text = chiffre1d
                            fenetreCalcul.chiffre6.Text = chiffre4g
                        End If
                        fenetreCalcul.signe3.Text = ":"
                    End If
                End If
                ' Blanking is driven by trd3 and trh3, as in the earlier passes.
                If trd3 = 0 Then
                    fenetreCalcul.chiffre3.Text = "/"
                    fenetreCalcul.chiffre4.Text = "/"
                    fenetreCalcul.resultat2.Text = "/"
                    fenetreCalcul.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    fenetreCalcul.chiffre5.Text = "/"
                    fenetreCalcul.chiffre6.Text = "/"
                    fenetreCalcul.resultat3.Text = "/"
                    fenetreCalcul.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    fenetreCalcul.total.Text = "/"
                    fenetreCalcul.total.Enabled = False
                End If

                ' The multiplier prefixes follow the same rules, gated by trd3 and trh3.
                If chiffremultiple = 1 Then
                    fenetreCalcul.m1.Text = nombrechiffre & " x"
                    fenetreCalcul.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        fenetreCalcul.m3.Text = nombrechiffre & " x"
                        fenetreCalcul.m4.Text = nombrechiffre & " x"
                    End If

                    If trh3 = 1 Then
                        fenetreCalcul.m5.Text = nombrechiffre & " x"
                        fenetreCalcul.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If

        '================================================


        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No pass snapped, so the piece returns beside triangle17_1. It was never disabled
            ' during this call, so Enabled needs no reset.
            triangle17_6.Top = triangle17_1.Top
            triangle17_6.Left = triangle17_1.Left
        End If

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Only drops that snapped without a later rejection reach this line. For example, a
            ' snap followed by a wrong-coloured right neighbour exits earlier and leaves
            ' compteurtriangle unchanged.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub

End Class
