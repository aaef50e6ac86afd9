' Handles the release of the draggable piece triangle24_2 on Panel1. It tries to snap the piece
' against a placed, disabled piece, checks that the touching edges carry accepted colour codes,
' and opens a calculseul form with one exercise row per touching pair of values. Three anchor
' cases are tried in order: the piece to the right of an odd-suffixed piece, to its left, then
' below it. A later case runs only when the earlier ones matched nothing. Data passes through
' fields declared outside this method, so couleur1 and chiffre must be set right before
' couleur_triangle() and chiffrage() are called, and couleur, chiffred, chiffreg and chiffreb are
' read right after.
Imports AxTransPicture
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Every path that rejects a drop leaves through Exit Sub before the form and the counter are
    ''' reached, so only a fully accepted placement opens a form and counts. At most one of calcul,
    ''' calcul2 and calcul3 is created per release, because each case is gated on the earlier anchor
    ''' flags being zero.
    ''' </summary>
    Private Sub triangle24_2_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle24_2.MouseUpEvent
        ' Each form variable is local and gets a fresh calculseul only inside its own case, so a
        ' form left open from an earlier release is never reused.
        Dim calcul, calcul2, calcul3 As calculseul
        ' Button 2 is the right button. The piece is swapped for triangle24_3, and the placement
        ' scan below does not run on triangle24_2.
        If e.button = 2 Then
            triangle24_2.Visible = False
            triangle24_3.Visible = True
            triangle24_3.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. Any button other than 2 still runs the whole placement
        ' scan below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags restart at zero on each release. trgN marks that case N found its anchor,
        ' while trdN and trhN mark its second and third neighbours. Together they decide which
        ' rows of the form get values and which get "/".
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These fixed values are this piece's side of each pair. chiffre1g is paired with a value
        ' read with the "d" suffix, chiffre1d with one read with "g", and chiffre1h with one read
        ' with "b".
        chiffre1g = 6
        chiffre1d = 9
        chiffre1h = 4

        ' The scan builds names triangle1_1 through triangle61_5 with odd suffixes only (1, 3, 5)
        ' and walks all of Panel1.Controls for each name. Names with no matching control simply
        ' never match. A disabled control is treated as an already placed piece, which is the same
        ' mark this piece receives when it snaps.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only drops whose Top is above socle1.Top minus the height of triangle1_1
                        ' can anchor. A lower drop matches nothing here, or in the other two
                        ' cases, and ends at the reset near the end of the method.
                        If ctrl.Enabled = False And triangle24_2.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_3" yields "coul12_3d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop may sit up to 10 pixels off the spot 30 pixels right of the
                            ' placed piece. For example, with ctrl at Left 100 and Top 200, a drop
                            ' at Left 135 and Top 195 gives differences of 5 and -5, so it snaps
                            ' to Left 130 and Top 200.
                            If triangle24_2.Top - ctrl.Top <= +10 And triangle24_2.Top - ctrl.Top >= -10 And triangle24_2.Left - (ctrl.Left + 30) <= +10 And triangle24_2.Left - (ctrl.Left + 30) >= (-10) Then
                                ' A "d" edge accepts colour code 1 or 4. Any other code sends the
                                ' piece back to triangle24_1's position and ends the handler
                                ' without a form or a count.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates matters because the neighbour
                                    ' scans and the overlap check below compare positions with
                                    ' exact equality, not with the 10 pixel tolerance.
                                    triangle24_2.Top = ctrl.Top
                                    triangle24_2.Left = ctrl.Left + 30
                                    ' The loops do not stop after a match. A later placed piece
                                    ' that also fits the tolerance re-runs this block and
                                    ' overwrites chiffre2d and the position.
                                    triangle24_2.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle24_2.Top = triangle24_1.Top
                                    triangle24_2.Left = triangle24_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next b
        Next a
        ' The second neighbour must sit exactly 30 pixels right of the snapped piece at the same
        ' Top. Its "g" edge accepts code 3 or 4. For example, with the piece at Left 130, a placed
        ' control at Left 160 qualifies.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle24_2.Left + 30 = ctrl2.Left And triangle24_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A colour mismatch on a neighbour undoes the snap. The
                                        ' piece returns to triangle24_1's spot and is re-enabled,
                                        ' since it was disabled when it snapped, so it can be
                                        ' dragged again.
                                        triangle24_2.Top = triangle24_1.Top
                                        triangle24_2.Left = triangle24_1.Left
                                        triangle24_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next d
            Next c
        End If

        ' The third neighbour must sit exactly 53 pixels above at the same Left. Its "b" edge
        ' accepts code 2 or 4, and it feeds chiffre4b and trh1.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle24_2.Top - 53 = ctrl3.Top And triangle24_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle24_2.Top = triangle24_1.Top
                                        triangle24_2.Left = triangle24_1.Left
                                        triangle24_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next g
            Next f
        End If

        ' The occupancy check looks at even-suffixed names (2, 4, 6). If any disabled one already
        ' sits at the exact Top and Left this piece now has, the drop is refused and the piece
        ' goes back. It runs whether or not an anchor matched.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the piece from colliding with itself: it is
                            ' itself named triangle24_2, is disabled after snapping, and is
                            ' visited by this loop.
                            If triangle24_2.Top = ctrl4.Top And triangle24_2.Left = ctrl4.Left And ctrl4.Name <> "triangle24_2" Then
                                triangle24_2.Enabled = True
                                triangle24_2.Top = triangle24_1.Top
                                triangle24_2.Left = triangle24_1.Left
                                triangle24_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next i
        Next h

        ' The form is filled only when an anchor matched. For operation 1 to 4, row 1 (chiffre1,
        ' signe1, chiffre2) is always filled, while rows 2 and 3 depend on trd1 and trh1.
        If trg1 = 1 Then
            calcul = New calculseul
            calcul.Show()
            ' Operation 1 shows "+", 2 shows "-", 3 shows "x" and 4 shows ":". For any other value
            ' the row keeps the form's own defaults.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" and ":", the larger value is put first. With chiffre2d at 3 and
                ' chiffre1g at 6, operation 2 shows 6 - 3.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator, and Int(2 * Rnd() + 1) yields 1 or 2 because
                ' Rnd returns a value from 0 up to but not including 1. The operand order for "x"
                ' is therefore a coin flip.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' Row 2 pairs the second neighbour's chiffre3g with this piece's chiffre1d, using the
            ' same operand-order rules as row 1.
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
                    mul = Int(2 * Rnd() + 1)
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
            ' Row 3 pairs the third neighbour's chiffre4b with chiffre1h.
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
                    mul = Int(2 * Rnd() + 1)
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
            ' A missing neighbour leaves its row as "/" with the result box disabled, so no answer
            ' can be typed there. The total is disabled only when both extra rows are missing.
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
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' With chiffremultiple at 1, the label of each used operand is prefixed with
            ' nombrechiffre. For example, nombrechiffre 3 gives "3 x". m1 and m2 are set whenever
            ' the form is shown, while m3 to m6 follow their rows.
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


        ' Case 2 is tried only when case 1 found no anchor. Here the piece sits 30 pixels left of
        ' a placed odd-suffixed piece, whose "g" edge must carry code 3 or 4, and the value is
        ' stored in chiffre2g.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle24_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The tolerance is the same ±10 pixels, now around ctrl.Left - 30.
                                ' With ctrl at Left 100, a drop at Left 65 snaps to 70.
                                If triangle24_2.Top - ctrl.Top <= +10 And triangle24_2.Top - ctrl.Top >= -10 And triangle24_2.Left - (ctrl.Left - 30) <= +10 And triangle24_2.Left - (ctrl.Left - 30) >= (-10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle24_2.Top = ctrl.Top
                                        triangle24_2.Left = ctrl.Left - 30
                                        triangle24_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle24_2.Top = triangle24_1.Top
                                        triangle24_2.Left = triangle24_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next b
            Next a
            ' The second neighbour must sit exactly 30 pixels left at the same Top. Its "d" edge
            ' accepts code 1 or 4 and feeds chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle24_2.Left - 30 = ctrl2.Left And triangle24_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle24_2.Top = triangle24_1.Top
                                            triangle24_2.Left = triangle24_1.Left
                                            triangle24_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next d
                Next c
            End If

            ' The third neighbour check matches case 1: exactly 53 pixels above, a "b" edge with
            ' code 2 or 4, feeding chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle24_2.Top - 53 = ctrl3.Top And triangle24_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle24_2.Top = triangle24_1.Top
                                            triangle24_2.Left = triangle24_1.Left
                                            triangle24_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next g
                Next f
            End If
            ' This occupancy check repeats the one in case 1. It is reached only when case 1 found
            ' no anchor, against the position case 2 left.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle24_2.Top = ctrl4.Top And triangle24_2.Left = ctrl4.Left And ctrl4.Name <> "triangle24_2" Then
                                    triangle24_2.Enabled = True
                                    triangle24_2.Top = triangle24_1.Top
                                    triangle24_2.Left = triangle24_1.Left
                                    triangle24_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h


            ' Form 2 pairs chiffre2g with chiffre1d, chiffre3d with chiffre1g, and chiffre4b with
            ' chiffre1h. Each neighbour value read with one side letter meets this piece's value
            ' for the opposite letter.
            If trg2 = 1 Then
                calcul2 = New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first for subtraction. With chiffre2g at 8 and chiffre1d at 9,
                    ' operation 2 shows 9 - 8.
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
                ' Row 2 is filled only when the "d" neighbour at Left - 30 matched.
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
                ' Row 3 is filled only when the "b" neighbour 53 pixels above matched.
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
                ' The same "/" placeholders and disabled boxes as in form 1 mark the neighbours
                ' that were not found.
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
                ' The same multiplier labels apply here, limited to the rows in use.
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

        ' Case 3 runs only when neither earlier case found an anchor. Here the piece sits directly
        ' below a placed odd-suffixed piece, 53 pixels lower at the same Left, whose "b" edge must
        ' carry code 2 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle24_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' With ctrl at Top 100 and Left 40, a drop at Top 160 and Left 45
                                ' gives 160 - 100 - 53 = 7 and 5, both within 10, so it snaps to
                                ' Top 153 and Left 40.
                                If triangle24_2.Top - ctrl.Top - 53 <= +10 And triangle24_2.Top - ctrl.Top - 53 >= -10 And triangle24_2.Left - ctrl.Left <= +10 And triangle24_2.Left - ctrl.Left >= (-10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle24_2.Top = ctrl.Top + 53
                                        triangle24_2.Left = ctrl.Left
                                        triangle24_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle24_2.Top = triangle24_1.Top
                                        triangle24_2.Left = triangle24_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next b
            Next a
            ' The second neighbour must sit exactly 30 pixels left at the same Top, with a "d"
            ' edge of code 1 or 4, feeding chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle24_2.Left - 30 = ctrl2.Left And triangle24_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle24_2.Top = triangle24_1.Top
                                            triangle24_2.Left = triangle24_1.Left
                                            triangle24_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next d
                Next c
            End If

            ' Unlike the other cases, the third neighbour here is the one 30 pixels to the right
            ' with a "g" edge of code 3 or 4, stored in chiffre4g and flagged by trh3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle24_2.Left + 30 = ctrl3.Left And triangle24_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle24_2.Top = triangle24_1.Top
                                            triangle24_2.Left = triangle24_1.Left
                                            triangle24_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next g
                Next f
            End If

            ' The same exact-position occupancy check, against the position case 3 left.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle24_2.Top = ctrl4.Top And triangle24_2.Left = ctrl4.Left And ctrl4.Name <> "triangle24_2" Then
                                    triangle24_2.Enabled = True
                                    triangle24_2.Top = triangle24_1.Top
                                    triangle24_2.Left = triangle24_1.Left
                                    triangle24_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h


            ' Form 3 pairs chiffre2b with chiffre1h, chiffre3d with chiffre1g, and chiffre4g with
            ' chiffre1d.
            If trg3 = 1 Then
                calcul3 = New calculseul
                calcul3.Show()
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
                ' Row 2 is filled only when the left-hand neighbour matched.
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
                ' Row 3 here uses the right-hand neighbour's chiffre4g against chiffre1d.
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
                ' Rows with no neighbour again get "/" and disabled result boxes, and the total is
                ' disabled only when both are missing.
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
                ' Multiplier labels follow the same rule as in the first two forms.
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

        ' When no case found an anchor, the piece goes back to triangle24_1's position and stays
        ' enabled. This covers drops below the threshold and drops too far from any placed piece.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle24_2.Top = triangle24_1.Top
            triangle24_2.Left = triangle24_1.Left
        End If
        ' The flags were cleared at the start, so one accepted release adds exactly one. For
        ' example, compteurtriangle 4 becomes 5 and compteur shows 5.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
