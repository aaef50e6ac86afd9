' Handles the mouse release on the draggable piece triangle13_4 inside seul. A right release swaps
' it for triangle13_5; any other release tries to snap it beside an already placed (disabled)
' odd-numbered triangle in Panel1. Three placements are tried in a fixed order: to the right of a
' placed piece, then to its left, then below it. Each placement matches the colour code of the
' touching side and reads that side's number through couleur_triangle and chiffrage, which share
' state through the fields couleur1, couleur, chiffre and chiffreg/chiffred/chiffreb. After
' anchoring, the other two sides are checked against their neighbours, an overlap with a placed
' even-numbered triangle undoes the move, and a new calculseul form is filled with one calculation
' per touching side. A rejected drop puts the piece back at triangle13_1's position, and an
' accepted one increments compteurtriangle.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Apart from the right-button path, every way out of this handler either leaves the piece
    ''' snapped and disabled or moves it back onto triangle13_1's Top and Left. That makes
    ''' triangle13_1's position the piece's home.
    ''' </summary>
    Private Sub triangle13_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle13_4.MouseUpEvent
        ' Right button swaps visibility to triangle13_5. The placement checks below do not run after
        ' a right release.
        If e.button = 2 Then
            triangle13_4.Visible = False
            triangle13_5.Visible = True
            ' BringToFront makes the newly shown variant draw above any sibling controls that
            ' overlap it in the same spot.
            triangle13_5.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is cleared only for button 1. Any other button value falls through to the
        ' placement code and leaves _mouseDown as it was.
        If e.button = 1 Then _mouseDown = False

        ' Each attempt has three flags: trg marks the anchor side, trd the second side and trh the
        ' third side. All nine are cleared on every release, so a result from an earlier drop
        ' never carries into this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the piece's own side numbers, fixed for triangle13_4: g is 9, d is 4 and h is
        ' 7. Every calculation row built below uses one of them as the piece's operand, paired
        ' with the number of the side it touches.
        chiffre1g = 9
        chiffre1d = 4
        chiffre1h = 7


        ' Attempt 1 looks for an anchor whose d side the piece touches, with the piece ending 30
        ' pixels to its right. Only suffixes 1, 3 and 5 are scanned for numbers 1 to 61, which
        ' gives 183 names. Each name is matched by a full pass over Panel1.Controls.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2


                ' For a = 7 and b = 3 this builds "triangle7_3". A name with no matching control
                ' simply finds nothing in the inner loop.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled triangle counts as already placed. The height test allows
                        ' snapping only while the piece is above socle1 by at least one
                        ' triangle1_1 height. For example, with socle1.Top at 400 and a height of
                        ' 50, Tops up to 349 qualify.
                        If ctrl.Enabled = False And triangle13_4.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the eight-letter "triangle" prefix:
                            ' "triangle12_3" gives "12_3", so couleur1 becomes "coul12_3d".
                            ' couleur is read right after couleur_triangle returns, so this
                            ' assignment must come before the call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This is a ±10 pixel capture box around the spot 30 pixels right of
                            ' the candidate. With the candidate at Top 100 and Left 200, the
                            ' target is (100, 230), and a drop at (106, 222) is inside the box and
                            ' snaps.
                            If triangle13_4.Top - ctrl.Top <= 10 And
                            triangle13_4.Top - ctrl.Top >= -10 And
                            triangle13_4.Left - (ctrl.Left + 30) <= 10 And
                            triangle13_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' A d side accepts codes 3 or 4. The other checks accept 1 or 4
                                ' for a g side and 2 or 4 for a b side, so code 4 is accepted on
                                ' every side.
                                If couleur = 3 Or couleur = 4 Then

                                    ' chiffrage works from the name in chiffre, and the d-side
                                    ' number is taken from chiffred immediately afterwards.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap uses exact coordinates because the neighbour and
                                    ' overlap checks below compare pixels for equality. Without
                                    ' it, those checks would almost never match. The box test
                                    ' reads the piece's current position, so a later candidate in
                                    ' scan order can still match after a snap.
                                    triangle13_4.Top = ctrl.Top
                                    triangle13_4.Left = ctrl.Left + 30
                                    triangle13_4.Enabled = False

                                    trg1 = 1

                                Else
                                    ' A wrong colour on the anchor side sends the piece home and
                                    ' ends the handler, so attempts 2 and 3 are never tried for
                                    ' this drop.
                                    triangle13_4.Top = triangle13_1.Top
                                    triangle13_4.Left = triangle13_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second side: a placed triangle at the same Top and exactly 30 pixels further right,
        ' whose g side faces the piece's d side (chiffre1d).
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality only finds neighbours that sit precisely on the
                                ' grid offset the snap produced. A triangle a pixel off is ignored
                                ' rather than rejected.
                                If triangle13_4.Left + 30 = ctrl2.Left And triangle13_4.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle13_4.Top = triangle13_1.Top
                                        triangle13_4.Left = triangle13_1.Left
                                        ' Enabled is restored here because the snap disabled the
                                        ' piece. A colour mismatch on any touching side rejects
                                        ' the whole drop, not just that side.
                                        triangle13_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third side: a placed triangle at the same Left and exactly 53 pixels higher, whose b
        ' side faces the piece's h side (chiffre1h).
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' For example, a piece snapped to Top 153 looks for a neighbour at
                                ' Top 100.
                                If triangle13_4.Top - 53 = ctrl3.Top And triangle13_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle13_4.Top = triangle13_1.Top
                                        triangle13_4.Left = triangle13_1.Left
                                        triangle13_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check against the even-suffixed triangles (_2, _4 and _6). It runs whether or
        ' not attempt 1 anchored, using the piece's position at this point.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle13_4 is itself in this even set and is disabled after a
                            ' snap, so without the name test it would always collide with itself
                            ' and every snap would be undone.
                            If triangle13_4.Top = ctrl4.Top And triangle13_4.Left = ctrl4.Left And ctrl4.Name <> "triangle13_4" Then
                                triangle13_4.Enabled = True
                                triangle13_4.Top = triangle13_1.Top
                                triangle13_4.Left = triangle13_1.Left
                                triangle13_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A new calculseul form is created for each accepted drop and shown before its fields are
        ' filled. Timer2 is started and valide is set to "1" at the same moment.
        If trg1 = 1 Then
            Dim calcul1 As New calculseul
            calcul1.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation selects the row's sign. 1 adds, 2 subtracts with the larger value first, 3
            ' multiplies in a random order, and 4 divides with the larger value first. Any other
            ' value leaves the row's fields untouched. For example, with chiffre2d = 3, chiffre1g
            ' = 9 and operation 2, the row shows 9 - 3.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Putting the larger value first keeps the difference at zero or above. Equal
                ' values take the Else branch, which gives the same result.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. The operand order therefore flips roughly half the time. mul is shared and
                ' overwritten on every use.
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

            ElseIf operation = 4 Then
                ' Division uses the same larger-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If

            ' Row two is filled only when the right-hand neighbour matched. It pairs that
            ' neighbour's g number (chiffre3g) with the piece's d number.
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
                    mul = Int(2 * Rnd() + 1)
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

            ' Row three pairs the upper neighbour's b number (chiffre4b) with the piece's h
            ' number, again only when that side matched.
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
                    mul = Int(2 * Rnd() + 1)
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

            ' A side with no neighbour shows "/" in its operands and result, and the result box is
            ' disabled so nothing can be entered for it.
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
            ' The total is disabled only when both extra rows are missing. With at least one extra
            ' side, the total stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active row's operands get a nombrechiffre & " x"
            ' prefix. m1 and m2 are always set, while the later pairs are set only when their row
            ' exists.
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


        ' Attempt 2 runs only if attempt 1 did not anchor. The piece snaps 30 pixels to the left
        ' of a placed triangle, touching that triangle's g side with its own d side (chiffre1d).
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2


                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle13_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target is (ctrl.Top, ctrl.Left - 30). A candidate at (100,
                                ' 200) gives (100, 170), and a drop at (95, 178) is within ±10 on
                                ' both axes and snaps.
                                If triangle13_4.Top - ctrl.Top <= 10 And
                                triangle13_4.Top - ctrl.Top >= -10 And
                                triangle13_4.Left - (ctrl.Left - 30) <= 10 And
                                triangle13_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' A g side accepts codes 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle13_4.Top = ctrl.Top
                                        triangle13_4.Left = ctrl.Left - 30
                                        triangle13_4.Enabled = False

                                        trg2 = 1
                                        ' gauche is set only on this path and is not cleared at
                                        ' the start of the handler, so it keeps its value across
                                        ' drops.
                                        gauche = 1

                                    Else
                                        triangle13_4.Top = triangle13_1.Top
                                        triangle13_4.Left = triangle13_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' The second side here is the d side of a triangle exactly 30 pixels to the left,
            ' paired with the piece's g number (chiffre1g). The result goes into chiffre3d, the
            ' same field attempt 3 uses.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle13_4.Left - 30 = ctrl2.Left And triangle13_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle13_4.Top = triangle13_1.Top
                                            triangle13_4.Left = triangle13_1.Left
                                            triangle13_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Checks the upper neighbour the same way as attempt 1. It writes chiffre4b and sets
            ' trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle13_4.Top - 53 = ctrl3.Top And triangle13_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle13_4.Top = triangle13_1.Top
                                            triangle13_4.Left = triangle13_1.Left
                                            triangle13_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated because attempt 1's check saw the piece at its dropped
            ' position. Only this check sees the position produced by attempt 2's snap.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle13_4.Top = ctrl4.Top And triangle13_4.Left = ctrl4.Left And ctrl4.Name <> "triangle13_4" Then
                                    triangle13_4.Enabled = True
                                    triangle13_4.Top = triangle13_1.Top
                                    triangle13_4.Left = triangle13_1.Left
                                    triangle13_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form for attempt 2 pairs chiffre2g with chiffre1d, chiffre3d with chiffre1g, and
            ' chiffre4b with chiffre1h, row by row.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger-first ordering for subtraction. Ties go to the Else branch.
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
                    ' Produces 1 or 2, as in attempt 1, to pick the operand order for
                    ' multiplication.
                    mul = Int(2 * Rnd() + 1)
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

                ' Row two appears only when the left-hand neighbour's d side matched.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Row three appears only when the upper neighbour's b side matched.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Same "/" placeholders and disabled result boxes as attempt 1, driven by trd2 and
                ' trh2.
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

                ' The prefix rule matches attempt 1, using this attempt's flags.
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

        ' Attempt 3 runs only when neither earlier attempt anchored. The piece snaps 53 pixels
        ' below a placed triangle, touching that triangle's b side with its own h side
        ' (chiffre1h).
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2


                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle13_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Subtracting 53 centres the ±10 box on the spot below the
                                ' candidate. With the candidate at (100, 200) the target is (153,
                                ' 200), and a drop at (160, 195) gives offsets of 7 and -5, so it
                                ' snaps.
                                If triangle13_4.Top - ctrl.Top - 53 <= 10 And
                                triangle13_4.Top - ctrl.Top - 53 >= -10 And
                                triangle13_4.Left - ctrl.Left <= 10 And
                                triangle13_4.Left - ctrl.Left >= -10 Then
                                    ' A b side accepts codes 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle13_4.Top = ctrl.Top + 53
                                        triangle13_4.Left = ctrl.Left
                                        triangle13_4.Enabled = False

                                        trg3 = 1

                                    Else
                                        triangle13_4.Top = triangle13_1.Top
                                        triangle13_4.Left = triangle13_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' The second side is the d side of a triangle exactly 30 pixels to the left, paired
            ' with chiffre1g. It sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle13_4.Left - 30 = ctrl2.Left And triangle13_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle13_4.Top = triangle13_1.Top
                                            triangle13_4.Left = triangle13_1.Left
                                            triangle13_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The third side is the g side of a triangle exactly 30 pixels to the right, paired
            ' with chiffre1d. No upper neighbour is checked because the anchor sits above.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle13_4.Left + 30 = ctrl3.Left And triangle13_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle13_4.Top = triangle13_1.Top
                                            triangle13_4.Left = triangle13_1.Left
                                            triangle13_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check runs again after attempt 3's snap, for the same reason as after
            ' attempt 2.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle13_4.Top = ctrl4.Top And triangle13_4.Left = ctrl4.Left And ctrl4.Name <> "triangle13_4" Then
                                    triangle13_4.Enabled = True
                                    triangle13_4.Top = triangle13_1.Top
                                    triangle13_4.Left = triangle13_1.Left
                                    triangle13_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In the form for attempt 3, row three holds the right-hand neighbour (chiffre4g
            ' against chiffre1d) rather than an upper neighbour.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    ' Row one pairs the anchor's b number with the piece's h number.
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
                    ' Produces 1 or 2 to pick the operand order for multiplication.
                    mul = Int(2 * Rnd() + 1)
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

                ' Row two appears only when the left-hand neighbour's d side matched.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Row three appears only when the right-hand neighbour's g side matched.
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
                        mul = Int(2 * Rnd() + 1)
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

                ' Same "/" placeholders and disabled result boxes as the other attempts, driven by
                ' trd3 and trh3.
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

                ' The prefix rule matches the other attempts, using this attempt's flags.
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

        ' Reached when no candidate was inside a capture box, or when the height test failed for
        ' every candidate. The piece goes home, but its Enabled state is not changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle13_4.Top = triangle13_1.Top
            triangle13_4.Left = triangle13_1.Left
        End If

        ' Reached only if no Exit Sub fired, so rejected drops never count. compteurtriangle goes
        ' up by one per accepted drop, and the compteur label shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
