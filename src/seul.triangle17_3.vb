' Handles the mouse-up of the draggable tile triangle17_3 and tries to snap it against tiles
' already placed in Panel1. Placed tiles are the ones with Enabled set to False. It tries three
' anchor positions in turn: just right of a placed tile, then just left of one, then just above
' one, each within a 10-pixel window. A later position is tried only when the earlier ones found
' nothing. Once an anchor snaps, the handler looks for exact neighbors on the tile's other sides,
' checks the colour code of every touching side, and rejects any overlap with another placed tile;
' a failed check sends the tile back to triangle17_2's position and ends the handler. On success
' it opens a new calculseul form with one arithmetic exercise per touching pair of sides and
' increments the placed-tile counter.
Partial Public Class seul
    Inherits Form

    Private Sub triangle17_3_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle17_3.MouseUpEvent
        ' The right button swaps this tile for triangle17_4 and brings that one to the front. The
        ' handler leaves here, so the snap tests below do not run on triangle17_3.
        If e.button = 2 Then
            Me.triangle17_3.Visible = False
            Me.triangle17_4.Visible = True
            Me.triangle17_4.BringToFront()
            Exit Sub
        End If

        ' _mouseDown is cleared only for the left button. A press of any button other than 1 or 2
        ' falls through to the snap tests with the flag unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine flags record what this drop found. trg1, trg2 and trg3 mark an anchor found
        ' right of, left of or above a placed tile, and the trd and trh flags mark the neighbors
        ' that fill exercise rows 2 and 3. All of them must start at 0, because the later branches
        ' and the counter test at the end read them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own side numbers: chiffre1g for its g side, chiffre1d for its d
        ' side and chiffre1b for the side that meets a tile lying 53 pixels below it. In the
        ' exercises each one is paired with the number on the facing side of a neighbor.
        chiffre1g = 2
        chiffre1d = 4
        chiffre1b = 5

        ' First anchor attempt: the tile is dropped to the right of a placed tile, so that tile's
        ' d side meets this tile's g side. Only names with the even suffixes 2, 4 and 6 are
        ' searched, for numbers 1 to 61, and each name costs a full pass over Panel1.Controls.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed tiles whose Top is above socle1.Top minus triangle1_1.Height
                        ' can act as anchor. The exact-neighbor scans further down have no such
                        ' bound.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' "triangle5_2" gives couleur1 = "coul5_2d". couleur1 must be set
                            ' before couleur_triangle is called, because couleur is read right
                            ' after the call.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' Snap window: this tile's offsets from the target spot (ctrl.Left +
                            ' 30, ctrl.Top) must both lie within -10 to 10. Example: with ctrl at
                            ' Left 100 and Top 200, and this tile dropped at Left 137 and Top 195,
                            ' the offsets are 7 and -5, so the tile snaps to Left 130, Top 200.
                            If (triangle17_3.Top - ctrl.Top <= 10) And (triangle17_3.Top - ctrl.Top >= -10) And (triangle17_3.Left - (ctrl.Left + 30) <= 10) And (triangle17_3.Left - (ctrl.Left + 30) >= -10) Then
                                ' A d side accepts couleur 1 or 4. The other scans accept 2 or 4
                                ' on a g side and 3 or 4 on an h side, so the value 4 passes on
                                ' every side.
                                If couleur = 1 Or couleur = 4 Then
                                    ' This follows the same pattern as the colour lookup: chiffre
                                    ' is set to the side name, chiffrage is called, and the
                                    ' neighbor's number is then read from chiffred and kept as the
                                    ' first operand of row 1.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The loop keeps scanning after a snap. Any later tile in the
                                    ' scan is therefore tested against this new, exact position.
                                    Me.triangle17_3.Top = ctrl.Top
                                    Me.triangle17_3.Left = ctrl.Left + 30
                                    ' Setting Enabled to False marks the tile as placed, which is
                                    ' the state every scan in this handler looks for on other
                                    ' tiles.
                                    Me.triangle17_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The anchor has the wrong colour, so the tile goes back to
                                    ' triangle17_2's position. Nothing is counted and no form is
                                    ' shown.
                                    Me.triangle17_3.Top = Me.triangle17_2.Top
                                    Me.triangle17_3.Left = Me.triangle17_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next b
        Next a
        ' Second row for the right-anchor case: a placed tile exactly 30 pixels further right, at
        ' the same Top, whose g side must face this tile's d side. The test uses exact equality
        ' with no 10-pixel window, which works because the snap above set Left and Top to exact
        ' values.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' This is the exact right-hand neighbor test against the snapped
                                ' position.
                                If (triangle17_3.Left + 30 = ctrl2.Left) And (triangle17_3.Top = ctrl2.Top) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A wrong colour on this neighbor undoes the whole drop
                                        ' even though the anchor matched. The tile is moved back
                                        ' and re-enabled so it can be dragged again.
                                        Me.triangle17_3.Top = Me.triangle17_2.Top
                                        Me.triangle17_3.Left = Me.triangle17_2.Left
                                        Me.triangle17_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next d
            Next c
        End If
        ' Third row: a placed tile exactly 53 pixels lower at the same Left. Its h side faces this
        ' tile's chiffre1b number.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                ' This is the exact test for the tile below; its number goes to
                                ' chiffre4h for row 3.
                                If (triangle17_3.Top + 53 = ctrl3.Top) And (triangle17_3.Left = ctrl3.Left) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        Me.triangle17_3.Top = Me.triangle17_2.Top
                                        Me.triangle17_3.Left = Me.triangle17_2.Left
                                        Me.triangle17_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next g
            Next f
        End If
        ' This overlap check runs whether or not an anchor matched. Any placed tile with an odd
        ' suffix 1, 3 or 5 at exactly this tile's Top and Left rejects the drop. The name test
        ' excludes triangle17_3 itself, since it belongs to this set. The check exits before the
        ' counter is updated, so a rejected overlap leaves compteurtriangle unchanged even when
        ' trg1 was set.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' Both coordinates must be equal, so a tile that is off by even one
                            ' pixel is not treated as an overlap.
                            If (triangle17_3.Top = ctrl4.Top) And (triangle17_3.Left = ctrl4.Left) And (ctrl4.Name <> "triangle17_3") Then
                                triangle17_3.Enabled = True
                                Me.triangle17_3.Top = Me.triangle17_2.Top
                                Me.triangle17_3.Left = Me.triangle17_2.Left
                                Me.triangle17_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next i
        Next h

        ' A new calculseul form is created and shown for each accepted anchor, before its fields
        ' are filled. Timer2 is started and valide is set to "1" in the same way for all three
        ' anchor cases.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' Row 1 pairs the anchor's number with this tile's facing number. Operation 1 keeps
            ' the neighbor's number first and adds "+". Operations 2 and 4 put the larger number
            ' first: with chiffre2d = 7 and chiffre1g = 2, a subtraction shows 7 - 2. Equal values
            ' take the Else branch and show the same number twice. Operation 3 picks the order at
            ' random.
            If operation = 1 Then
                calcul.chiffre1.Text = CStr(chiffre2d)
                calcul.chiffre2.Text = CStr(chiffre1g)
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = CStr(chiffre2d)
                    calcul.chiffre2.Text = CStr(chiffre1g)
                Else
                    calcul.chiffre1.Text = CStr(chiffre1g)
                    calcul.chiffre2.Text = CStr(chiffre2d)
                End If
                calcul.signe1.Text = "-"


            ElseIf operation = 3 Then
                Randomize()

                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2, each about half the time. A result of 1 keeps the neighbor's number first.
                mul = Int((2 * Rnd()) + 1)       ' Parenthèses obligatoires 
                If mul = 1 Then
                    calcul.chiffre1.Text = CStr(chiffre2d)
                    calcul.chiffre2.Text = CStr(chiffre1g)
                Else
                    calcul.chiffre1.Text = CStr(chiffre1g)
                    calcul.chiffre2.Text = CStr(chiffre2d)
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = CStr(chiffre2d)
                    calcul.chiffre2.Text = CStr(chiffre1g)
                Else
                    calcul.chiffre1.Text = CStr(chiffre1g)
                    calcul.chiffre2.Text = CStr(chiffre2d)
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row 2 uses the right-hand neighbor's chiffre3g against this tile's chiffre1d. It
            ' follows the same ordering rules and is filled only when trd1 was set.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = CStr(chiffre3g)
                    calcul.chiffre4.Text = CStr(chiffre1d)
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = CStr(chiffre3g)
                        calcul.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calcul.chiffre3.Text = CStr(chiffre1d)
                        calcul.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()

                    mul = Int((2 * Rnd()) + 1)       ' Parenthèses obligatoires
                    If mul = 1 Then
                        calcul.chiffre3.Text = CStr(chiffre3g)
                        calcul.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calcul.chiffre3.Text = CStr(chiffre1d)
                        calcul.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = CStr(chiffre3g)
                        calcul.chiffre4.Text = CStr(chiffre1d)
                    Else
                        calcul.chiffre3.Text = CStr(chiffre1d)
                        calcul.chiffre4.Text = CStr(chiffre3g)
                    End If
                    calcul.signe2.Text = ":"
                End If
            End If
            ' Row 3 uses the lower tile's chiffre4h against chiffre1b. It follows the same
            ' ordering rules and is filled only when trh1 was set.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = CStr(chiffre4h)
                    calcul.chiffre6.Text = CStr(chiffre1b)
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = CStr(chiffre4h)
                        calcul.chiffre6.Text = CStr(chiffre1b)
                    Else
                        calcul.chiffre5.Text = CStr(chiffre1b)
                        calcul.chiffre6.Text = CStr(chiffre4h)
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()

                    mul = Int((2 * Rnd()) + 1)       ' Parenthèses obligatoires
                    If mul = 1 Then
                        calcul.chiffre5.Text = CStr(chiffre4h)
                        calcul.chiffre6.Text = CStr(chiffre1b)
                    Else
                        calcul.chiffre5.Text = CStr(chiffre1b)
                        calcul.chiffre6.Text = CStr(chiffre4h)
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = CStr(chiffre4h)
                        calcul.chiffre6.Text = CStr(chiffre1b)
                    Else
                        calcul.chiffre5.Text = CStr(chiffre1b)
                        calcul.chiffre6.Text = CStr(chiffre4h)
                    End If

                    calcul.signe3.Text = ":"
                End If
            End If
            ' A missing neighbor blanks its row with "/" and disables that row's result box.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' The total is blanked and disabled only when both extra rows are missing, which
            ' leaves row 1 as the whole exercise.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown number gets a label made of nombrechiffre
            ' followed by " x". m1 and m2 are always set; m3 to m6 are set only for rows that have
            ' a neighbor.
            If chiffremultiple = 1 Then
                calcul.m1.Text = CStr(nombrechiffre) & " x"
                calcul.m2.Text = CStr(nombrechiffre) & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = CStr(nombrechiffre) & " x"

                    calcul.m4.Text = CStr(nombrechiffre) & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = CStr(nombrechiffre) & " x"
                    calcul.m6.Text = CStr(nombrechiffre) & " x"
                End If
            End If

        End If

        ' Second anchor attempt, run only when the first found nothing. The tile is dropped to the
        ' left of a placed tile, so that tile's g side meets this tile's d side, and the snap
        ' target is ctrl.Left - 30.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' This is the same 10-pixel window, mirrored. Example: with ctrl
                                ' at Left 100 and this tile at Left 65, the offset is 65 - 70 =
                                ' -5, which snaps the tile to Left 70.
                                If (triangle17_3.Top - ctrl.Top <= 10) And (triangle17_3.Top - ctrl.Top >= -10) And (triangle17_3.Left - (ctrl.Left - 30) <= 10) And (triangle17_3.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        Me.triangle17_3.Top = ctrl.Top
                                        Me.triangle17_3.Left = ctrl.Left - 30
                                        Me.triangle17_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this left-anchor branch, and
                                        ' this handler never reads it.
                                        gauche = 1
                                    Else
                                        Me.triangle17_3.Top = Me.triangle17_2.Top
                                        Me.triangle17_3.Left = Me.triangle17_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next b
            Next a
            ' Here row 2 comes from the tile exactly 30 pixels further left, whose d side faces
            ' this tile's g side. The roles of chiffre1g and chiffre1d are swapped compared with
            ' the first attempt.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle17_3.Left - 30 = ctrl2.Left) And (triangle17_3.Top = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            Me.triangle17_3.Top = Me.triangle17_2.Top
                                            Me.triangle17_3.Left = Me.triangle17_2.Left
                                            Me.triangle17_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next d
                Next c
            End If

            ' The tile below is checked exactly as in the first attempt and uses the same
            ' chiffre4h, so row 3 has the same layout in both cases.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If (triangle17_3.Top + 53 = ctrl3.Top) And (triangle17_3.Left = ctrl3.Left) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            Me.triangle17_3.Top = Me.triangle17_2.Top
                                            Me.triangle17_3.Left = Me.triangle17_2.Left
                                            Me.triangle17_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next g
                Next f
            End If
            ' This is the same overlap rejection as before, now applied to the left-snapped
            ' position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle17_3.Top = ctrl4.Top) And (triangle17_3.Left = ctrl4.Left) And (ctrl4.Name <> "triangle17_3") Then
                                    triangle17_3.Enabled = True
                                    Me.triangle17_3.Top = Me.triangle17_2.Top
                                    Me.triangle17_3.Left = Me.triangle17_2.Left
                                    Me.triangle17_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h
            ' The form is filled as in the first attempt, but row 1 pairs chiffre2g with chiffre1d
            ' and row 2 pairs chiffre3d with chiffre1g.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul.chiffre1.Text = CStr(chiffre2g)
                    calcul.chiffre2.Text = CStr(chiffre1d)
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = CStr(chiffre2g)
                        calcul.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calcul.chiffre1.Text = CStr(chiffre1d)
                        calcul.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()

                    mul = Int((2 * Rnd()) + 1)       ' Parenthèses obligatoires
                    If mul = 1 Then
                        calcul.chiffre1.Text = CStr(chiffre2g)
                        calcul.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calcul.chiffre1.Text = CStr(chiffre1d)
                        calcul.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = CStr(chiffre2g)
                        calcul.chiffre2.Text = CStr(chiffre1d)
                    Else
                        calcul.chiffre1.Text = CStr(chiffre1d)
                        calcul.chiffre2.Text = CStr(chiffre2g)
                    End If
                    calcul.signe1.Text = ":"
                End If
                ' Row 2 is filled only when the left neighbor matched. Its ordering rules per
                ' operation are the same as in row 1.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = CStr(chiffre3d)
                        calcul.chiffre4.Text = CStr(chiffre1g)
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = CStr(chiffre3d)
                            calcul.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul.chiffre3.Text = CStr(chiffre1g)
                            calcul.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()

                        mul = Int((2 * Rnd()) + 1)       ' Parenthèses obligatoires
                        If mul = 1 Then
                            calcul.chiffre3.Text = CStr(chiffre3d)
                            calcul.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul.chiffre3.Text = CStr(chiffre1g)
                            calcul.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = CStr(chiffre3d)
                            calcul.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul.chiffre3.Text = CStr(chiffre1g)
                            calcul.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is filled only when the tile below matched. It reuses chiffre4h and
                ' chiffre1b, as in the first attempt.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = CStr(chiffre4h)
                        calcul.chiffre6.Text = CStr(chiffre1b)
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = CStr(chiffre4h)
                            calcul.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calcul.chiffre5.Text = CStr(chiffre1b)
                            calcul.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()

                        mul = Int((2 * Rnd()) + 1)       ' Parenthèses obligatoires
                        If mul = 1 Then
                            calcul.chiffre5.Text = CStr(chiffre4h)
                            calcul.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calcul.chiffre5.Text = CStr(chiffre1b)
                            calcul.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = CStr(chiffre4h)
                            calcul.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calcul.chiffre5.Text = CStr(chiffre1b)
                            calcul.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If
                ' This blanks missing rows and, when both extra rows are absent, the total, with
                ' the same rules as in the first attempt.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                ' These are the nombrechiffre labels, set for row 1 and for each filled extra row.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = CStr(nombrechiffre) & " x"

                    calcul.m2.Text = CStr(nombrechiffre) & " x"

                    If trd2 = 1 Then
                        calcul.m3.Text = CStr(nombrechiffre) & " x"

                        calcul.m4.Text = CStr(nombrechiffre) & " x"

                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = CStr(nombrechiffre) & " x"

                        calcul.m6.Text = CStr(nombrechiffre) & " x"
                    End If
                End If
            End If
        End If

        ' Third anchor attempt, run only when neither side snapped. The tile is dropped above a
        ' placed tile, whose h side meets this tile's chiffre1b number.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' The window is centred on ctrl.Top - 53. Example: with ctrl.Top =
                                ' 300 and this tile's Top = 250, the value 250 - 300 + 53 = 3 lies
                                ' in range, so the tile snaps to Top 247 at ctrl.Left.
                                If (triangle17_3.Top - ctrl.Top + 53 <= 10) And (triangle17_3.Top - ctrl.Top + 53 >= -10) And (triangle17_3.Left - ctrl.Left <= 10) And (triangle17_3.Left - ctrl.Left >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        Me.triangle17_3.Top = ctrl.Top - 53
                                        Me.triangle17_3.Left = ctrl.Left
                                        Me.triangle17_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        Me.triangle17_3.Top = Me.triangle17_2.Top
                                        Me.triangle17_3.Left = Me.triangle17_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next b
            Next a
            ' After snapping above, a tile exactly 30 pixels to the left is checked on its d side,
            ' as in the second attempt, which yields chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle17_3.Left - 30 = ctrl2.Left) And (triangle17_3.Top = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            Me.triangle17_3.Top = Me.triangle17_2.Top
                                            Me.triangle17_3.Left = Me.triangle17_2.Left
                                            Me.triangle17_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next d
                Next c
            End If
            ' The tile exactly 30 pixels to the right is then checked on its g side. A match there
            ' also sets trd3, so a neighbor on either side opens row 2.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If (triangle17_3.Left + 30 = ctrl3.Left) And (triangle17_3.Top = ctrl3.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            Me.triangle17_3.Top = Me.triangle17_2.Top
                                            Me.triangle17_3.Left = Me.triangle17_2.Left
                                            Me.triangle17_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next g
                Next f
            End If
            ' This is the overlap rejection once more, now for the position above the anchor.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle17_3.Top = ctrl4.Top) And (triangle17_3.Left = ctrl4.Left) And (ctrl4.Name <> "triangle17_3") Then
                                    triangle17_3.Enabled = True
                                    Me.triangle17_3.Top = Me.triangle17_2.Top
                                    Me.triangle17_3.Left = Me.triangle17_2.Left
                                    Me.triangle17_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h

            ' The form is filled for the above-anchor case: row 1 pairs chiffre2h from the tile
            ' below with chiffre1b, and row 2 pairs chiffre3d with chiffre1g under the usual
            ' ordering rules.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul.chiffre1.Text = CStr(chiffre2h)
                    calcul.chiffre2.Text = CStr(chiffre1b)
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = CStr(chiffre2h)
                        calcul.chiffre2.Text = CStr(chiffre1b)
                    Else
                        calcul.chiffre1.Text = CStr(chiffre1b)
                        calcul.chiffre2.Text = CStr(chiffre2h)
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()

                    mul = Int((2 * Rnd()) + 1)       ' Parenthèses obligatoires
                    If mul = 1 Then
                        calcul.chiffre1.Text = CStr(chiffre2h)
                        calcul.chiffre2.Text = CStr(chiffre1b)
                    Else
                        calcul.chiffre1.Text = CStr(chiffre1b)
                        calcul.chiffre2.Text = CStr(chiffre2h)
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = CStr(chiffre2h)
                        calcul.chiffre2.Text = CStr(chiffre1b)
                    Else
                        calcul.chiffre1.Text = CStr(chiffre1b)
                        calcul.chiffre2.Text = CStr(chiffre2h)
                    End If
                    calcul.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = CStr(chiffre3d)
                        calcul.chiffre4.Text = CStr(chiffre1g)
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = CStr(chiffre3d)
                            calcul.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul.chiffre3.Text = CStr(chiffre1g)
                            calcul.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()

                        mul = Int((2 * Rnd()) + 1)       ' Parenthèses obligatoires
                        If mul = 1 Then
                            calcul.chiffre3.Text = CStr(chiffre3d)
                            calcul.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul.chiffre3.Text = CStr(chiffre1g)
                            calcul.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = CStr(chiffre3d)
                            calcul.chiffre4.Text = CStr(chiffre1g)
                        Else
                            calcul.chiffre3.Text = CStr(chiffre1g)
                            calcul.chiffre4.Text = CStr(chiffre3d)
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = CStr(chiffre4h)
                        calcul.chiffre6.Text = CStr(chiffre1b)
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = CStr(chiffre4h)
                            calcul.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calcul.chiffre5.Text = CStr(chiffre1b)
                            calcul.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()

                        mul = Int((2 * Rnd()) + 1)       ' Parenthèses obligatoires
                        If mul = 1 Then
                            calcul.chiffre5.Text = CStr(chiffre4h)
                            calcul.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calcul.chiffre5.Text = CStr(chiffre1b)
                            calcul.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = CStr(chiffre4h)
                            calcul.chiffre6.Text = CStr(chiffre1b)
                        Else
                            calcul.chiffre5.Text = CStr(chiffre1b)
                            calcul.chiffre6.Text = CStr(chiffre4h)
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked and their boxes disabled in the same way as in the
                ' other two cases.
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                ' This sets the nombrechiffre labels for row 1 and for each extra row that was
                ' filled.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = CStr(nombrechiffre) & " x"

                    calcul.m2.Text = CStr(nombrechiffre) & " x"

                    If trd3 = 1 Then
                        calcul.m3.Text = CStr(nombrechiffre) & " x"

                        calcul.m4.Text = CStr(nombrechiffre) & " x"

                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = CStr(nombrechiffre) & " x"

                        calcul.m6.Text = CStr(nombrechiffre) & " x"
                    End If
                End If
            End If
        End If
        ' This line is reached only when no check above exited. compteurtriangle therefore grows
        ' by one per accepted drop, and the compteur label shows the new value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            Me.compteur.Text = CStr(compteurtriangle)
        End If
        ' No anchor was found in any of the three positions, so the tile returns to triangle17_2's
        ' position and its Enabled state is left unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            Me.triangle17_3.Top = Me.triangle17_2.Top
            Me.triangle17_3.Left = Me.triangle17_2.Left
            Exit Sub
        End If
    End Sub
End Class
