' Handles the mouse release on one draggable triangle piece (triangle3_2) on Panel1. A disabled
' triangle control counts as a piece already placed. The handler makes up to three snap attempts
' in turn, each tried only if the one before did not snap: beside a placed piece 30 px to its
' right, then 30 px to its left, then 53 px below it. After a snap it looks for the other two
' neighbours at exact offsets, checks the colour of each touching edge through couleur_triangle,
' rejects overlaps with placed even-numbered pieces, and on any failure sends the piece back to
' triangle3_1's position. On success it opens a calculseul form with one arithmetic row per
' touching edge. Each row pairs the neighbour's edge number, read through chiffrage, with this
' piece's own side value, and the placed-piece counter goes up by one.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form



    ''' <summary>
    ''' Every Exit Sub below leaves before the calculseul form is built and before the counter is
    ''' updated, so a rejected drop shows no exercise and is not counted.
    ''' </summary>
    Private Sub triangle3_2_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle3_2.MouseUpEvent
        ' The right button swaps triangle3_2 for triangle3_3 and brings it forward. The rest of the
        ' handler does not run for triangle3_2.
        If e.button = 2 Then
            triangle3_2.Visible = False
            triangle3_3.Visible = True
            triangle3_3.BringToFront()
            Exit Sub
        End If


        ' Only a left release clears _mouseDown; a release with any button other than 1 or 2 keeps
        ' its value but still runs all of the snapping logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The digit in trg1, trg2 and trg3 names the snap attempt that found the first contact,
        ' and trd/trh mark a second and third touching edge. Every later step branches on these
        ' flags, so they must all start at 0.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' This piece's own side values. Each one is the second operand of the row built for the
        ' edge on that side; for example, a placed piece's d edge touching this piece's g side
        ' gives a row pairing chiffre2d with chiffre1g = 1.
        chiffre1g = 1
        chiffre1d = 6
        chiffre1h = 7

        ' The candidate names are "triangle" & a & "_" & b, with a from 1 to 61 and b = 1, 3 or 5,
        ' so only odd-suffixed pieces are snap targets. Each name is searched across all of
        ' Panel1.Controls, and a name with no matching control is skipped.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed (disabled) candidates count, and only while triangle3_2's
                        ' top is above socle1.Top minus one piece height. If the piece is dropped
                        ' lower, no attempt can snap and it is sent home at the end.
                        If ctrl.Enabled = False And triangle3_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the 8-character "triangle" prefix; for
                            ' example, "triangle12_3" gives "12_3", so couleur1 becomes
                            ' "coul12_3d". couleur_triangle runs for every placed candidate before
                            ' the position test, and couleur is read right after, so the check
                            ' relies on that call deriving couleur from couleur1.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop must land within ±10 px of the point 30 px right of the
                            ' candidate, at the same Top. Example: with the candidate at Left 100
                            ' and Top 200, a drop at Left 137 and Top 195 gives 137 - 130 = 7 and
                            ' 195 - 200 = -5, both in range, so the piece snaps to Left 130 and
                            ' Top 200.
                            If triangle3_2.Top - ctrl.Top <= 10 And triangle3_2.Top - ctrl.Top >= -10 And triangle3_2.Left - (ctrl.Left + 30) <= 10 And triangle3_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' On the candidate's d edge only colours 1 and 4 are accepted;
                                ' colour 4 passes on every edge tested in this handler.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage follows the same pattern as couleur_triangle: the
                                    ' name goes in through chiffre, and the d-edge number is read
                                    ' back from chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle3_2.Top = ctrl.Top
                                    triangle3_2.Left = ctrl.Left + 30
                                    ' Disabling marks triangle3_2 as placed. This is the state the
                                    ' other checks test, and it is why the overlap check further
                                    ' down must exclude triangle3_2 by name.
                                    triangle3_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Wrong colour on an edge within reach: the piece goes back to
                                    ' triangle3_1's Top and Left, and the handler stops with no
                                    ' form and no count.
                                    triangle3_2.Top = triangle3_1.Top
                                    triangle3_2.Left = triangle3_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' After the snap the piece sits exactly on the grid, so the second neighbour is matched by
        ' exact equality: a placed piece at exactly Left + 30 and the same Top, whose g edge
        ' (colours 2 or 4) touches this piece's d side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle3_2.Left + 30 = ctrl2.Left And triangle3_2.Top = ctrl2.Top Then
                                    ' A wrong colour here undoes the snap as well. Enabled is set
                                    ' back to True because the first contact had disabled the
                                    ' piece.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle3_2.Top = triangle3_1.Top
                                        triangle3_2.Left = triangle3_1.Left
                                        triangle3_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The third neighbour is a placed piece exactly 53 px above at the same Left; its b edge
        ' (colours 3 or 4) meets this piece's h side.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle3_2.Top - 53 = ctrl3.Top And triangle3_2.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle3_2.Top = triangle3_1.Top
                                        triangle3_2.Left = triangle3_1.Left
                                        triangle3_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Any placed even-numbered piece (suffix 2, 4 or 6) at the identical Top and Left is an
        ' overlap and rejects the drop. triangle3_2 is itself even-numbered and was just disabled,
        ' so without the name test it would always match itself. This loop runs even when trg1 is
        ' 0, comparing the unsnapped drop position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle3_2.Top = ctrl4.Top And triangle3_2.Left = ctrl4.Left And ctrl4.Name <> "triangle3_2" Then
                                triangle3_2.Enabled = True
                                triangle3_2.Top = triangle3_1.Top
                                triangle3_2.Left = triangle3_1.Left
                                triangle3_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A new calculseul instance is created on each successful drop, so every accepted drop
        ' opens its own window.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()

            ' operation selects the operator for every row. A value outside 1 to 4 leaves the
            ' operands and the sign of that row unset.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number is put first, so the difference is never
                ' negative. Example: chiffre2d = 4 and chiffre1g = 1 give "4 - 1"; equal values
                ' take the Else branch, giving "1 - 1".
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd() is in [0, 1), so 2 * Rnd() + 1 is
                ' in [1, 3) and Int gives 1 or 2 with equal chance, which only chooses the operand
                ' order for the multiplication.
                Randomize()
                mul = CInt(Int(2 * Rnd() + 1))
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, so the dividend is
                ' never the smaller operand.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If


            ' Row 2 is filled only when the right-hand neighbour was found; it pairs that
            ' neighbour's g number (chiffre3g) with this piece's chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"
                End If

            End If

            ' Row 3 pairs the upper neighbour's b number (chiffre4b) with this piece's chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = ":"
                End If

            End If


            ' A row without a neighbour shows "/" in both operands and in its result box, and the
            ' box is disabled so no answer can be typed there.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If

            ' The total is disabled only when row 1 is the sole row, since there is nothing to add
            ' up.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each present row's operand labels (m1–m6, matching
            ' chiffre1–chiffre6) get nombrechiffre & " x" as a prefix; the labels of absent rows
            ' keep their text.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If


        End If


        ' Second attempt, reached only when the first did not snap: triangle3_2 goes 30 px left of
        ' a placed piece, and that piece's g edge (colours 2 or 4) meets this piece's d side.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle3_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same ±10 px tolerance, but around ctrl.Left - 30. Example: a
                                ' candidate at Left 100 gives a target of 70; a drop at 78 gives
                                ' 8, so it snaps to 70.
                                If triangle3_2.Top - ctrl.Top <= 10 And triangle3_2.Top - ctrl.Top >= -10 And triangle3_2.Left - (ctrl.Left - 30) <= 10 And triangle3_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle3_2.Top = ctrl.Top
                                        triangle3_2.Left = ctrl.Left - 30
                                        triangle3_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path.
                                        gauche = 1
                                    Else
                                        triangle3_2.Top = triangle3_1.Top
                                        triangle3_2.Left = triangle3_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The second neighbour is a placed piece exactly 30 px to the left; its d edge
            ' (colours 1 or 4) meets this piece's g side and fills chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle3_2.Left - 30 = ctrl2.Left And triangle3_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle3_2.Top = triangle3_1.Top
                                            triangle3_2.Left = triangle3_1.Left
                                            triangle3_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The upper neighbour is tested as in the first attempt. chiffre4b is shared with that
            ' path, and only one path writes it per drop.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle3_2.Top - 53 = ctrl3.Top And triangle3_2.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle3_2.Top = triangle3_1.Top
                                            triangle3_2.Left = triangle3_1.Left
                                            triangle3_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle3_2.Top = ctrl4.Top And triangle3_2.Left = ctrl4.Left And ctrl4.Name <> "triangle3_2" Then
                                    triangle3_2.Enabled = True
                                    triangle3_2.Top = triangle3_1.Top
                                    triangle3_2.Left = triangle3_1.Left
                                    triangle3_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The rows here are chiffre2g against chiffre1d, chiffre3d against chiffre1g, and
            ' chiffre4b against chiffre1h, each matching the pair of sides in contact.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()

                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If


                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"
                    End If
                End If


                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If


                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Third attempt, only when neither side snap succeeded: triangle3_2 snaps directly below a
        ' placed piece (Top + 53, same Left), whose b edge (colours 3 or 4) meets this piece's h
        ' side.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle3_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Tolerance around ctrl.Top + 53. Example: with the candidate at
                                ' Top 100, a drop at Top 160 gives 160 - 100 - 53 = 7, which is in
                                ' range, so the piece snaps to Top 153.
                                If triangle3_2.Top - ctrl.Top - 53 <= 10 And triangle3_2.Top - ctrl.Top - 53 >= -10 And triangle3_2.Left - ctrl.Left <= 10 And triangle3_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle3_2.Top = ctrl.Top + 53
                                        triangle3_2.Left = ctrl.Left
                                        triangle3_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle3_2.Top = triangle3_1.Top
                                        triangle3_2.Left = triangle3_1.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' The left neighbour's d edge (colours 1 or 4) meets this piece's g side, as in the
            ' second attempt.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle3_2.Left - 30 = ctrl2.Left And triangle3_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle3_2.Top = triangle3_1.Top
                                            triangle3_2.Left = triangle3_1.Left
                                            triangle3_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' On this path the third row is the right-hand neighbour, not an upper one: a piece at
            ' exactly Left + 30 whose g edge (colours 2 or 4) meets this piece's d side. trh3 and
            ' chiffre4g record it.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle3_2.Left + 30 = ctrl3.Left And triangle3_2.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle3_2.Top = triangle3_1.Top
                                            triangle3_2.Left = triangle3_1.Left
                                            triangle3_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle3_2.Top = ctrl4.Top And triangle3_2.Left = ctrl4.Left And ctrl4.Name <> "triangle3_2" Then
                                    triangle3_2.Enabled = True
                                    triangle3_2.Top = triangle3_1.Top
                                    triangle3_2.Left = triangle3_1.Left
                                    triangle3_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The rows here are chiffre2b against chiffre1h, chiffre3d against chiffre1g, and
            ' chiffre4g against chiffre1d.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()

                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = ":"
                End If


                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = ":"
                    End If
                End If


                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If

                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' No attempt snapped, so the piece returns to triangle3_1's Top and Left; Enabled is not
        ' changed on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle3_2.Top = triangle3_1.Top
            triangle3_2.Left = triangle3_1.Left
        End If

        ' The counter rises by one per accepted drop, whatever the number of rows, and compteur
        ' shows the new compteurtriangle value.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
