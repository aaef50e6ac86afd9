' Handles the mouse release on the draggable piece triangle35_2: a right click swaps it for
' triangle35_3, and any other release tries to snap it against a disabled piece in Panel1. This
' handler disables a piece when it snaps, so disabled marks a piece that has already been placed.
' Placement is tried in a fixed order: beside an anchor on the anchor's right, then on its left,
' then 53 px under it. After a snap it looks for further disabled neighbours touching the piece's
' other sides, and a neighbour whose colour code is not accepted sends the piece back to
' triangle35_1's position. Form-level fields carry the state between steps: trg/trd/trh record
' which contacts were made, and the chiffre fields hold the paired numbers that fill a new
' calculseul window, whose operator comes from operation. A successful placement increments
' compteurtriangle and shows it in compteur.
Imports AxTransPicture

Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once per button release on triangle35_2. All its state lives in form-level fields, so
    ''' values left over from an earlier release are cleared only by the resets below.
    ''' </summary>
    Private Sub triangle35_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle35_2.MouseUpEvent
        ' Button 2 is the right button in this event: it swaps the visible piece for triangle35_3.
        ' The handler leaves here, so the placement checks below do not run for triangle35_2 on the
        ' same release.
        If e.button = 2 Then
            ' Only visibility and z-order change here; neither piece's Top or Left is copied to
            ' the other, so triangle35_3 appears wherever it already was.
            triangle35_2.Visible = False
            triangle35_3.Visible = True
            triangle35_3.BringToFront()
            Exit Sub
        End If

        ' Only button 1 clears the drag flag, so a release of any button other than 1 or 2 leaves
        ' _mouseDown as it was and still runs the placement checks.
        If e.button = 1 Then _mouseDown = False

        ' These flags are fields, not locals, and every later branch tests them, so they must be
        ' zeroed first. Otherwise a contact recorded on a previous release would add rows to the
        ' calculation window or block the second and third placement attempts.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These three fixed values are the operands this piece contributes on its g, d and h
        ' sides. Each one is paired with the number read from whichever neighbour touches that
        ' side.
        chiffre1g = 9
        chiffre1d = 3
        chiffre1h = 4

        ' Builds each candidate anchor name "triangle" & a & "_" & b for a = 1..61 and b = 1, 3,
        ' 5, giving 183 names, and compares each name against every control in Panel1. Only the
        ' odd-suffixed names can serve as anchors for this first attempt.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled (already placed) pieces count as anchors. The piece's Top
                        ' must also be strictly above socle1.Top minus triangle1_1.Height, e.g.
                        ' with socle1.Top = 500 and a height of 53 the piece's Top must be below
                        ' 447. This height test is applied to the anchor search only, not to the
                        ' neighbour searches that follow.
                        If ctrl.Enabled = False And triangle35_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' "triangle12_3" gives "12_3" and couleur1 becomes "coul12_3d". The
                            ' trailing letter selects the anchor side being touched, here its d
                            ' side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, so couleur1 must be assigned
                            ' before it; the same order holds at every call below.
                            couleur_triangle()
                            ' Accepts a drop within 10 px in both directions of the slot 30 px to
                            ' the right of the anchor. Example: anchor at Left 200, Top 100 and
                            ' piece at Left 236, Top 95 gives differences 6 and -5, so the piece
                            ' snaps.
                            If triangle35_2.Top - ctrl.Top <= 10 And triangle35_2.Top - ctrl.Top >= -10 And triangle35_2.Left - (ctrl.Left + 30) <= 10 And triangle35_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' On the anchor's d side only colour codes 2 and 4 are accepted.
                                ' The first anchor in scan order that is within tolerance but has
                                ' another code ends the handler at once, even if a later anchor
                                ' would have matched.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage is driven by chiffre and leaves its result in
                                    ' chiffred for a d side, which is then kept in chiffre2d as
                                    ' the anchor's operand.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping writes the exact slot position, which is why the
                                    ' neighbour checks below can use exact equality instead of the
                                    ' 10 px tolerance.
                                    triangle35_2.Top = ctrl.Top
                                    triangle35_2.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, so later releases on
                                    ' other pieces will treat it as a possible anchor or
                                    ' neighbour.
                                    triangle35_2.Enabled = False
                                    ' The scan continues after a snap. Any other anchor within
                                    ' tolerance of the new position is tested the same way and can
                                    ' move the piece again or reject it.
                                    trg1 = 1
                                Else
                                    ' On this path the piece has not yet been disabled, so only
                                    ' its position is restored to triangle35_1's spot before
                                    ' leaving.
                                    triangle35_2.Top = triangle35_1.Top
                                    triangle35_2.Left = triangle35_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        If trg1 = 1 Then
            ' With the piece snapped, this looks for a disabled piece sitting exactly one slot (30
            ' px) to its right. That piece's g side is the one touching this piece.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works only because the snap above copied the
                                ' anchor's coordinates. A neighbour even 1 px off is simply
                                ' ignored and does not count as a contact.
                                If triangle35_2.Left + 30 = ctrl2.Left And triangle35_2.Top = ctrl2.Top Then
                                    ' A g side accepts colour codes 3 and 4. A match stores that
                                    ' neighbour's value in chiffre3g, which later pairs with this
                                    ' piece's chiffre1d.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The piece was disabled by the snap, so a rejection here
                                        ' must both move it back to triangle35_1's position and
                                        ' re-enable it; otherwise it would stay marked as placed.
                                        triangle35_2.Top = triangle35_1.Top
                                        triangle35_2.Left = triangle35_1.Left
                                        triangle35_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'triangle2gauche plus bas
        If trg1 = 1 Then
            ' Second neighbour search for the first attempt, over the same odd-suffixed names.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Matches a disabled piece whose Top is exactly 53 px smaller,
                                ' i.e. higher on screen, at the same Left. Example: piece at Top
                                ' 153, Left 230 matches a neighbour at Top 100, Left 230.
                                If triangle35_2.Top - 53 = ctrl3.Top And triangle35_2.Left = ctrl3.Left Then
                                    ' A b side accepts colour codes 1 and 4. Its value goes to
                                    ' chiffre4b and is paired with this piece's chiffre1h.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' Same rejection as for the right-hand neighbour: restore
                                        ' triangle35_1's position, undo the disabled mark, and
                                        ' skip both the calculation window and the counter.
                                        triangle35_2.Top = triangle35_1.Top
                                        triangle35_2.Left = triangle35_1.Left
                                        triangle35_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Collision test against the even-suffixed pieces (triangle1_2 to triangle61_6). It runs
        ' whether or not a snap happened, so a piece sitting exactly on a placed even piece is
        ' always sent back.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle35_2 has an even suffix and is disabled after a snap, so
                            ' without the name test it would match itself and every successful
                            ' placement would be undone.
                            If triangle35_2.Top = ctrl4.Top And triangle35_2.Left = ctrl4.Left And ctrl4.Name <> "triangle35_2" Then
                                triangle35_2.Enabled = True
                                triangle35_2.Top = triangle35_1.Top
                                triangle35_2.Left = triangle35_1.Left
                                ' This block exits before the second and third attempts, so a
                                ' collision on a release that found no anchor ends the handler
                                ' with the piece already back at triangle35_1's position.
                                triangle35_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'creation ecran calcul
        If trg1 = 1 Then
            ' Each successful first-attempt placement opens its own non-modal calculseul window.
            ' Row 1 always pairs the anchor's chiffre2d with the piece's chiffre1g.
            Dim calcul1 As New calculseul
            calcul1.Show()
            ' For addition the anchor's value is always shown first.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            End If
            ' Subtraction puts the larger number first so the displayed difference is never
            ' negative. Example: chiffre2d = 5 and chiffre1g = 9 shows 9 - 5; on a tie the else
            ' branch runs, which shows the same value twice.
            If operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            End If
            If operation = 3 Then
                ' Randomize reseeds from the system timer, and Rnd is in [0, 1), so 2 * Rnd() + 1
                ' lies in [1, 3) and Int gives 1 or 2. Multiplication therefore shows the two
                ' operands in a random order.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            End If
            ' Division also puts the larger value first, the same way as subtraction.
            If operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If
            ' Row 2 is filled only when a right-hand neighbour was found, pairing its chiffre3g
            ' with chiffre1d using the same operator rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                End If
                If operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                End If
                If operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"
                End If
                If operation = 4 Then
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
            ' Row 3 is filled only when the neighbour 53 px above was found, pairing chiffre4b
            ' with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4b
                    calcul1.chiffre6.Text = chiffre1h
                    calcul1.signe3.Text = "+"
                End If
                If operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "-"
                End If
                If operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "x"
                End If
                If operation = 4 Then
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
            ' A missing contact shows "/" in that row's operands and result, and disables the
            ' result box so nothing can be typed there.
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
            ' The total is disabled only when both extra rows are empty, i.e. when the window
            ' holds the single row 1 operation.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown operand label gets the prefix nombrechiffre &
            ' " x". Labels for empty rows are left untouched.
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

        ' Second attempt, reached only when the first found no anchor. The piece is tested against
        ' the slot 30 px to the left of an anchor, touching the anchor's g side, whose value pairs
        ' with chiffre1d.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle35_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: anchor at Left 200, Top 100 and piece at Left 165, Top
                                ' 104 gives 165 - 170 = -5 and 4, both within 10 px, so the piece
                                ' snaps to Left 170, Top 100.
                                If triangle35_2.Top - ctrl.Top <= 10 And triangle35_2.Top - ctrl.Top >= -10 And triangle35_2.Left - (ctrl.Left - 30) <= 10 And triangle35_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle35_2.Top = ctrl.Top
                                        triangle35_2.Left = ctrl.Left - 30
                                        triangle35_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not cleared
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        triangle35_2.Top = triangle35_1.Top
                                        triangle35_2.Left = triangle35_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Looks for a disabled piece exactly 30 px to the left of the snapped piece. Its d
            ' side accepts codes 2 and 4, and its value chiffre3d pairs with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle35_2.Left - 30 = ctrl2.Left And triangle35_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle35_2.Top = triangle35_1.Top
                                            triangle35_2.Left = triangle35_1.Left
                                            triangle35_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'triangle2gauche plus bas
            If trg2 = 1 Then
                ' Same 53 px-higher neighbour test as in the first attempt, reusing chiffre4b and
                ' trh2. Only one attempt's window is built per release, so the shared field does
                ' not mix values.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle35_2.Top - 53 = ctrl3.Top And triangle35_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle35_2.Top = triangle35_1.Top
                                            triangle35_2.Left = triangle35_1.Left
                                            triangle35_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same collision test as before. If the piece has not snapped it is still enabled, so
            ' it cannot match itself here.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle35_2.Top = ctrl4.Top And triangle35_2.Left = ctrl4.Left And ctrl4.Name <> "triangle35_2" Then
                                    triangle35_2.Enabled = True
                                    triangle35_2.Top = triangle35_1.Top
                                    triangle35_2.Left = triangle35_1.Left
                                    triangle35_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'creation ecran calcul
            If trg2 = 1 Then
                ' The second attempt's window shows the anchor's chiffre2g against chiffre1d in
                ' row 1, chiffre3d against chiffre1g in row 2, and chiffre4b against chiffre1h in
                ' row 3.
                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                End If
                If operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                End If
                If operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"
                End If
                If operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    End If
                    If operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    End If
                    If operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    End If
                    If operation = 4 Then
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
                    End If
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "-"
                    End If
                    If operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "x"
                    End If
                    If operation = 4 Then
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

                ' Empty rows and the total are handled exactly as in the first window, but driven
                ' by trd2 and trh2.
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

        ' Third attempt, tried only when neither side attempt snapped. The piece is tested against
        ' the slot 53 px below an anchor, and that anchor's b side pairs with chiffre1h.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle35_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: anchor at Top 100, Left 200 and piece at Top 158, Left
                                ' 203 gives 158 - 100 - 53 = 5 and 3, so the piece snaps to Top
                                ' 153, Left 200.
                                If triangle35_2.Top - ctrl.Top - 53 <= 10 And triangle35_2.Top - ctrl.Top - 53 >= -10 And triangle35_2.Left - ctrl.Left <= 10 And triangle35_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle35_2.Top = ctrl.Top + 53
                                        triangle35_2.Left = ctrl.Left
                                        triangle35_2.Enabled = False
                                        ' The piece has moved down 53 px, so the side searches
                                        ' below compare against its new row, not the anchor's.
                                        trg3 = 1
                                    Else
                                        triangle35_2.Top = triangle35_1.Top
                                        triangle35_2.Left = triangle35_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then
                ' Looks for a disabled piece 30 px to the left of the snapped piece. Its d side
                ' value (codes 2 or 4) goes to chiffre3d and pairs with chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle35_2.Left - 30 = ctrl2.Left And triangle35_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle35_2.Top = triangle35_1.Top
                                            triangle35_2.Left = triangle35_1.Left
                                            triangle35_2.Enabled = True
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
                ' Looks for a disabled piece 30 px to the right. Its g side value (codes 3 or 4)
                ' goes to chiffre4g, which only this attempt uses, and pairs with chiffre1d.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle35_2.Left + 30 = ctrl3.Left And triangle35_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle35_2.Top = triangle35_1.Top
                                            triangle35_2.Left = triangle35_1.Left
                                            triangle35_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Final collision test for the third attempt. It has the same self-exclusion as the
            ' earlier ones, and a hit leaves the counter unchanged.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle35_2.Top = ctrl4.Top And triangle35_2.Left = ctrl4.Left And ctrl4.Name <> "triangle35_2" Then
                                    triangle35_2.Enabled = True
                                    triangle35_2.Top = triangle35_1.Top
                                    triangle35_2.Left = triangle35_1.Left
                                    triangle35_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'creation ecran calcul
            If trg3 = 1 Then
                ' The third window pairs chiffre2b with chiffre1h in row 1, chiffre3d with
                ' chiffre1g in row 2, and chiffre4g with chiffre1d in row 3.
                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                End If
                If operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "-"
                End If
                If operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "x"
                End If
                If operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    End If
                    If operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    End If
                    If operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    End If
                    If operation = 4 Then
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

                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"
                    End If
                    If operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "-"
                    End If
                    If operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "x"
                    End If
                    If operation = 4 Then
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

                ' Empty-row and total handling matches the other windows, driven by trd3 and trh3.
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

        ' No anchor matched in any attempt, so the piece returns to triangle35_1's position and
        ' stays enabled. Every rejection path has already exited before this point.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle35_2.Top = triangle35_1.Top
            triangle35_2.Left = triangle35_1.Left
        End If
        ' At most one trg flag can be 1, because the second and third attempts run only when the
        ' earlier ones failed. The counter therefore rises by exactly one per successful release.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
