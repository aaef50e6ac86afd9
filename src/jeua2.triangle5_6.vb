' Handles the drop of the draggable triangle piece triangle5_6 on Panel1 and decides whether it
' joins pieces already placed there. Three placement attempts run in order: to the right of a
' placed piece, to its left, then below it. Each later attempt runs only if the earlier ones found
' no anchor. A placement is accepted only when the colour code of every touching side allows it
' and no placed even-index piece already sits on the spot. An accepted placement opens a
' calculseul form with one arithmetic row per touching side and increments the shared piece
' counter; otherwise the piece goes back to the position of triangle5_1.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Right button swaps the piece for triangle5_1 and stops. Any other button runs the placement
    ''' logic, which communicates with couleur_triangle and chiffrage only through shared form
    ''' fields: couleur1/couleur in, chiffre out and chiffred/chiffreg/chiffreb back. Every reject
    ''' path moves the piece back to triangle5_1's position and leaves with Exit Sub, so no form is
    ''' shown and the counter is not touched.
    ''' </summary>
    Private Sub triangle5_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle5_6.MouseUpEvent
        ' A new calculseul form is created only when one of the three anchor flags ends up as 1,
        ' so each accepted drop gets its own form.
        Dim calcul As calculseul

        ' Button 2 toggles the piece: triangle5_6 is hidden and triangle5_1 is shown on top in its
        ' place, with no snapping or counting.
        If e.button = 2 Then
            triangle5_6.Visible = False
            triangle5_1.Visible = True
            triangle5_1.BringToFront()
            Exit Sub
        End If

        ' Button 1 ends the drag by clearing the shared _mouseDown flag; the placement checks
        ' below still run for any non-right button.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' Per-drop flags, one triple per attempt: trgN marks the anchor found in attempt N, trdN
        ' and trhN mark the second and third touching neighbours. They must start at 0 because the
        ' later branches and the "/" placeholders test them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Digits printed on this piece's sides: 8 on the left (g), 7 on the right (d) and 6 on the
        ' side (h) that meets a neighbour's bottom (b) edge. They are always paired with the
        ' neighbour's digit on the matching side.
        chiffre1g = 8
        chiffre1d = 7
        chiffre1h = 6

        'Les 4 chiffres se chevalent
        For a = 1 To 61
            ' Step 2 visits only indices 1, 3 and 5, so anchors are odd-numbered pieces
            ' "triangle1_1" to "triangle61_5"; even-numbered pieces, including this one, are only
            ' checked for overlap later.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' The name is rebuilt as text and compared against every control in Panel1, so a
                ' name with no matching control is simply skipped.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed. The Top test only accepts
                        ' drops whose top is more than one triangle height above socle1, so a
                        ' piece dropped lower never snaps.
                        If ctrl.Enabled = False And triangle5_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the 8-letter "triangle" prefix. For
                            ' example, "triangle12_3" gives "12_3" and couleur1 becomes
                            ' "coul12_3d", naming the anchor's right side. Length 12 is longer
                            ' than any remainder, so the whole suffix is kept.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The test on couleur that follows reads the value left by this call
                            ' for the side named in couleur1.
                            couleur_triangle()
                            ' Snap window of ±10 pixels around the spot 30 pixels right of the
                            ' anchor, bounds inclusive. For example, anchor Left 100, Top 200 and
                            ' drop Left 135, Top 195 give 135-130=5 and 195-200=-5, both inside,
                            ' so the piece snaps to Left 130, Top 200.
                            If triangle5_6.Top - ctrl.Top <= 10 And triangle5_6.Top - ctrl.Top >= -10 And triangle5_6.Left - (ctrl.Left + 30) <= 10 And triangle5_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour code 2 or 4 accepts a join on the anchor's right side. By
                                ' the tests in this method, 1 fits a left side, 3 a bottom side
                                ' and 4 fits any side.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage is handed the side name through chiffre, and its
                                    ' right-side result is read back from chiffred into chiffre2d
                                    ' for the first calculation row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact anchor offset matters, because the
                                    ' neighbour and overlap scans below compare positions with
                                    ' strict equality, not with the ±10 window.
                                    triangle5_6.Top = ctrl.Top
                                    triangle5_6.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, so other drops treat it
                                    ' as an anchor. This is also why the overlap scan must exclude
                                    ' triangle5_6 by name.
                                    triangle5_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Wrong colour inside the snap window: the piece returns to
                                    ' triangle5_1's position and the drop ends with no form and no
                                    ' count.
                                    triangle5_6.Top = triangle5_1.Top
                                    triangle5_6.Left = triangle5_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'Pose le triangle à droite
        If trg1 = 1 Then
            ' After snapping right of an anchor, look for a second placed odd piece exactly 30
            ' pixels further right, whose left side now touches this piece.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's left side (suffix "g") is the one touching this
                                ' piece's right side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works only because triangle5_6 was just snapped
                                ' to grid coordinates. For example, this piece at Left 130 matches
                                ' a neighbour at Left 160 with the same Top.
                                If triangle5_6.Left + 30 = ctrl2.Left And triangle5_6.Top = ctrl2.Top Then
                                    ' Code 1 or 4 allows a join on the neighbour's left side; its
                                    ' digit goes to chiffre3g, to be paired with chiffre1d (7).
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatching second neighbour undoes the whole drop:
                                        ' the piece goes back and is re-enabled so it can be
                                        ' dragged again. trg1 stays 1, but Exit Sub skips the form
                                        ' and the counter.
                                        triangle5_6.Top = triangle5_1.Top
                                        triangle5_6.Left = triangle5_1.Left
                                        triangle5_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'Pose le triangle bas

        If trg1 = 1 Then
            ' Third contact: a placed odd piece directly above, whose bottom edge meets this
            ' piece's h side.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' Suffix "b" names the neighbour's bottom side for
                                ' couleur_triangle.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' The neighbour must be exactly 53 pixels higher at the same Left.
                                ' For example, this piece at Top 253 matches a neighbour at Top
                                ' 200.
                                If triangle5_6.Top - 53 = ctrl3.Top And triangle5_6.Left = ctrl3.Left Then
                                    ' Code 3 or 4 allows a join on a bottom side; the digit is
                                    ' stored in chiffre4b, to be paired with chiffre1h (6).
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle5_6.Top = triangle5_1.Top
                                        triangle5_6.Left = triangle5_1.Left
                                        triangle5_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap guard: the drop is refused if a placed even-numbered piece (indices 2, 4, 6)
        ' occupies exactly the same Top and Left. This runs even when no anchor was found in the
        ' first attempt.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name exclusion is needed because triangle5_6 itself is
                            ' even-numbered and was just disabled at this very position, so it
                            ' would otherwise match itself and undo every placement.
                            If triangle5_6.Top = ctrl4.Top And triangle5_6.Left = ctrl4.Left And ctrl4.Name <> "triangle5_6" Then
                                triangle5_6.Enabled = True
                                triangle5_6.Top = triangle5_1.Top
                                triangle5_6.Left = triangle5_1.Left
                                triangle5_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Right-side placement accepted: open a calculation form. Row 1 always pairs the anchor's
        ' right digit with this piece's left digit; rows 2 and 3 are filled only if those
        ' neighbours were found.
        If trg1 = 1 Then
            calcul = New calculseul
            calcul.Show()
            ' operation is shared state set elsewhere: 1 addition, 2 subtraction, 3
            ' multiplication, 4 division (":"). Any other value leaves row 1's operands and sign
            ' untouched.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the operand that compares greater is written first. For
                ' example, chiffre2d 5 against chiffre1g 8 fails the test, so the row reads 8 - 5.
                ' Equal values take the Else order.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer before Rnd, so operand order can differ
                ' between drops.
                Randomize()
                ' Rnd is in [0,1), so 2*Rnd()+1 is in [1,3) and Int gives 1 or 2 with about equal
                ' odds. For example, Rnd 0.7 gives Int(2.4) = 2, which puts this piece's digit
                ' first.
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, so the bigger operand
                ' is the dividend.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row 2 appears only if the neighbour to the right was matched; it pairs that
            ' neighbour's left digit with this piece's right digit (7).
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ":"
                End If
            End If
            ' Row 3 appears only if the neighbour above was matched; it pairs that neighbour's
            ' bottom digit with this piece's h digit (6).
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If
            ' Rows without a neighbour show "/" in both operands and in the result field, which is
            ' disabled so it cannot be filled in.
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
            ' With only row 1 present, the total field is also set to "/" and disabled. With at
            ' least one extra row, it stays open.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the operand labels of each row that is present get the
            ' shared nombrechiffre followed by " x"; the m labels of absent rows are left alone.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        'Pose à gauche
        If trg1 = 0 Then
            ' Second attempt, reached only when no right-side anchor was found: this piece is
            ' placed to the left of a placed odd piece, using the same height limit as the first
            ' attempt.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle5_6.Top < socle1.Top - triangle1_1.Height Then
                                ' This time the anchor's left side ("g") is the one touching this
                                ' piece's right side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Snap window of ±10 pixels around 30 pixels left of the anchor.
                                ' For example, anchor Left 100 and drop Left 62 give 62-70 = -8,
                                ' inside the window, so the piece snaps to Left 70.
                                If triangle5_6.Top - ctrl.Top <= 10 And triangle5_6.Top - ctrl.Top >= -10 And triangle5_6.Left - (ctrl.Left - 30) <= 10 And triangle5_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Code 1 or 4 is required on the anchor's left side; its digit
                                    ' goes to chiffre2g, to be paired with chiffre1d (7) in row 1.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle5_6.Top = ctrl.Top
                                        triangle5_6.Left = ctrl.Left - 30
                                        triangle5_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is a shared flag set only here, after a left
                                        ' placement; it is not read in this method.
                                        gauche = 1
                                    Else
                                        triangle5_6.Top = triangle5_1.Top
                                        triangle5_6.Left = triangle5_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'Pose un triangle a droite
            If trg2 = 1 Then
                ' With the anchor on the right, the second neighbour is looked for exactly 30
                ' pixels to the left, touching through its right side ("d").
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Exact match. For example, this piece snapped to Left 70
                                    ' looks for a neighbour at Left 40 with the same Top.
                                    If triangle5_6.Left - 30 = ctrl2.Left And triangle5_6.Top = ctrl2.Top Then
                                        ' Code 2 or 4 on the neighbour's right side; its digit
                                        ' goes to chiffre3d, to be paired with chiffre1g (8).
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle5_6.Top = triangle5_1.Top
                                            triangle5_6.Left = triangle5_1.Left
                                            triangle5_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Neighbour above, checked exactly as in the first attempt: 53 pixels higher, same
            ' Left, bottom side with code 3 or 4. It shares chiffre4b with that attempt.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' Exact match. For example, this piece at Top 253 matches a
                                    ' neighbour at Top 200 with the same Left.
                                    If triangle5_6.Top - 53 = ctrl3.Top And triangle5_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle5_6.Top = triangle5_1.Top
                                            triangle5_6.Left = triangle5_1.Left
                                            triangle5_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Same overlap guard as before. It runs again because this attempt may have moved the
            ' piece onto a new spot.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle5_6.Top = ctrl4.Top And triangle5_6.Left = ctrl4.Left And ctrl4.Name <> "triangle5_6" Then
                                    triangle5_6.Enabled = True
                                    triangle5_6.Top = triangle5_1.Top
                                    triangle5_6.Left = triangle5_1.Left
                                    triangle5_6.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Left placement accepted: the rows mirror the first form, but row 1 pairs the
            ' anchor's left digit (chiffre2g) with this piece's right digit (7).
            If trg2 = 1 Then
                calcul = New calculseul
                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                Else
                    ' These nested Else/If blocks apply the same rules as the ElseIf chain of the
                    ' first form: larger first for - and :, random order for x.
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            calcul.chiffre1.Text = chiffre2g
                            calcul.chiffre2.Text = chiffre1d
                        Else
                            calcul.chiffre1.Text = chiffre1d
                            calcul.chiffre2.Text = chiffre2g
                        End If
                        calcul.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)

                            If mul = 1 Then
                                calcul.chiffre1.Text = chiffre2g
                                calcul.chiffre2.Text = chiffre1d
                            Else
                                calcul.chiffre1.Text = chiffre1d
                                calcul.chiffre2.Text = chiffre2g
                            End If
                            calcul.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calcul.chiffre1.Text = chiffre2g
                                    calcul.chiffre2.Text = chiffre1d
                                Else
                                    calcul.chiffre1.Text = chiffre1d
                                    calcul.chiffre2.Text = chiffre2g
                                End If
                                calcul.signe1.Text = ":"
                            End If
                        End If
                    End If

                End If
                ' Row 2 pairs the left-hand neighbour's right digit (chiffre3d) with this piece's
                ' left digit (8).
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul.chiffre3.Text = chiffre3d
                                calcul.chiffre4.Text = chiffre1g
                            Else
                                calcul.chiffre3.Text = chiffre1g
                                calcul.chiffre4.Text = chiffre3d
                            End If
                            calcul.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)

                                If mul = 1 Then
                                    calcul.chiffre3.Text = chiffre3d
                                    calcul.chiffre4.Text = chiffre1g
                                Else
                                    calcul.chiffre3.Text = chiffre1g
                                    calcul.chiffre4.Text = chiffre3d
                                End If
                                calcul.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calcul.chiffre3.Text = chiffre3d
                                        calcul.chiffre4.Text = chiffre1g
                                    Else
                                        calcul.chiffre3.Text = chiffre1g
                                        calcul.chiffre4.Text = chiffre3d
                                    End If
                                    calcul.signe2.Text = ":"
                                End If
                            End If
                        End If

                    End If

                End If
                ' Row 3 is the neighbour above, paired with the h digit (6), as in the first form.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                        calcul.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                calcul.chiffre5.Text = chiffre4b
                                calcul.chiffre6.Text = chiffre1h
                            Else
                                calcul.chiffre5.Text = chiffre1h
                                calcul.chiffre6.Text = chiffre4b
                            End If
                            calcul.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)

                                If mul = 1 Then
                                    calcul.chiffre5.Text = chiffre4b
                                    calcul.chiffre6.Text = chiffre1h
                                Else
                                    calcul.chiffre5.Text = chiffre1h
                                    calcul.chiffre6.Text = chiffre4b
                                End If
                                calcul.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4b > chiffre1h Then
                                        calcul.chiffre5.Text = chiffre4b
                                        calcul.chiffre6.Text = chiffre1h
                                    Else
                                        calcul.chiffre5.Text = chiffre1h
                                        calcul.chiffre6.Text = chiffre4b
                                    End If
                                    calcul.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If

                ' Missing neighbours are turned into disabled "/" rows, and a disabled "/" total
                ' when both are missing, using this attempt's flags.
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
                ' The multiplier labels follow the same rule as before, keyed on trd2 and trh2.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        'Pose en bas
        If trg1 = 0 And trg2 = 0 Then
            ' Third attempt, reached only when neither side placement found an anchor: this piece
            ' is placed directly below a placed odd piece, so the anchor's bottom ("b") meets this
            ' piece's h side.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle5_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target is 53 pixels below the anchor at the same Left, with
                                ' ±10 tolerance on both axes. For example, anchor Top 200 and drop
                                ' Top 258 give 258-200-53 = 5, inside, so the piece snaps to Top
                                ' 253.
                                If triangle5_6.Top - ctrl.Top - 53 <= 10 And triangle5_6.Top - ctrl.Top - 53 >= -10 And triangle5_6.Left - ctrl.Left <= 10 And triangle5_6.Left - ctrl.Left >= -10 Then
                                    ' Code 3 or 4 on the anchor's bottom; its digit goes to
                                    ' chiffre2b, to be paired with chiffre1h (6).
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle5_6.Top = ctrl.Top + 53
                                        triangle5_6.Left = ctrl.Left
                                        triangle5_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle5_6.Top = triangle5_1.Top
                                        triangle5_6.Left = triangle5_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then
                ' Neighbour exactly 30 pixels to the left, touching through its right side; its
                ' digit goes to chiffre3d with row 2 flag trd3.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Exact match. For example, this piece at Left 100 looks for a
                                    ' neighbour at Left 70 with the same Top.
                                    If triangle5_6.Left - 30 = ctrl2.Left And triangle5_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle5_6.Top = triangle5_1.Top
                                            triangle5_6.Left = triangle5_1.Left
                                            triangle5_6.Enabled = True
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
                ' In this attempt, the third row comes from the neighbour 30 pixels to the right
                ' (its left side "g"), not from a piece above, so its digit is stored in
                ' chiffre4g.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Exact match. For example, this piece at Left 100 matches a
                                    ' neighbour at Left 130 with the same Top; code 1 or 4 is
                                    ' required.
                                    If triangle5_6.Left + 30 = ctrl3.Left And triangle5_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle5_6.Top = triangle5_1.Top
                                            triangle5_6.Left = triangle5_1.Left
                                            triangle5_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap guard repeated for the spot chosen by the below placement.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then
                                If triangle5_6.Top = ctrl4.Top And triangle5_6.Left = ctrl4.Left And ctrl4.Name <> "triangle5_6" Then
                                    triangle5_6.Enabled = True
                                    triangle5_6.Top = triangle5_1.Top
                                    triangle5_6.Left = triangle5_1.Left
                                    triangle5_6.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next


            ' Below placement accepted: row 1 pairs the anchor's bottom digit (chiffre2b) with
            ' this piece's h digit (6).
            If trg3 = 1 Then
                calcul = New calculseul
                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            calcul.chiffre1.Text = chiffre2b
                            calcul.chiffre2.Text = chiffre1h
                        Else
                            calcul.chiffre1.Text = chiffre1h
                            calcul.chiffre2.Text = chiffre2b
                        End If
                        calcul.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)

                            If mul = 1 Then
                                calcul.chiffre1.Text = chiffre2b
                                calcul.chiffre2.Text = chiffre1h
                            Else
                                calcul.chiffre1.Text = chiffre1h
                                calcul.chiffre2.Text = chiffre2b
                            End If
                            calcul.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    calcul.chiffre1.Text = chiffre2b
                                    calcul.chiffre2.Text = chiffre1h
                                Else
                                    calcul.chiffre1.Text = chiffre1h
                                    calcul.chiffre2.Text = chiffre2b
                                End If
                                calcul.signe1.Text = ":"
                            End If
                        End If
                    End If

                End If
                ' Row 2 pairs the left neighbour's right digit (chiffre3d) with this piece's left
                ' digit (8).
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul.chiffre3.Text = chiffre3d
                                calcul.chiffre4.Text = chiffre1g
                            Else
                                calcul.chiffre3.Text = chiffre1g
                                calcul.chiffre4.Text = chiffre3d
                            End If
                            calcul.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)

                                If mul = 1 Then
                                    calcul.chiffre3.Text = chiffre3d
                                    calcul.chiffre4.Text = chiffre1g
                                Else
                                    calcul.chiffre3.Text = chiffre1g
                                    calcul.chiffre4.Text = chiffre3d
                                End If
                                calcul.signe2.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre3d > chiffre1g Then
                                        calcul.chiffre3.Text = chiffre3d
                                        calcul.chiffre4.Text = chiffre1g
                                    Else
                                        calcul.chiffre3.Text = chiffre1g
                                        calcul.chiffre4.Text = chiffre3d
                                    End If
                                    calcul.signe2.Text = ":"
                                End If
                            End If
                        End If

                    End If

                End If
                ' Row 3 pairs the right neighbour's left digit (chiffre4g) with this piece's right
                ' digit (7).
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                calcul.chiffre5.Text = chiffre4g
                                calcul.chiffre6.Text = chiffre1d
                            Else
                                calcul.chiffre5.Text = chiffre1d
                                calcul.chiffre6.Text = chiffre4g
                            End If
                            calcul.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)

                                If mul = 1 Then
                                    calcul.chiffre5.Text = chiffre4g
                                    calcul.chiffre6.Text = chiffre1d
                                Else
                                    calcul.chiffre5.Text = chiffre1d
                                    calcul.chiffre6.Text = chiffre4g
                                End If
                                calcul.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4g > chiffre1d Then
                                        calcul.chiffre5.Text = chiffre4g
                                        calcul.chiffre6.Text = chiffre1d
                                    Else
                                        calcul.chiffre5.Text = chiffre1d
                                        calcul.chiffre6.Text = chiffre4g
                                    End If
                                    calcul.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Absent rows are shown as disabled "/" fields, and the total too when both are
                ' absent, keyed on this attempt's flags.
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
                ' Multiplier labels for this attempt, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' No anchor in any attempt, whether from distance, height or no placed pieces: the piece
        ' returns to triangle5_1's position. No Exit Sub happened on this path, so the counter
        ' below is skipped too.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle5_6.Top = triangle5_1.Top
            triangle5_6.Left = triangle5_1.Left
        End If
        ' Any accepted placement that reached this point adds one to the shared piece counter and
        ' shows it in the compteur control.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
