' Handles the release of the draggable triangle49_4 piece on Panel1. A right button swaps it for
' triangle49_5. Otherwise the handler tries to snap it against a triangle already placed, and when
' the edges match it opens a calculseul window with one arithmetic exercise for each edge that
' touches. Placed pieces are recognised by Enabled = False and by names of the form triangleN_M.
' Edge colours and digits pass through the shared fields couleur1/couleur and
' chiffre/chiffreg/chiffred/chiffreb around calls to couleur_triangle() and chiffrage(). Three
' attempts run in turn until one snaps: piece right of an anchor, then left of it, then below it;
' each then seeks the other two neighbours, rejects overlaps and fills the window, while a
' rejected or unsnapped piece returns to triangle49_1's position and a placement increments
' compteurtriangle.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    Private Sub triangle49_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle49_4.MouseUpEvent
        ' A right-button release hides this triangle and shows triangle49_5 in its place. The
        ' placement checks below do not run.
        If e.button = 2 Then
            triangle49_4.Visible = False
            triangle49_5.Visible = True
            triangle49_5.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release ends the drag state, but any button other than the right one
        ' still runs all the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are shared fields, so they are cleared on every release. Each attempt owns
        ' one triple: trgN = 1 when the piece snapped to an anchor in attempt N, trdN and trhN = 1
        ' when a second or third touching neighbour matched. Later code tests them to choose the
        ' attempt and the rows of the calculation window.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The piece's own digits: chiffre1g (1) is paired with a neighbour's right edge, chiffre1d
        ' (2) with a neighbour's left edge, and chiffre1h (8) with the bottom edge of the triangle
        ' 53 px above.
        chiffre1g = 1
        chiffre1d = 2
        chiffre1h = 8


        ' First attempt, piece right of an anchor. The names triangle1_1 to triangle61_5 with an
        ' odd second index (1, 3, 5) give 183 names, and each is compared by name with every
        ' control in Panel1. Nothing breaks out of the loops after a match, so the scan runs to
        ' the end.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls 'on vérifie si le triangle est bien collé à gauche
                    If ctrl.Name = triangle Then
                        ' Only a disabled (placed) triangle can be an anchor, and only while the
                        ' piece's Top is more than one triangle1_1 height above socle1's Top.
                        If ctrl.Enabled = False And triangle49_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the 8-letter "triangle" prefix:
                            ' "triangle12_3" gives "12_3", so couleur1 becomes "coul12_3d", the
                            ' key for that triangle's right edge. A length of 12 simply takes the
                            ' rest of the name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is set just before this call and couleur is read just after
                            ' it, so the two shared fields carry the routine's input and result.
                            ' It runs for every disabled candidate, whether or not that candidate
                            ' is in range.
                            couleur_triangle()
                            ' Snap tolerance is 10 px either way around the spot 30 px right of
                            ' the anchor at the anchor's Top. Example: anchor at Left 100, Top 200
                            ' and piece at Left 138, Top 195 give 138 - 130 = 8 and 195 - 200 =
                            ' -5, so the piece snaps to Left 130, Top 200.
                            If triangle49_4.Top - ctrl.Top <= 10 And triangle49_4.Top - ctrl.Top >= -10 And triangle49_4.Left - (ctrl.Left + 30) <= 10 And triangle49_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour 3 or 4 on the anchor's right edge is accepted. Any
                                ' other colour on an in-range anchor sends the piece back and ends
                                ' the handler before any window or count.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the key in chiffre. For a "d" key its digit
                                    ' is read from chiffred and kept in chiffre2d for row 1 of the
                                    ' window.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Exact alignment matters because the neighbour and overlap
                                    ' searches below compare positions with strict equality.
                                    triangle49_4.Top = ctrl.Top
                                    triangle49_4.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, the same Enabled =
                                    ' False test this handler uses to find anchors and neighbours.
                                    triangle49_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' triangle49_1's position serves as the piece's return spot on
                                    ' every rejection in this handler.
                                    triangle49_4.Top = triangle49_1.Top
                                    triangle49_4.Left = triangle49_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next

        Next

        ' Second pass, run only once anchored: a placed triangle exactly 30 px to the right of the
        ' piece at the same Top touches the piece's right side, and its left ("g") edge is
        ' checked.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle49_4.Left + 30 = ctrl2.Left And triangle49_4.Top = ctrl2.Top Then
                                    ' Colours 1 to 4 are accepted on this edge. Otherwise the
                                    ' piece goes back and is re-enabled, since the snap above
                                    ' disabled it.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's left-edge digit is kept for row 2,
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle49_4.Top = triangle49_1.Top
                                        triangle49_4.Left = triangle49_1.Left
                                        triangle49_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next

            Next

        End If

        ' Third pass: a placed triangle exactly 53 px above the piece (its Top equals the piece's
        ' Top - 53) at the same Left, with its bottom ("b") edge checked against colour 1 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle49_4.Top - 53 = ctrl3.Top And triangle49_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' Kept for row 3, paired with chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle49_4.Top = triangle49_1.Top
                                        triangle49_4.Left = triangle49_1.Left
                                        triangle49_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
        End If

        ' Overlap check over even-indexed names (2, 4, 6). A placed triangle at exactly the
        ' piece's position undoes the placement. triangle49_4 itself falls in this range and may
        ' now be disabled, hence the name test. This also runs when nothing snapped, against the
        ' piece's dropped position.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle49_4.Top = ctrl4.Top And triangle49_4.Left = ctrl4.Left And ctrl4.Name <> "triangle49_4" Then
                                ' Exiting here skips the window and the counter, although trg1
                                ' keeps its value until the next release clears it.
                                triangle49_4.Enabled = True
                                triangle49_4.Top = triangle49_1.Top
                                triangle49_4.Left = triangle49_1.Left
                                triangle49_4.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' Builds one calculseul window. Row 1 (chiffre1, signe1, chiffre2) holds the anchor pair
        ' for operation 1 to 4, and rows 2 and 3 are filled only when their flags are set.
        If trg1 = 1 Then

            Dim calc = New calculseul
            calc.Show()
            ' operation selects the exercise: 1 gives '+', 2 '-', 3 'x', 4 ':'. For addition the
            ' anchor's digit comes first.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction the larger operand goes first, so the difference is never
                ' negative. Example: chiffre2d = 5 and chiffre1g = 1 show "5 - 1". Equal values
                ' take the Else branch, which looks the same.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd() is in [0, 1), so Int(Rnd() * 2 +
                ' 1) is 1 or 2 with about equal chance, and that picks the operand order for the
                ' multiplication.
                Randomize()
                mul = Int(Rnd() * 2 + 1)
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "x"
                
            ElseIf operation = 4 Then

                ' Division uses the same larger-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"

                
            End If

            ' Row 2 pairs the right neighbour's left-edge digit chiffre3g with the piece's right
            ' digit chiffre1d (2), with the same per-operation ordering rules as row 1.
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
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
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
            ' Row 3 pairs the upper neighbour's bottom digit chiffre4b with the piece's digit
            ' chiffre1h (8).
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
                    mul = Int(Rnd() * 2 + 1)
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
            ' A missing row shows "/" in both operands and its answer box, and that answer box is
            ' disabled.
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
            ' The total is disabled only when both extra rows are missing, so a single exercise
            ' has no total to enter.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If
            ' With chiffremultiple = 1 each shown operand gets the label nombrechiffre & " x". For
            ' example, a nombrechiffre of 3 gives "3 x". m1 and m2 are set for row 1, and m3 to m6
            ' only for rows that were filled.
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


        'DEUXIEME ITERATION : UN TRIANGLE A GAUCHE


        If trg1 = 0 Then

            ' Second attempt, run only when the first found no anchor: the piece left of an
            ' anchor. The target is 30 px left of the anchor, within 10 px either way, and the
            ' anchor's left ("g") edge must have colour 1 to 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls 'on vérifie si le triangle est bien collé à gauche
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle49_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle49_4.Top - ctrl.Top <= 10 And triangle49_4.Top - ctrl.Top >= -10 And triangle49_4.Left - (ctrl.Left - 30) <= 10 And triangle49_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle49_4.Top = ctrl.Top
                                        triangle49_4.Left = ctrl.Left - 30
                                        triangle49_4.Enabled = False
                                        trg2 = 1
                                        ' gauche records that this placement was to the left of
                                        ' its anchor. This handler never resets it.
                                        gauche = 1
                                    Else
                                        triangle49_4.Top = triangle49_1.Top
                                        triangle49_4.Left = triangle49_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' The other side neighbour sits exactly 30 px left of the piece. Its right ("d") edge
            ' must be colour 3 or 4, and its digit goes to chiffre3d for row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle49_4.Left - 30 = ctrl2.Left And triangle49_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle49_4.Top = triangle49_1.Top
                                            triangle49_4.Left = triangle49_1.Left
                                            triangle49_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next

                Next

            End If

            ' The neighbour above is checked exactly as in the first attempt.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle49_4.Top - 53 = ctrl3.Top And triangle49_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle49_4.Top = triangle49_1.Top
                                            triangle49_4.Left = triangle49_1.Left
                                            triangle49_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next

            End If

            ' Same overlap check as in the first attempt, undoing the placement on an exact
            ' position match.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle49_4.Top = ctrl4.Top And triangle49_4.Left = ctrl4.Left And ctrl4.Name <> "triangle49_4" Then
                                    triangle49_4.Enabled = True
                                    triangle49_4.Top = triangle49_1.Top
                                    triangle49_4.Left = triangle49_1.Left
                                    triangle49_4.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Here the anchor's left-edge digit meets the piece's right side, so row 1 pairs
            ' chiffre2g with chiffre1d (2). Example: operation 1 with chiffre2g = 4 shows "4 + 2".
            If trg2 = 1 Then
                Dim calc = New calculseul
                calc.Show()
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2g
                    calc.chiffre2.Text = chiffre1d
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = ":"

                End If
                ' Row 2 pairs the left neighbour's chiffre3d with the piece's left digit chiffre1g
                ' (1).
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"

                    End If
                End If
                ' Row 3 is built as in the first attempt from the triangle above.
                If trh2 = 1 Then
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
                        mul = Int(Rnd() * 2 + 1)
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
                ' Blank rows and the total are handled as in the first attempt.
                If trd2 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If
                ' Multiplier labels follow the same rule as in the first attempt, per filled row.
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If


        End If

        'TROISIEME ITERATION : UN TRIANGLE EN BAS

        If trg1 = 0 And trg2 = 0 Then

            ' Third attempt, run only when neither side attempt snapped: the piece below an
            ' anchor. The target is the anchor's Left at its Top + 53, within 10 px. Example:
            ' anchor at Top 100, Left 60 and piece at Top 160, Left 55 give 160 - 100 - 53 = 7 and
            ' -5, so the piece snaps to Top 153, Left 60.
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle49_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                If triangle49_4.Top - ctrl.Top - 53 <= 10 And triangle49_4.Top - ctrl.Top - 53 >= -10 And triangle49_4.Left - ctrl.Left <= 10 And triangle49_4.Left - ctrl.Left >= -10 Then
                                    ' The anchor's bottom ("b") edge accepts the same colours, 1
                                    ' or 4, as the "triangle above" tests in the other attempts.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle49_4.Top = ctrl.Top + 53
                                        triangle49_4.Left = ctrl.Left
                                        triangle49_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle49_4.Top = triangle49_1.Top
                                        triangle49_4.Left = triangle49_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next


            ' Left neighbour exactly 30 px left of the piece, right edge colour 3 or 4. Its digit
            ' chiffre3d goes to row 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle49_4.Left - 30 = ctrl2.Left And triangle49_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle49_4.Top = triangle49_1.Top
                                            triangle49_4.Left = triangle49_1.Left
                                            triangle49_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next

                Next

            End If

            ' Right neighbour exactly 30 px right of the piece, left edge colour 1 to 4. In this
            ' attempt row 3 therefore holds the right-side pair, chiffre4g, where the first two
            ' attempts use it for the triangle above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle49_4.Left + 30 = ctrl3.Left And triangle49_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle49_4.Top = triangle49_1.Top
                                            triangle49_4.Left = triangle49_1.Left
                                            triangle49_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next

            End If
            ' Same overlap undo as in the earlier attempts.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle49_4.Top = ctrl4.Top And triangle49_4.Left = ctrl4.Left And ctrl4.Name <> "triangle49_4" Then
                                    triangle49_4.Enabled = True
                                    triangle49_4.Top = triangle49_1.Top
                                    triangle49_4.Left = triangle49_1.Left
                                    triangle49_4.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' Row 1 pairs the anchor's bottom digit chiffre2b with the piece's chiffre1h (8).
            If trg3 = 1 Then
                Dim calc = New calculseul
                calc.Show()
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2b
                    calc.chiffre2.Text = chiffre1h
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If
                    calc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If
                    calc.signe1.Text = ":"


                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"


                    End If
                End If
                ' Row 3 pairs the right neighbour's chiffre4g with the piece's right digit
                ' chiffre1d (2).
                If trh3 = 1 Then
                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4g
                        calc.chiffre6.Text = chiffre1d
                        calc.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = ":"

                    End If
                End If
                ' Blank rows and the total are handled as in the first attempt.
                If trd3 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If
                ' Multiplier labels follow the same rule as in the first attempt.
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"

                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"

                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' No anchor in any attempt: the piece goes back to triangle49_1's position, and its
        ' Enabled state is left unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle49_4.Top = triangle49_1.Top
            triangle49_4.Left = triangle49_1.Left

        End If
        ' Only placements that reached here are counted, because every rejection path exited
        ' earlier. The counter is written to compteur as text.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
