' Handles the release of the draggable piece triangle42_4 on Panel1. A right release swaps it for
' triangle42_5. Any other release tries to snap the piece against already placed triangles in
' three layouts, in order: 30 px right of one, 30 px left of one, or 53 px below one. Each layout
' scans controls named triangleA_B, has couleur_triangle() rate the touching edge through the
' shared couleur1/couleur fields, and has chiffrage() turn the shared Chiffre field into a digit.
' A snapped piece is disabled, which is how every scan recognises placed pieces, and its
' neighbours to the side and above are then checked the same way. A snap opens a calculseul form
' with one operand pair and sign per matched edge, while a rejected edge sends the piece back to
' triangle42_1's position.
Imports AxTransPicture
Imports System.Math


Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' All of its working values are form-level fields shared with couleur_triangle() and
    ''' chiffrage(), so the order of assignment and call in each step matters. When an Exit Sub
    ''' leaves early, those fields keep whatever the scan had reached.
    ''' </summary>
    Private Sub triangle42_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle42_4.MouseUpEvent
        ' The right button swaps this piece for triangle42_5. The placement checks below do not run
        ' for triangle42_4 after a right release.
        If e.button = 2 Then
            triangle42_4.Visible = False
            triangle42_5.Visible = True
            ' Brings the swapped-in piece to the top of the z-order so it is drawn above any piece
            ' it overlaps.
            triangle42_5.BringToFront()
            Exit Sub
        End If
        ' Only a left release ends the drag. A middle release leaves _mouseDown unchanged but
        ' still goes through all the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Each calculator form is created only when its own layout snaps, and the layouts are
        ' tried only while the earlier ones failed, so at most one calculator opens per release.
        Dim calc As calculseul
        Dim calc2 As calculseul
        Dim calc3 As calculseul
        ' All nine flags are cleared on every release. trgN records that layout N snapped, and
        ' trdN and trhN record that its side and upper neighbours matched. The calculator rows and
        ' the final counter depend only on these values from this release.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed digits of triangle42_4. In every layout below, chiffre1g (7) is paired with the
        ' neighbour on the piece's left, chiffre1d (3) with the neighbour on its right, and
        ' chiffre1h (7) with the piece 53 px above.
        chiffre1g = 7
        chiffre1d = 3
        chiffre1h = 7
        ' Builds the names triangle1_1 to triangle61_5 with odd suffixes only and compares each
        ' with every control in Panel1. Names with no matching control are skipped without error.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.name = triangle Then
                        ' Only placed (disabled) pieces count, and only while the piece's top is
                        ' higher than socle1's top minus one triangle1_1 height. A release at or
                        ' below that line never snaps in this layout, and if the others also fail
                        ' the piece is sent home at the end.
                        If ctrl.enabled = False And triangle42_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-letter "triangle" prefix, so
                            ' triangle12_3 becomes coul12_3d. The trailing letter selects which
                            ' edge of the placed piece (d, g or b) is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" 'remplace sans toucher le a_b
                            ' couleur_triangle() runs before the distance test, so it is evaluated
                            ' for every placed piece, near or not. The test two lines down reads
                            ' its result from couleur.
                            couleur_triangle()
                            ' Snap window of ±10 px on both axes around the spot 30 px right of
                            ' the placed piece. For a placed piece at Left 200, Top 100, a release
                            ' at Left 236, Top 95 gives offsets 6 and -5 and matches. A release at
                            ' Left 241 gives 11 and does not match.
                            If triangle42_4.Top - ctrl.top <= 10 And triangle42_4.Top - ctrl.top >= -10 And triangle42_4.Left - (ctrl.left + 30) <= 10 And triangle42_4.Left - (ctrl.left + 30) >= -10 Then
                                ' Only couleur 2 or 4 accepts this edge. Any other value rejects
                                ' the drop outright instead of falling through to the other
                                ' layouts.
                                If couleur = 2 Or couleur = 4 Then
                                    Chiffre = "coul" & Mid(triangle, 9, 12) & "d" 'remplace sans toucher le a_b
                                    ' chiffrage() must run after Chiffre is set, because the digit
                                    ' is read back from chiffred right after it.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snaps to the exact offset because the neighbour tests that
                                    ' follow use exact equality, not a window. Disabling the piece
                                    ' marks it as placed for those tests.
                                    triangle42_4.Top = ctrl.top
                                    triangle42_4.Left = ctrl.left + 30
                                    triangle42_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejected edge sends the piece to triangle42_1's position.
                                    ' Exit Sub skips the remaining scans, the calculator and the
                                    ' counter, so a later placed piece cannot override the
                                    ' rejection.
                                    triangle42_4.Top = triangle42_1.Top
                                    triangle42_4.Left = triangle42_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The right-hand and upper neighbour checks run only after a snap, because they compare
        ' against the snapped coordinates. A missing neighbour just leaves trd1 or trh1 at 0. Only
        ' a neighbour that is present but has an unacceptable edge rejects the drop.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.name = triangle2 Then
                            If ctrl2.enabled = False Then
                                ' The right-hand neighbour is rated on its g edge, the side that
                                ' faces this piece.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" 'remplace sans toucher le a_b
                                couleur_triangle()
                                ' Matches a placed odd-suffix piece exactly 30 px to the right on
                                ' the same row. With the piece snapped at Left 230, the neighbour
                                ' must sit at Left 260.
                                If triangle42_4.Left + 30 = ctrl2.left And triangle42_4.Top = ctrl2.top Then
                                    ' Any couleur from 1 to 4 accepts. Anything else undoes the
                                    ' snap, and Enabled is restored here because the piece was
                                    ' disabled when it snapped.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        Chiffre = "coul" & Mid(triangle2, 9, 12) & "g" 'remplace sans toucher le a_b
                                        chiffrage()
                                        ' chiffre3g supplies the neighbour's operand for the
                                        ' calculator's second row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle42_4.Top = triangle42_1.Top
                                        triangle42_4.Left = triangle42_1.Left
                                        triangle42_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.name = triangle3 Then
                            If ctrl3.enabled = False Then
                                ' The upper neighbour is rated on its b edge.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b" 'remplace sans toucher le a_b
                                couleur_triangle()
                                ' Upper neighbour: a placed piece whose top is exactly 53 px
                                ' smaller, at the same left. A piece snapped at Top 153 matches a
                                ' placed piece at Top 100.
                                If triangle42_4.Top - 53 = ctrl3.top And triangle42_4.Left = ctrl3.left Then
                                    ' Only couleur 1 or 4 accepts a b edge, here and in every
                                    ' other b-edge test.
                                    If couleur = 1 Or couleur = 4 Then
                                        Chiffre = "coul" & Mid(triangle3, 9, 12) & "b" 'remplace sans toucher le a_b
                                        chiffrage()
                                        ' chiffre4b supplies the neighbour's operand for the third
                                        ' row.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle42_4.Top = triangle42_1.Top
                                        triangle42_4.Left = triangle42_1.Left
                                        triangle42_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check against even-suffix pieces (_2, _4, _6), which the odd-suffix scans never
        ' look at. A placed one at exactly the same Top and Left sends this piece home. The check
        ' runs whether or not layout 1 snapped.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.name = triangle4 Then
                        If ctrl4.enabled = False Then
                            ' triangle42_4 is itself even-suffixed and disabled once snapped, so
                            ' it is excluded by name to keep it from matching its own position.
                            If triangle42_4.Top = ctrl4.top And triangle42_4.Left = ctrl4.left And ctrl4.name <> "triangle42_4" Then
                                ' Re-enabling the piece makes a snapped, disabled piece movable
                                ' again before it is moved back to triangle42_1.
                                triangle42_4.Enabled = True
                                triangle42_4.Top = triangle42_1.Top
                                triangle42_4.Left = triangle42_1.Left
                                triangle42_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Calculator for layout 1. Each matched edge fills one row with the neighbour's digit and
        ' this piece's digit for that side.
        If trg1 = 1 Then
            calc = New calculseul
            ' Show() opens the form modelessly, so the handler goes on filling its fields after it
            ' appears.
            calc.Show()
            ' Every layout that opens a calculator also starts Timer2 and sets valide to "1".
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation selects the sign: 1 is +, 2 is -, 3 is x and 4 is :. Any other value
            ' leaves the row's operands and sign as the new form created them.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the operand that compares greater goes first. With chiffre2d 5
                ' and chiffre1g 7, the test 5 > 7 fails, so the row reads 7 - 5. On a tie,
                ' chiffre1g goes first.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd() lies in [0, 1), so Int(2 * Rnd()
                ' + 1) is 1 or 2, and the order of the factors is picked at random.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands exactly as subtraction does, so the quotient is
                ' never set up with the smaller value first.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"
            End If

            ' Row 2 pairs the right-hand neighbour's digit chiffre3g with chiffre1d, using the
            ' same sign and ordering rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row draws its own random order, so rows of the same calculator can be
                    ' ordered differently.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the upper neighbour's digit chiffre4b with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4b
                    calc.chiffre6.Text = chiffre1h
                    calc.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = ":"
                End If
            End If
            ' A row without a matched neighbour shows "/" in its operands and answer box, and the
            ' box is disabled so it cannot be edited.
            If trd1 = 0 Then
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False
            End If
            ' When only row 1 is filled, the total box is blanked and disabled too.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled operand gets the label nombrechiffre & " x".
            ' A nombrechiffre of 10 gives "10 x". Labels of unmatched rows are left as they were.
            If chiffremultiple = 1 Then
                calc.m1.Text = nombrechiffre & " x"
                calc.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calc.m3.Text = nombrechiffre & " x"
                    calc.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc.m5.Text = nombrechiffre & " x"
                    calc.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Layout 2 is tried only when layout 1 did not snap. Here the piece sits 30 px left of a
        ' placed piece and touches that piece's g edge.
        If trg1 = 0 Then
            'a part le deposant avoir si le calc se met ds le bon sens
            '-----------------------------------------------------
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.name = triangle Then
                            If ctrl.enabled = False And triangle42_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" 'remplace sans toucher le a_b
                                couleur_triangle()
                                ' Window of ±10 px around the spot 30 px left of the placed piece.
                                ' A placed piece at Left 200 accepts releases from Left 160 to
                                ' 180, with Top within 10 of its own.
                                If triangle42_4.Top - ctrl.top <= 10 And triangle42_4.Top - ctrl.top >= -10 And triangle42_4.Left - (ctrl.left - 30) <= 10 And triangle42_4.Left - (ctrl.left - 30) >= -10 Then
                                    ' Any couleur from 1 to 4 accepts the g edge, the same rule as
                                    ' layout 1's right-hand neighbour test.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        Chiffre = "coul" & Mid(triangle, 9, 12) & "g" 'remplace sans toucher le a_b
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle42_4.Top = ctrl.top
                                        ' The exact snap and the disabling serve the same purpose
                                        ' as in layout 1: the exact-equality neighbour tests and
                                        ' the scans that follow rely on them.
                                        triangle42_4.Left = ctrl.left - 30
                                        triangle42_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this layout, and nothing in
                                        ' this handler resets it.
                                        gauche = 1
                                    Else
                                        ' This rejection, like layout 1's first rejection, exits
                                        ' without re-enabling the piece.
                                        triangle42_4.Top = triangle42_1.Top
                                        triangle42_4.Left = triangle42_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The left neighbour of the snapped piece is checked only after a snap, because it
            ' needs the exact snapped coordinates.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'remplace sans toucher le a_b
                                    couleur_triangle()
                                    ' Left neighbour: a placed piece exactly 30 px further left on
                                    ' the same row, rated on its d edge with couleur 2 or 4. This
                                    ' mirrors layout 1's first test.
                                    If triangle42_4.Left - 30 = ctrl2.left And triangle42_4.Top = ctrl2.top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            Chiffre = "coul" & Mid(triangle2, 9, 12) & "d" 'remplace sans toucher le a_b
                                            chiffrage()
                                            ' chiffre3d supplies the operand for row 2 of calc2.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle42_4.Top = triangle42_1.Top
                                            triangle42_4.Left = triangle42_1.Left
                                            triangle42_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The upper-neighbour check is the same as layout 1's and also fills chiffre4b. A
            ' missing piece above is allowed.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b" 'remplace sans toucher le a_b
                                    couleur_triangle()
                                    If triangle42_4.Top - 53 = ctrl3.top And triangle42_4.Left = ctrl3.left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            Chiffre = "coul" & Mid(triangle3, 9, 12) & "b" 'remplace sans toucher le a_b
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle42_4.Top = triangle42_1.Top
                                            triangle42_4.Left = triangle42_1.Left
                                            triangle42_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated because layout 2 may have moved and disabled the piece
            ' since the first check.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.enabled = False Then
                                If triangle42_4.Top = ctrl4.top And triangle42_4.Left = ctrl4.left And ctrl4.name <> "triangle42_4" Then
                                    triangle42_4.Enabled = True
                                    triangle42_4.Top = triangle42_1.Top
                                    triangle42_4.Left = triangle42_1.Left
                                    triangle42_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Calculator for layout 2. Row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d
            ' with chiffre1g, and row 3 pairs chiffre4b with chiffre1h.
            If trg2 = 1 Then
                calc2 = New calculseul
                calc2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calc2.chiffre1.Text = chiffre2g
                    calc2.chiffre2.Text = chiffre1d
                    calc2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger operand first. On a tie, chiffre1d goes first.
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre3.Text = chiffre3d
                        calc2.chiffre4.Text = chiffre1g
                        calc2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' The left neighbour's digit is weighed against chiffre1g, this piece's
                        ' left-side digit.
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calc2.chiffre5.Text = chiffre4b
                        calc2.chiffre6.Text = chiffre1h
                        calc2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If
                        calc2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If
                        calc2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calc2.chiffre5.Text = chiffre4b
                            calc2.chiffre6.Text = chiffre1h
                        Else
                            calc2.chiffre5.Text = chiffre1h
                            calc2.chiffre6.Text = chiffre4b
                        End If
                        calc2.signe3.Text = ":"
                    End If
                End If
                ' Unmatched rows and the total are blanked and disabled the same way as in the
                ' first calculator.
                If trd2 = 0 Then
                    calc2.chiffre3.Text = "/"
                    calc2.chiffre4.Text = "/"
                    calc2.resultat2.Text = "/"
                    calc2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc2.chiffre5.Text = "/"
                    calc2.chiffre6.Text = "/"
                    calc2.resultat3.Text = "/"
                    calc2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc2.total.Text = "/"
                    calc2.total.Enabled = False
                End If
                ' Operand labels follow the same rule as in the first calculator, using trd2 and
                ' trh2.
                If chiffremultiple = 1 Then
                    calc2.m1.Text = nombrechiffre & " x"
                    calc2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc2.m3.Text = nombrechiffre & " x"
                        calc2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc2.m5.Text = nombrechiffre & " x"
                        calc2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Layout 3 is tried only when neither earlier layout snapped. Here the piece sits 53 px
        ' below a placed piece and touches that piece's b edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.name = triangle Then
                            If ctrl.enabled = False And triangle42_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b" 'remplace sans toucher le a_b
                                couleur_triangle()
                                ' Window: Top within ±10 of the placed piece's top plus 53, and
                                ' Left within ±10 of its left. A placed piece at Top 100 accepts
                                ' releases with Top from 143 to 163.
                                If triangle42_4.Top - ctrl.top - 53 <= 10 And triangle42_4.Top - ctrl.top - 53 >= -10 And triangle42_4.Left - ctrl.left <= 10 And triangle42_4.Left - ctrl.left >= -10 Then
                                    ' couleur 1 or 4 accepts, as in every b-edge test.
                                    If couleur = 1 Or couleur = 4 Then
                                        Chiffre = "coul" & Mid(triangle, 9, 12) & "b" 'remplace sans toucher le a_b
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snaps to exactly 53 px below so the side-neighbour tests
                                        ' can use exact equality.
                                        triangle42_4.Top = ctrl.top + 53
                                        triangle42_4.Left = ctrl.left
                                        triangle42_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle42_4.Top = triangle42_1.Top
                                        triangle42_4.Left = triangle42_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The side checks run only after the snap. A missing neighbour leaves its row blank,
            ' and a present one with a bad edge rejects the drop.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.name = triangle2 Then
                                If ctrl2.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'remplace sans toucher le a_b
                                    couleur_triangle()
                                    ' Left neighbour: a placed piece 30 px further left on the
                                    ' same row, d edge, couleur 2 or 4. Its digit goes to
                                    ' chiffre3d and row 2.
                                    If triangle42_4.Left - 30 = ctrl2.left And triangle42_4.Top = ctrl2.top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            Chiffre = "coul" & Mid(triangle2, 9, 12) & "d" 'remplace sans toucher le a_b
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle42_4.Top = triangle42_1.Top
                                            triangle42_4.Left = triangle42_1.Left
                                            triangle42_4.Enabled = True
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
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.name = triangle3 Then
                                If ctrl3.enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g" 'remplace sans toucher le a_b
                                    couleur_triangle()
                                    ' Right neighbour: a placed piece 30 px further right, g edge,
                                    ' any couleur from 1 to 4. Its digit fills chiffre4g and row
                                    ' 3, so in this layout row 3 holds a side neighbour rather
                                    ' than one above.
                                    If triangle42_4.Left + 30 = ctrl3.left And triangle42_4.Top = ctrl3.top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            Chiffre = "coul" & Mid(triangle3, 9, 12) & "g" 'remplace sans toucher le a_b
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle42_4.Top = triangle42_1.Top
                                            triangle42_4.Left = triangle42_1.Left
                                            triangle42_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated after layout 3 has had a chance to move the piece.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.name = triangle4 Then
                            If ctrl4.enabled = False Then
                                If triangle42_4.Top = ctrl4.top And triangle42_4.Left = ctrl4.left And ctrl4.name <> "triangle42_4" Then
                                    triangle42_4.Enabled = True
                                    triangle42_4.Top = triangle42_1.Top
                                    triangle42_4.Left = triangle42_1.Left
                                    triangle42_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Calculator for layout 3. Row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d
            ' with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                calc3 = New calculseul
                calc3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calc3.chiffre1.Text = chiffre2b
                    calc3.chiffre2.Text = chiffre1h
                    calc3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger operand first. On a tie, chiffre1h, this piece's upper digit, goes
                    ' first.
                    If chiffre2b > chiffre1h Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If
                    calc3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If
                    calc3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calc3.chiffre1.Text = chiffre2b
                        calc3.chiffre2.Text = chiffre1h
                    Else
                        calc3.chiffre1.Text = chiffre1h
                        calc3.chiffre2.Text = chiffre2b
                    End If
                    calc3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre3.Text = chiffre3d
                        calc3.chiffre4.Text = chiffre1g
                        calc3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        calc3.chiffre5.Text = chiffre4g
                        calc3.chiffre6.Text = chiffre1d
                        calc3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        ' For the right neighbour, chiffre4g is weighed against chiffre1d, this
                        ' piece's right-side digit.
                        If chiffre4g > chiffre1d Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If
                        calc3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If
                        calc3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calc3.chiffre5.Text = chiffre4g
                            calc3.chiffre6.Text = chiffre1d
                        Else
                            calc3.chiffre5.Text = chiffre1d
                            calc3.chiffre6.Text = chiffre4g
                        End If
                        calc3.signe3.Text = ":"
                    End If
                End If
                ' Unmatched rows and the total are blanked and disabled as in the other
                ' calculators.
                If trd3 = 0 Then
                    calc3.chiffre3.Text = "/"
                    calc3.chiffre4.Text = "/"
                    calc3.resultat2.Text = "/"
                    calc3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc3.chiffre5.Text = "/"
                    calc3.chiffre6.Text = "/"
                    calc3.resultat3.Text = "/"
                    calc3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calc3.total.Text = "/"
                    calc3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calc3.m1.Text = nombrechiffre & " x"
                    calc3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc3.m3.Text = nombrechiffre & " x"
                        calc3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc3.m5.Text = nombrechiffre & " x"
                        calc3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If


        '--------------------
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No layout snapped, which includes every release at or below the socle1 line. The
            ' piece returns to triangle42_1's position.
            triangle42_4.Top = triangle42_1.Top
            triangle42_4.Left = triangle42_1.Left

        End If

        ' Counts one placed piece per successful snap and shows the count in compteur. Rejected
        ' and overlapping drops left through Exit Sub earlier, so they are never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
