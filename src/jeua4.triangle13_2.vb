Partial Public Class jeua4
    Inherits Form

    Private Sub triangle13_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle13_2.MouseUpEvent
        ' The right button swaps in triangle13_3 and brings it to the front. The rest of the handler
        ' does not run for triangle13_2.
        If e.button = 2 Then
            triangle13_2.Visible = False
            triangle13_3.Visible = True
            triangle13_3.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown; a release with any button other than the right
        ' one, such as the middle one, still runs all the placement checks below but leaves
        ' _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine join flags are class state, so every release must clear them; otherwise a
        ' join found on an earlier drop would still fill a row of the new calculseul form or add
        ' to the counter at the end.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the three numbers this piece carries. In every phase, chiffre1g is paired with
        ' the triangle found 30 px to the left, chiffre1d with the one 30 px to the right, and
        ' chiffre1h with the one 53 px above.
        chiffre1g = 7
        chiffre1d = 9
        chiffre1h = 4

        ' Phase one looks for a disabled triangle with suffix 1, 3 or 5 lying about 30 px to the
        ' left of this piece. Each of the 61 × 3 names is rebuilt and compared against every
        ' control on Panel1, so one scan costs 183 passes over the panel's controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' For a = 12 and b = 3 this builds "triangle12_3".
                triangle = "triangle" + a.ToString + "_" + b.ToString
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate only counts while this piece's top is above socle1.Top minus
                        ' the height of triangle1_1. A piece dropped lower than that anchors in no
                        ' phase, and the check near the end sends it back.
                        If ctrl.Enabled = False And triangle13_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' "triangle12_3" gives "coul12_3d". A length of 12 is more than any
                            ' suffix here, so the whole rest of the name is kept.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur_triangle works from couleur1, and its answer is read from
                            ' couleur on the next lines, so couleur1 must be assigned first.
                            couleur_triangle()
                            ' The window is ±10 px on both axes around the spot 30 px right of the
                            ' candidate. A piece at ctrl.Left + 38 and ctrl.Top − 6 gives
                            ' differences of 8 and −6 and matches; a piece at ctrl.Left + 41 gives
                            ' 11 and does not.
                            If triangle13_2.Top - ctrl.Top <= 10 And triangle13_2.Top - ctrl.Top >= -10 And triangle13_2.Left - (ctrl.Left + 30) <= 10 And triangle13_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only codes 2 and 4 are accepted for the candidate's d edge. Code
                                ' 4 is accepted by every edge test in this handler.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    ' The value is copied into chiffre2d, which the first row of
                                    ' the form pairs with chiffre1g.
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset lets the neighbour and overlap
                                    ' searches below compare with plain equality instead of a
                                    ' tolerance.
                                    triangle13_2.Top = ctrl.Top
                                    triangle13_2.Left = ctrl.Left + 30
                                    ' A disabled piece is what every search here looks for, so
                                    ' disabling this one marks it as placed. trg1 = 1 then enables
                                    ' the two neighbour searches and the form for phase one.
                                    triangle13_2.Enabled = False
                                    trg1 = 1

                                Else
                                    ' If a candidate is within reach but its code is refused, the
                                    ' piece goes back to triangle13_1's position and the handler
                                    ' ends, so no form opens and the counter stays the same.
                                    triangle13_2.Top = triangle13_1.Top
                                    triangle13_2.Left = triangle13_1.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The right neighbour for phase one is a disabled triangle with suffix 1, 3 or 5 lying
        ' exactly 30 px right of the snapped piece at the same Top. Its g code must be 3 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The code is fetched for every disabled candidate before the
                                ' position test, so couleur_triangle runs many times per drop, but
                                ' only the candidate at the exact offset decides anything.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Equality is enough here because the piece was just snapped to an
                                ' exact position.
                                If triangle13_2.Left + 30 = ctrl2.Left And triangle13_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' This value is kept for the second row, where it is
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The piece was disabled when it snapped, so a rejection
                                        ' here re-enables it as well as moving it back.
                                        triangle13_2.Top = triangle13_1.Top
                                        triangle13_2.Left = triangle13_1.Left
                                        triangle13_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The upper neighbour is a disabled triangle with suffix 1, 3 or 5 at the same Left and
        ' exactly 53 px higher. Its b code must be 1 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                ' For a piece snapped at Top 200, the neighbour's Top must be
                                ' exactly 147.
                                If triangle13_2.Top - 53 = ctrl3.Top And triangle13_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        ' This value is kept for the third row, where it is paired
                                        ' with chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle13_2.Top = triangle13_1.Top
                                        triangle13_2.Left = triangle13_1.Left
                                        triangle13_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The overlap test runs whether or not phase one anchored. If a disabled triangle with
        ' suffix 2, 4 or 6 sits at exactly this piece's Top and Left, the drop is refused. Because
        ' the test comes after the neighbour searches and before the form, an overlap discards any
        ' joins found so far without opening a form.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops the piece from matching itself, since
                            ' triangle13_2 is one of the names with an even suffix that are
                            ' scanned.
                            If triangle13_2.Top = ctrl4.Top And triangle13_2.Left = ctrl4.Left And ctrl4.Name <> "triangle13_2" Then
                                triangle13_2.Enabled = True
                                triangle13_2.Top = triangle13_1.Top
                                triangle13_2.Left = triangle13_1.Left
                                triangle13_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A calculseul form opens only if phase one anchored. Its first row is always filled; the
        ' second and third rows are filled only when trd1 and trh1 were set.
        If trg1 = 1 Then
            ' A new calculseul instance is created and shown for each successful drop, and its
            ' controls are filled after Show.
            Dim calcul As New calculseul
            calcul.Show()
            ' operation chooses the sign: 1 gives "+", 2 "-", 3 "x" and 4 ":". Any other value
            ' writes nothing to this row.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first, so chiffre2d = 3 and chiffre1g = 7
                ' show 7 - 3. When the two values are equal, the Else branch puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator. Because Rnd returns values from 0 up to but not
                ' including 1, Int(2 * Rnd() + 1) is always 1 or 2; for example, Rnd() = 0.73
                ' gives Int(2.46) = 2, so chiffre1g goes first.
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
                ' Division uses the same larger-first order as subtraction: chiffre2d = 14 and
                ' chiffre1g = 7 show 14 : 7.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' The second row is filled only when the right neighbour joined. It pairs chiffre3g
            ' with chiffre1d, using the same rules per operation as the first row.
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
            ' The third row, for the upper neighbour, pairs chiffre4b with chiffre1h using the
            ' same rules.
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

            ' A row with no neighbour shows "/" in both numbers and in its result box, and the
            ' result box is disabled so nothing can be typed there.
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
            ' The total box is closed only when both extra rows are empty; with at least one extra
            ' join it stays open.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            'Cas de multiplication par un même nombre
            If chiffremultiple = 1 Then
                ' The prefix goes on the first row's two labels in every case, but on the other
                ' rows only when their join was made, so the labels of unused rows are left
                ' untouched.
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
        ' Phase two runs only when phase one found no anchor. The piece must lie about 30 px to
        ' the left of a disabled triangle with suffix 1, 3 or 5, and that triangle's g code must
        ' be 3 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle13_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The ±10 px window is now centred 30 px left of the candidate. A
                                ' piece at ctrl.Left − 25 gives a difference of 5 and matches.
                                If triangle13_2.Top - ctrl.Top <= 10 And triangle13_2.Top - ctrl.Top >= -10 And triangle13_2.Left - (ctrl.Left - 30) <= 10 And triangle13_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre2g fills the first row, where it is paired with
                                        ' chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle13_2.Top = ctrl.Top
                                        triangle13_2.Left = ctrl.Left - 30
                                        triangle13_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle13_2.Top = triangle13_1.Top
                                        triangle13_2.Left = triangle13_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The left neighbour for phase two lies exactly 30 px left at the same Top, and its d
            ' code must be 2 or 4. Its value goes to chiffre3d for the second row.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' Left − 30 mirrors the Left + 30 test that phase one uses for
                                    ' its right neighbour.
                                    If triangle13_2.Left - 30 = ctrl2.Left And triangle13_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle13_2.Top = triangle13_1.Top
                                            triangle13_2.Left = triangle13_1.Left
                                            triangle13_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The upper neighbour in phase two uses the same 53 px test and the same b code rule
            ' as in phase one, again filling chiffre4b, this time through trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle13_2.Top - 53 = ctrl3.Top And triangle13_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle13_2.Top = triangle13_1.Top
                                            triangle13_2.Left = triangle13_1.Left
                                            triangle13_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap refusal as in phase one, run here whether or not phase two
            ' anchored.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle13_2.Top = ctrl4.Top And triangle13_2.Left = ctrl4.Left And ctrl4.Name <> "triangle13_2" Then
                                    triangle13_2.Enabled = True
                                    triangle13_2.Top = triangle13_1.Top
                                    triangle13_2.Left = triangle13_1.Left
                                    triangle13_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form for phase two pairs chiffre2g with chiffre1d in the first row, chiffre3d
            ' with chiffre1g in the second, and chiffre4b with chiffre1h in the third. The same
            ' rules for order and sign apply.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2g = 12 and chiffre1d = 9 show 12 - 9. The reverse
                    ' values would still put 12 first.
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
                    mul = Int(2 * Rnd() + 1)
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
                ' The second row appears only if the left neighbour joined through trd2.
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
                        mul = Int(2 * Rnd() + 1)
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
                ' The third row appears only if the upper neighbour joined through trh2.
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

                ' The same "/" filling and disabling applies to any row whose join is missing.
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
                'Cas de multiplication par un même nombre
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
        ' Phase three runs only when neither side anchored. The piece must lie about 53 px below a
        ' disabled triangle with suffix 1, 3 or 5, within ±10 px on both axes, and that triangle's
        ' b code must be 1 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle13_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' Subtracting 53 centres the window below the candidate. A piece
                                ' at ctrl.Top + 60 gives 7 and matches; one at ctrl.Top + 40 gives
                                ' −13 and does not.
                                If triangle13_2.Top - ctrl.Top - 53 <= 10 And triangle13_2.Top - ctrl.Top - 53 >= -10 And triangle13_2.Left - ctrl.Left <= 10 And triangle13_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snapping leaves exactly the 53 px gap that the
                                        ' upper-neighbour tests of the other phases look for.
                                        triangle13_2.Top = ctrl.Top + 53
                                        triangle13_2.Left = ctrl.Left
                                        triangle13_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle13_2.Top = triangle13_1.Top
                                        triangle13_2.Left = triangle13_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In phase three the left neighbour (30 px left, d code 2 or 4) fills the second row
            ' through trd3 and chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle13_2.Left - 30 = ctrl2.Left And triangle13_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle13_2.Top = triangle13_1.Top
                                            triangle13_2.Left = triangle13_1.Left
                                            triangle13_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right neighbour (30 px right, g code 3 or 4) fills the third row through trh3
            ' and chiffre4g, so in this phase the third row holds a side join rather than an upper
            ' one.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle13_2.Left + 30 = ctrl3.Left And triangle13_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle13_2.Top = triangle13_1.Top
                                            triangle13_2.Left = triangle13_1.Left
                                            triangle13_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same overlap refusal again, run before the phase three form is built.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle13_2.Top = ctrl4.Top And triangle13_2.Left = ctrl4.Left And ctrl4.Name <> "triangle13_2" Then
                                    triangle13_2.Enabled = True
                                    triangle13_2.Top = triangle13_1.Top
                                    triangle13_2.Left = triangle13_1.Left
                                    triangle13_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form for phase three pairs chiffre2b with chiffre1h in the first row, chiffre3d
            ' with chiffre1g in the second, and chiffre4g with chiffre1d in the third.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' When chiffre2b and chiffre1h are equal, for example both 4, the Else branch
                    ' puts chiffre1h first.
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
                    mul = Int(2 * Rnd() + 1)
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
                        mul = Int(2 * Rnd() + 1)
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
                ' The third row is filled only when the right neighbour joined through trh3.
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Missing joins in phase three get the same "/" filling as in the other phases.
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
                'Cas de multiplication par un même nombre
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

        ' This point is reached only if no branch exited early. If no phase found an anchor, the
        ' piece goes back to triangle13_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle13_2.Top = triangle13_1.Top
            triangle13_2.Left = triangle13_1.Left
        End If
        ' A placed piece adds one to compteurtriangle, and the compteur label shows the new total.
        ' Refusals exit earlier, so they never reach this count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
