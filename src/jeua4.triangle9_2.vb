' Handles the release of the dragged triangle9_2 piece on Panel1 by snapping it beside an already
' placed piece whose touching edge has a compatible colour code, then opening a calculseul
' exercise form. Three placements are tried in order (right of an anchor, left of one, then below
' one), and each later one runs only if no earlier one found an anchor. Colour codes come from
' couleur_triangle after couleur1 is set, and edge numbers come from chiffrage after chiffre is
' set. A colour mismatch or an overlap sends the piece back to triangle9_1's position.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' The flow for a left drop: reset the nine flags, search for an anchor, check the two other
    ''' sides, test for overlap, fill the exercise form, and finally either return the piece home or
    ''' bump the counter. Each Exit Sub on a rejection skips the form and the counter entirely.
    ''' </summary>
    Private Sub triangle9_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle9_2.MouseUpEvent
        ' The right button hides this piece and shows triangle9_3 on top in its place. The drop
        ' checks below do not run for triangle9_2.
        If e.button = 2 Then
            triangle9_2.Visible = False
            triangle9_3.Visible = True
            triangle9_3.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. Any other button besides 2 still runs the drop checks
        ' below with _mouseDown left as it was.
        If e.button = 1 Then _mouseDown = False
        ' trgN records that placement N found an anchor, and trdN and trhN record its two extra
        ' neighbours. All nine are cleared on every release so that a previous drop cannot leak
        ' into this one's form.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own edge numbers: 5 on the g side, 9 on the d side and 4 on the h
        ' side. Each is paired with the number read from whichever neighbour edge touches it.
        chiffre1g = 5
        chiffre1d = 9
        chiffre1h = 4
        ' Candidate anchors are the odd-suffixed pieces triangle1_1, triangle1_3, triangle1_5 up
        ' to triangle61_5, which is 183 names. For each name, every control in Panel1 is scanned.
        ' The scan does not stop at the first match.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed, because this handler
                        ' disables triangle9_2 itself when it snaps. Drops whose Top is not above
                        ' socle1 by at least one piece height never find an anchor.
                        If ctrl.Enabled = False And triangle9_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest. For example, "triangle12_3" gives "12_3", so couleur1
                            ' becomes "coul12_3d", naming the anchor's d side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This accepts drops within 10 px of the spot 30 px right of the
                            ' anchor. With the anchor at Top 100, Left 200 and the piece at Top
                            ' 106, Left 235, the offsets are 6 and 5, so the piece matches and
                            ' snaps to 100, 230.
                            If triangle9_2.Top - ctrl.Top <= 10 And triangle9_2.Top - ctrl.Top >= -10 And triangle9_2.Left - (ctrl.Left + 30) <= 10 And triangle9_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' A d edge accepts colour codes 1 or 4. Any other code rejects the
                                ' whole drop at once, and the later placements are not tried.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from the name in chiffre and is read back
                                    ' through chiffred. The value is kept in chiffre2d because the
                                    ' shared chiffred is overwritten by later calls.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates is what lets the neighbour
                                    ' checks below compare positions with plain equality instead
                                    ' of a tolerance.
                                    triangle9_2.Top = ctrl.Top
                                    triangle9_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, using the same Enabled
                                    ' = False test this handler applies to other pieces.
                                    triangle9_2.Enabled = False
                                    trg1 = 1

                                Else
                                    ' The piece is returned to triangle9_1's location. Enabled is
                                    ' not touched here, since no snap happened before this branch
                                    ' in the usual case.
                                    triangle9_2.Top = triangle9_1.Top
                                    triangle9_2.Left = triangle9_1.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next
            Next
        Next
        ' With the piece snapped, the code looks for a placed odd piece exactly 30 px to its
        ' right, whose g edge would touch this piece's d edge.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The suffix is built the same way as in the anchor scan, but with
                                ' "g" to read that neighbour's left edge.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality works only because the Top and Left set during
                                ' the snap above match the grid of placed pieces.
                                If triangle9_2.Left + 30 = ctrl2.Left And triangle9_2.Top = ctrl2.Top Then
                                    ' A g edge accepts colour codes 3 or 4. A mismatch rejects the
                                    ' drop even though the anchor side already matched.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        triangle9_2.Top = triangle9_1.Top
                                        triangle9_2.Left = triangle9_1.Left
                                        ' This re-enables the piece because the anchor step
                                        ' disabled it. Otherwise the piece would stay marked as
                                        ' placed while back at its start position.
                                        triangle9_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Next, the code checks for a placed odd piece exactly 53 px above, whose b edge would
        ' touch this piece.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' The 53 px vertical step mirrors the +53 used when snapping below
                                ' an anchor in the third placement.
                                If triangle9_2.Top - 53 = ctrl3.Top And triangle9_2.Left = ctrl3.Left Then
                                    ' A b edge accepts colour codes 2 or 4. Code 4 is accepted on
                                    ' every side throughout this handler.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle9_2.Top = triangle9_1.Top
                                        triangle9_2.Left = triangle9_1.Left
                                        triangle9_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This checks for overlap with even-suffixed pieces (_2, _4, _6). It runs even when no
        ' anchor was found, though an unsnapped piece then needs an exact coordinate match to
        ' trigger it.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The loop builds "triangle9_2" itself when h is 9 and i is 2. That
                            ' control is disabled and sits at its own position after a snap, so
                            ' the name test keeps it from rejecting itself.
                            If triangle9_2.Top = ctrl4.Top And triangle9_2.Left = ctrl4.Left And ctrl4.Name <> "triangle9_2" Then
                                triangle9_2.Enabled = True
                                triangle9_2.Top = triangle9_1.Top
                                triangle9_2.Left = triangle9_1.Left
                                triangle9_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The form is built only for a successful right-of-anchor placement. Row 1 pairs the
        ' anchor's d number with this piece's g number.
        If trg1 = 1 Then
            ' Each drop creates and shows a new non-modal calculseul. The text fields are filled
            ' after Show, so the form appears first and is then populated.
            Dim calcul As New calculseul
            calcul.Show()
            ' The operation codes are 1 for "+", 2 for "-", 3 for "x" and 4 for ":". Any other
            ' value leaves row 1's operands and sign untouched.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger operand goes first. With chiffre2d at 7 and chiffre1g
                ' at 5, chiffre1 shows 7 and chiffre2 shows 5. When the two are equal, the Else
                ' branch puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with equal
                ' chance. This swaps the multiplication operands at random. Randomize reseeds each
                ' time.
                Randomize()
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
                ' Division uses the same larger-first rule as subtraction, so the dividend is
                ' never the smaller of the two numbers.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If
                calcul.signe1.Text = ":"
            End If
            ' Row 2 exists only if the right-hand neighbour matched. It pairs that neighbour's g
            ' number with this piece's d number.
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
            ' Row 3 exists only if the neighbour above matched. It pairs that neighbour's b number
            ' with this piece's h number.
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
            ' Unused rows are filled with "/" and their result field is disabled, so only matched
            ' edges can be answered.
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
            ' The total is disabled only when both extra rows are unused, which leaves row 1 as
            ' the only exercise.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label in a used row is prefixed with
            ' nombrechiffre followed by " x". Rows 2 and 3 get the prefix only if their neighbour
            ' matched.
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
        ' The second placement runs only when no right-of-anchor snap happened. It tries to place
        ' the piece 30 px left of an anchor, so the anchor's g edge touches this piece's d edge.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle9_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' As an example, with the anchor at Left 200, a piece at Left 165
                                ' gives 165 - 170 = -5, which is within tolerance. The piece then
                                ' snaps to Left 170.
                                If triangle9_2.Top - ctrl.Top <= 10 And triangle9_2.Top - ctrl.Top >= -10 And triangle9_2.Left - (ctrl.Left - 30) <= 10 And triangle9_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The anchor's g edge accepts codes 3 or 4. As in the first
                                    ' placement, a mismatch exits at once and the third placement
                                    ' is never tried.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle9_2.Top = ctrl.Top
                                        triangle9_2.Left = ctrl.Left - 30
                                        triangle9_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this placement and is not reset at
                                        ' the start of the handler.
                                        gauche = 1
                                    Else
                                        triangle9_2.Top = triangle9_1.Top
                                        triangle9_2.Left = triangle9_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This looks for a placed piece a further 30 px to the left, whose d edge touches this
            ' piece's g edge.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle9_2.Left - 30 = ctrl2.Left And triangle9_2.Top = ctrl2.Top Then
                                        ' A d edge again accepts codes 1 or 4. On a mismatch, the
                                        ' piece is re-enabled and sent home.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle9_2.Top = triangle9_1.Top
                                            triangle9_2.Left = triangle9_1.Left
                                            triangle9_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The check above uses the same 53 px rule as the first placement and stores into the
            ' same shared chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle9_2.Top - 53 = ctrl3.Top And triangle9_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle9_2.Top = triangle9_1.Top
                                            triangle9_2.Left = triangle9_1.Left
                                            triangle9_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same even-suffix overlap test, repeated for the position chosen by the
            ' second placement.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle9_2.Top = ctrl4.Top And triangle9_2.Left = ctrl4.Left And ctrl4.Name <> "triangle9_2" Then
                                    triangle9_2.Enabled = True
                                    triangle9_2.Top = triangle9_1.Top
                                    triangle9_2.Left = triangle9_1.Left
                                    triangle9_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' For this placement, row 1 pairs the anchor's g number with this piece's d number,
            ' and row 2 pairs the left neighbour's d number with this piece's g number.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g

                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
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
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g

                    End If
                    calcul.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d

                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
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
                    ElseIf operation = 4 Then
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
                ' Row 3 again uses the neighbour above, paired with this piece's h number, exactly
                ' as in the first placement.
                If trh2 = 1 Then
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
                ' The multiplier labels follow the same rule as before, keyed to trd2 and trh2 for
                ' this placement.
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
        ' The third placement runs only when neither side placement found an anchor. It tries to
        ' place the piece directly 53 px below an anchor, touching the anchor's b edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle9_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' The target is 53 px below the anchor with the same Left. With
                                ' the anchor at Top 100, a piece at Top 160 gives 160 - 100 - 53 =
                                ' 7, which is within tolerance, and it snaps to Top 153.
                                If triangle9_2.Top - ctrl.Top - 53 <= 10 And triangle9_2.Top - ctrl.Top - 53 >= -10 And triangle9_2.Left - ctrl.Left <= 10 And triangle9_2.Left - ctrl.Left >= -10 Then
                                    ' The anchor's b edge accepts codes 2 or 4. A mismatch exits
                                    ' without enabling or disabling anything.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle9_2.Top = ctrl.Top + 53
                                        triangle9_2.Left = ctrl.Left

                                        triangle9_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle9_2.Top = triangle9_1.Top
                                        triangle9_2.Left = triangle9_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Once below an anchor, the piece checks for a placed piece 30 px to its left, whose d
            ' edge touches it.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle9_2.Left - 30 = ctrl2.Left And triangle9_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle9_2.Top = triangle9_1.Top
                                            triangle9_2.Left = triangle9_1.Left
                                            triangle9_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' It then checks for a placed piece 30 px to its right, whose g edge touches it. In
            ' this placement, that neighbour rather than one above fills row 3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    ' Exact comparison again relies on the snap to ctrl.Top + 53
                                    ' and ctrl.Left made above.
                                    If triangle9_2.Left + 30 = ctrl3.Left And triangle9_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle9_2.Top = triangle9_1.Top
                                            triangle9_2.Left = triangle9_1.Left
                                            triangle9_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the overlap test for the below-anchor position. A match sends the piece home
            ' before any form is created.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle9_2.Top = ctrl4.Top And triangle9_2.Left = ctrl4.Left And ctrl4.Name <> "triangle9_2" Then
                                    triangle9_2.Enabled = True
                                    triangle9_2.Top = triangle9_1.Top
                                    triangle9_2.Left = triangle9_1.Left
                                    triangle9_2.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' For this placement, row 1 pairs the anchor's b number with this piece's h number,
            ' row 2 pairs the left neighbour with this piece's g number, and row 3 pairs the right
            ' neighbour with this piece's d number.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b

                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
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
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b

                    End If
                    calcul.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d

                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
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
                    ElseIf operation = 4 Then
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
                ' Row 3 is driven by trh3, which here means the right-hand neighbour, with
                ' chiffre4g set from its g edge.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g

                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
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
                    ElseIf operation = 4 Then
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
                ' These are the same placeholder and disable rules as the other placements, keyed
                ' to trd3 and trh3.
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
        ' Reaching this point with no anchor flag set means the drop touched nothing usable, so
        ' the piece returns to triangle9_1's position. Rejections have already exited earlier.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle9_2.Top = triangle9_1.Top
            triangle9_2.Left = triangle9_1.Left
        End If
        ' The placements are gated so that at most one trg flag can be 1. The counter therefore
        ' rises by exactly one per accepted drop and is mirrored into the compteur label.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
