Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on any button release over triangle45_2. After a left release the tile is tried against
    ''' locked neighbours in three layouts, in order: neighbour to the left, neighbour to the right,
    ''' neighbour above. The first layout that snaps decides which two other edges are checked, and
    ''' only that layout fills a calculseul window. A colour mismatch or an overlap sends the tile
    ''' back to triangle45_1's position and leaves before any window opens or the counter moves.
    ''' </summary>
    Private Sub triangle45_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle45_2.MouseUpEvent
        ' Button 2 is the right button. It swaps in triangle45_3, and the placement search below
        ' does not run for triangle45_2.
        If (e.button = 2) Then
            triangle45_2.Visible = False
            triangle45_3.Visible = True
            ' BringToFront raises triangle45_3 in Panel1's z-order, so it is drawn over any
            ' control that overlaps the spot.
            triangle45_3.BringToFront()
            Exit Sub
        End If
        ' Only button 1 clears _mouseDown. Every button value other than 2, including 1, falls
        ' through into the same placement search below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags are shared fields, so they are cleared on every release; a value left
        ' over from an earlier drop would otherwise open a window, fill an operand pair or raise
        ' the counter at the end. The digit is the layout, the g flag marks that layout's snap,
        ' and d and h mark its second and third edge.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed numbers on this tile's own left, right and top edges. Each is paired in the window
        ' with the number read from the neighbour edge it touches; in layout 1, for example, the
        ' left neighbour's right-edge number chiffre2d is set against chiffre1g = 2.
        chiffre1g = 2
        chiffre1d = 8
        chiffre1h = 2


        'recherche triangle 1 g ***********************************************************************************
        For a = 1 To 61 Step 1

            ' Layout 1 looks for a locked tile to the left. Names run from triangle1_1 to
            ' triangle61_5 with odd suffixes only (1, 3, 5), so each of the 183 names is compared
            ' with every direct child of Panel1. The even suffix of triangle45_2 keeps it out of
            ' this scan.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    ' A candidate counts only when it is locked (Enabled False) and the tile sits
                    ' above socle1 by more than one tile height, measured with triangle1_1. For
                    ' example, with socle1.Top = 500 and a height of 53, the tile's Top must be
                    ' less than 447.
                    If (ctrl.Name = triangle) And (ctrl.Enabled = False) And (triangle45_2.Top < socle1.Top - triangle1_1.Height) Then

                        ' Mid from position 9 drops the eight letters of "triangle" and keeps up
                        ' to 12 characters, so triangle12_3 gives couleur1 = "coul12_3d", the
                        ' right edge of that neighbour. couleur is read right after
                        ' couleur_triangle runs on that name.
                        couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                        couleur_triangle()
                        ' The snap window is ±10 px on both axes around the spot 30 px right of
                        ' the candidate at the same Top. Example: for a candidate at Left 100, Top
                        ' 200, a drop at Left 137, Top 195 gives 7 and -5 and snaps to Left 130,
                        ' Top 200. A drop at Left 141 gives 11 and is ignored.
                        If ((triangle45_2.Top - ctrl.Top <= 10 And triangle45_2.Top - ctrl.Top >= -10) And (triangle45_2.Left - (ctrl.Left + 30) <= 10 And triangle45_2.Left - (ctrl.Left + 30) >= -10)) Then
                            ' Only codes 1 and 4 on the neighbour's right edge are accepted. Any
                            ' other code within snap range sends the tile back to triangle45_1's
                            ' position and leaves before the overlap check, the window and the
                            ' counter.
                            If (couleur = 1 Or couleur = 4) Then
                                chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                ' chiffrage runs on the same edge name, and its result is picked
                                ' up from chiffred and kept as chiffre2d for the first operand
                                ' pair.
                                chiffrage()
                                chiffre2d = chiffred
                                ' After snapping, the tile is disabled, so it passes the Enabled =
                                ' False tests these scans use. The loops keep going with the
                                ' snapped position, so a later candidate in range can still move
                                ' the tile again or reject it.
                                triangle45_2.Top = ctrl.Top
                                triangle45_2.Left = ctrl.Left + 30
                                triangle45_2.Enabled = False
                                trg1 = 1
                            Else
                                triangle45_2.Top = triangle45_1.Top
                                triangle45_2.Left = triangle45_1.Left
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next
        Next

        'recherche triangle 1 d
        If trg1 = 1 Then

            ' Second edge for layout 1 is a locked tile exactly 30 px to the right at the same
            ' Top. No tolerance is used because the tile has just been snapped to its left
            ' neighbour, so a right neighbour on the same grid lines up to the pixel.
            For c = 1 To 61 Step 1

                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If (ctrl2.Name = triangle2) And (ctrl2.Enabled = False) Then
                            ' The right neighbour touches this tile with its left edge, hence the
                            ' "g" suffix on the colour name.
                            couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                            couleur_triangle()
                            If (triangle45_2.Left + 30 = ctrl2.Left And triangle45_2.Top = ctrl2.Top) Then
                                ' Codes 2 and 4 match here. A mismatch returns the tile,
                                ' re-enables it so it can be dragged again, and leaves, so neither
                                ' the window nor the counter is reached even though trg1 is
                                ' already 1.
                                If (couleur = 2 Or couleur = 4) Then
                                    chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                    chiffrage()
                                    ' chiffre3g feeds the second operand pair of the window.
                                    chiffre3g = chiffreg
                                    trd1 = 1
                                Else
                                    triangle45_2.Top = triangle45_1.Top
                                    triangle45_2.Left = triangle45_1.Left
                                    triangle45_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If


        'recherche triangle1 h
        If trg1 = 1 Then
            ' Third edge for layout 1 is a locked tile whose Top is exactly 53 px above the tile's
            ' Top, with the same Left; a tile at Top 200 needs a neighbour at Top 147. That
            ' neighbour's bottom edge ("b") is read.
            For f = 1 To 61 Step 1

                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If (ctrl3.Name = triangle3) And (ctrl3.Enabled = False) Then
                            couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                            couleur_triangle()
                            If (triangle45_2.Top - ctrl3.Top - 53 = 0 And triangle45_2.Left - ctrl3.Left = 0) Then
                                ' Every code from 1 to 4 is accepted on this edge; only a code
                                ' outside that range reaches the return below.
                                If (couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4) Then
                                    chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                    chiffrage()
                                    ' chiffre4b is written by both layout 1 and layout 2 and
                                    ' supplies the third operand pair.
                                    chiffre4b = chiffreb
                                    trh1 = 1
                                Else
                                    triangle45_2.Top = triangle45_1.Top
                                    triangle45_2.Left = triangle45_1.Left
                                    triangle45_2.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next

                Next
            Next
        End If

        ' The overlap check runs whether or not layout 1 snapped. Any locked tile with an even
        ' suffix (_2, _4 or _6) at exactly the tile's Top and Left undoes the drop. The name test
        ' is needed because triangle45_2 itself falls in this scan and, once snapped, is locked at
        ' its own position.
        For h = 1 To 61 Step 1

            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If (ctrl4.Name = triangle4) And (ctrl4.Enabled = False) Then

                        If (triangle45_2.Top = ctrl4.Top And triangle45_2.Left = ctrl4.Left And ctrl4.Name <> "triangle45_2") Then
                            ' Enabled is restored so the tile can be dragged again. Leaving here
                            ' also skips the later layouts, the window and the counter.
                            triangle45_2.Enabled = True
                            triangle45_2.Top = triangle45_1.Top
                            triangle45_2.Left = triangle45_1.Left
                            triangle45_2.Enabled = True

                            Exit Sub
                        End If
                    End If
                Next

            Next
        Next


        ' The window is built only when layout 1 snapped and no check above left early. Show is
        ' called first, and the fields are then filled on the open window.
        If (trg1 = 1) Then
            Dim calc As New calculseul
            calc.Show()

            ' operation picks what signe1 shows: 1 writes "+", 2 "-", 3 "x" and 4 ":". For any
            ' other value, none of this pair's boxes are set here.
            If (operation = 1) Then
                ' Addition keeps the neighbour's number first.
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"

            ElseIf (operation = 2) Then
                ' Subtraction and division put the larger number first. For example, chiffre2d = 5
                ' against chiffre1g = 2 shows 5 and 2, while chiffre2d = 1 shows 2 and 1. On a tie
                ' the Else branch puts the tile's own number first.
                If (chiffre2d > chiffre1g) Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "-"
            ElseIf (operation = 3) Then
                ' Int(2 * Rnd() + 1) is always 1 or 2 because Rnd returns a value from 0 up to but
                ' not including 1. For example, Rnd = 0.73 gives Int(2.46) = 2, which puts the
                ' tile's own number first. Randomize without an argument reseeds from the system
                ' timer before each draw.
                Randomize()
                mul = (Int(2 * Rnd() + 1))
                If (mul = 1) Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "x"
            ElseIf (operation = 4) Then
                If (chiffre2d > chiffre1g) Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"
            End If

            ' The second pair is filled only when the right neighbour matched. It follows the same
            ' operator rules, with the neighbour's chiffre3g set against the tile's chiffre1d = 8.
            If (trd1 = 1) Then
                If (operation = 1) Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"

                ElseIf (operation = 2) Then
                    ' Example: chiffre3g = 3 is not greater than 8, so the Else branch shows 8
                    ' first.
                    If (chiffre3g > chiffre1d) Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = (Int(2 * Rnd() + 1))
                    If (mul = 1) Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "x"
                ElseIf (operation = 4) Then
                    If (chiffre3g > chiffre1d) Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = ":"
                End If
            End If

            ' The third pair sets the upper neighbour's bottom number chiffre4b against the tile's
            ' top number chiffre1h = 2, under the same operator rules.
            If (trh1 = 1) Then
                If (operation = 1) Then
                    calc.chiffre5.Text = chiffre4b
                    calc.chiffre6.Text = chiffre1h
                    calc.signe3.Text = "+"

                ElseIf (operation = 2) Then
                    If (chiffre4b > chiffre1h) Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = (Int(2 * Rnd() + 1))
                    If (mul = 1) Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = "x"
                ElseIf (operation = 4) Then
                    If (chiffre4b > chiffre1h) Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = ":"
                End If
            End If

            ' A missing neighbour's pair is marked with "/" and its result box is disabled, so
            ' that box cannot take input.
            If (trd1 = 0) Then
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False
            End If
            If (trh1 = 0) Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False
            End If
            ' total is blanked only when both optional pairs are missing. The first pair is always
            ' present because this block requires trg1 = 1.
            If (trd1 = 0 And trh1 = 0) Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of each filled pair get nombrechiffre
            ' followed by " x": m1 and m2 always, and m3 to m6 only with their neighbours. For
            ' example, nombrechiffre = 3 writes "3 x".
            If (chiffremultiple = 1) Then
                calc.m1.Text = nombrechiffre & " x"
                calc.m2.Text = nombrechiffre & " x"
                If (trd1 = 1) Then
                    calc.m3.Text = nombrechiffre & " x"
                    calc.m4.Text = nombrechiffre & " x"
                End If
                If (trh1 = 1) Then
                    calc.m5.Text = nombrechiffre & " x"
                    calc.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If


        ' Layout 2 is tried only if layout 1 found no left neighbour. Here the locked tile is to
        ' the right, and the tile snaps 30 px to its left.
        If (trg1 = 0) Then
            'triangle de gauche trg2
            For a = 1 To 61 Step 1

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If (ctrl.Name = triangle) And (ctrl.Enabled = False) And (triangle45_2.Top < socle1.Top - triangle1_1.Height) Then

                            ' The right neighbour touches this tile with its left edge, so its "g"
                            ' colour is read; codes 2 and 4 are accepted below.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                            couleur_triangle()
                            ' The same ±10 px window, now centred 30 px left of the candidate. For
                            ' a candidate at Left 200, Top 100, a drop at Left 165, Top 108 gives
                            ' -5 and 8 and snaps to Left 170, Top 100.
                            If ((triangle45_2.Top - ctrl.Top <= 10 And triangle45_2.Top - ctrl.Top >= -10) And (triangle45_2.Left - (ctrl.Left - 30) <= 10 And triangle45_2.Left - (ctrl.Left - 30) >= -10)) Then
                                If (couleur = 2 Or couleur = 4) Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                    chiffrage()
                                    ' chiffre2g becomes the neighbour's operand in the first pair.
                                    chiffre2g = chiffreg
                                    triangle45_2.Top = ctrl.Top
                                    triangle45_2.Left = ctrl.Left - 30
                                    triangle45_2.Enabled = False
                                    trg2 = 1
                                    ' gauche is set only by this layout and is not cleared
                                    ' anywhere in this handler, so a 1 stays after later releases.
                                    gauche = 1
                                Else
                                    triangle45_2.Top = triangle45_1.Top
                                    triangle45_2.Left = triangle45_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next


            ' Second edge for layout 2 is on the opposite side: a locked tile exactly 30 px to the
            ' left, whose right ("d") edge must carry code 1 or 4. Its number becomes chiffre3d,
            ' paired with the tile's chiffre1g.
            If (trg2 = 1) Then
                'triangle de gauche trd2
                For c = 1 To 61 Step 1

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If (ctrl2.Name = triangle2) And (ctrl2.Enabled = False) Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                couleur_triangle()
                                If (triangle45_2.Left - 30 = ctrl2.Left And triangle45_2.Top = ctrl2.Top) Then
                                    If (couleur = 1 Or couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                        chiffrage()
                                        chiffre3d = chiffred
                                        trd2 = 1
                                    Else
                                        triangle45_2.Top = triangle45_1.Top
                                        triangle45_2.Left = triangle45_1.Left
                                        triangle45_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If


            ' Third edge for layout 2 matches layout 1's: the tile exactly 53 px below a locked
            ' tile with the same Left, any code from 1 to 4, and the number stored in chiffre4b.
            If (trg2 = 1) Then
                'triangle de gauche trh2
                For f = 1 To 61 Step 1

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If (ctrl3.Name = triangle3) And (ctrl3.Enabled = False) Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If (triangle45_2.Top - ctrl3.Top - 53 = 0 And triangle45_2.Left - ctrl3.Left = 0) Then
                                    If (couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh2 = 1
                                    Else
                                        triangle45_2.Top = triangle45_1.Top
                                        triangle45_2.Left = triangle45_1.Left
                                        triangle45_2.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' Layout 2 repeats the overlap test with its own snapped position. The first test
            ' above ran with the unsnapped position, because layout 1 moved nothing.
            For h = 1 To 61 Step 1

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If (ctrl4.Name = triangle4) And (ctrl4.Enabled = False) Then

                            If (triangle45_2.Top = ctrl4.Top And triangle45_2.Left = ctrl4.Left And ctrl4.Name <> "triangle45_2") Then
                                triangle45_2.Enabled = True
                                triangle45_2.Top = triangle45_1.Top
                                triangle45_2.Left = triangle45_1.Left
                                triangle45_2.Enabled = True

                                Exit Sub
                            End If
                        End If
                    Next

                Next
            Next





            ' The first pair for layout 2 is chiffre2g against the tile's right number chiffre1d =
            ' 8, because the neighbour touches the tile's right edge.
            If (trg2 = 1) Then
                Dim calc As New calculseul
                calc.Show()

                If (operation = 1) Then
                    calc.chiffre1.Text = chiffre2g
                    calc.chiffre2.Text = chiffre1d
                    calc.signe1.Text = "+"

                ElseIf (operation = 2) Then
                    ' Example: chiffre2g = 9 against 8 shows 9 first, while chiffre2g = 4 falls to
                    ' the Else branch and shows 8 first.
                    If (chiffre2g > chiffre1d) Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = (Int(2 * Rnd() + 1))
                    If (mul = 1) Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "x"
                ElseIf (operation = 4) Then
                    If (chiffre2g > chiffre1d) Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = ":"
                End If

                ' The second pair here sets the left neighbour's chiffre3d against the tile's left
                ' number chiffre1g = 2.
                If (trd2 = 1) Then
                    If (operation = 1) Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"

                    ElseIf (operation = 2) Then
                        If (chiffre3d > chiffre1g) Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = (Int(2 * Rnd() + 1))
                        If (mul = 1) Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"
                    ElseIf (operation = 4) Then
                        If (chiffre3d > chiffre1g) Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"
                    End If
                End If


                ' The third pair matches layout 1's, reading chiffre4b against chiffre1h.
                If (trh2 = 1) Then
                    If (operation = 1) Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                        calc.signe3.Text = "+"

                    ElseIf (operation = 2) Then
                        If (chiffre4b > chiffre1h) Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h
                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b
                        End If
                        calc.signe3.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = (Int(2 * Rnd() + 1))
                        If (mul = 1) Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h
                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b
                        End If
                        calc.signe3.Text = "x"
                    ElseIf (operation = 4) Then
                        If (chiffre4b > chiffre1h) Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h
                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b
                        End If
                        calc.signe3.Text = ":"
                    End If
                End If

                ' Same "/" marking and disabling as in layout 1, keyed on this layout's d and h
                ' flags.
                If (trd2 = 0) Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If (trh2 = 0) Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If
                If (trd2 = 0 And trh2 = 0) Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If

                ' The m labels follow the same rule as in layout 1, keyed on trd2 and trh2.
                If (chiffremultiple = 1) Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If (trd2 = 1) Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If (trh2 = 1) Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If


        ' Layout 3 is tried only if neither side snapped. The locked tile must be above, and the
        ' tile snaps 53 px under it.
        If (trg1 = 0 And trg2 = 0) Then
            'triangle de gauche trg3
            For a = 1 To 61 Step 1

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If (ctrl.Name = triangle) And (ctrl.Enabled = False) And (triangle45_2.Top < socle1.Top - triangle1_1.Height) Then

                            ' The upper neighbour touches this tile with its bottom edge, and
                            ' every code from 1 to 4 is accepted.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                            couleur_triangle()
                            ' The window is ±10 px around the spot 53 px below the candidate with
                            ' the same Left. For a candidate at Top 100, Left 60, a drop at Top
                            ' 160, Left 55 gives 7 and -5 and snaps to Top 153, Left 60.
                            If ((triangle45_2.Top - ctrl.Top - 53 <= 10 And triangle45_2.Top - ctrl.Top - 53 >= -10) And (triangle45_2.Left - ctrl.Left <= 10 And triangle45_2.Left - ctrl.Left >= -10)) Then
                                If (couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4) Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                    chiffrage()
                                    ' chiffre2b holds the upper neighbour's number for the first
                                    ' pair.
                                    chiffre2b = chiffreb
                                    triangle45_2.Top = ctrl.Top + 53
                                    triangle45_2.Left = ctrl.Left
                                    triangle45_2.Enabled = False
                                    trg3 = 1
                                Else
                                    triangle45_2.Top = triangle45_1.Top
                                    triangle45_2.Left = triangle45_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            'triangle de gauche trd3
            If (trg3 = 1) Then

                ' With the tile under its upper neighbour, a left neighbour is sought exactly 30
                ' px to the left at the same Top. Its right edge needs code 1 or 4, and its number
                ' goes to chiffre3d.
                For c = 1 To 61 Step 1

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If (ctrl2.Name = triangle2) And (ctrl2.Enabled = False) Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                couleur_triangle()
                                If (triangle45_2.Left - 30 = ctrl2.Left And triangle45_2.Top = ctrl2.Top) Then
                                    If (couleur = 1 Or couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                        chiffrage()
                                        chiffre3d = chiffred
                                        trd3 = 1
                                    Else
                                        triangle45_2.Top = triangle45_1.Top
                                        triangle45_2.Left = triangle45_1.Left
                                        triangle45_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            If (trg3 = 1) Then
                'triangle de gauche trh3
                For f = 1 To 61 Step 1

                    ' The third edge for layout 3 is a right neighbour exactly 30 px to the right.
                    ' Its left edge needs code 2 or 4, and its number goes to chiffre4g, so here
                    ' the h flag marks a side neighbour rather than one above.
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If (ctrl3.Name = triangle3) And (ctrl3.Enabled = False) Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                couleur_triangle()
                                If (triangle45_2.Left + 30 = ctrl3.Left And triangle45_2.Top = ctrl3.Top) Then
                                    If (couleur = 2 Or couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                        chiffrage()
                                        chiffre4g = chiffreg
                                        trh3 = 1
                                    Else
                                        triangle45_2.Top = triangle45_1.Top
                                        triangle45_2.Left = triangle45_1.Left
                                        triangle45_2.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' The overlap test runs again, now with the position snapped under the upper
            ' neighbour.
            For h = 1 To 61 Step 1

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If (ctrl4.Name = triangle4) And (ctrl4.Enabled = False) Then

                            If (triangle45_2.Top = ctrl4.Top And triangle45_2.Left = ctrl4.Left And ctrl4.Name <> "triangle45_2") Then
                                triangle45_2.Enabled = True
                                triangle45_2.Top = triangle45_1.Top
                                triangle45_2.Left = triangle45_1.Left
                                triangle45_2.Enabled = True

                                Exit Sub
                            End If
                        End If
                    Next

                Next
            Next


            ' The first pair is chiffre2b against the tile's top number chiffre1h = 2, with the
            ' same operator rules as the other layouts.
            If (trg3 = 1) Then
                Dim calc As New calculseul
                calc.Show()

                If (operation = 1) Then
                    calc.chiffre1.Text = chiffre2b
                    calc.chiffre2.Text = chiffre1h
                    calc.signe1.Text = "+"

                ElseIf (operation = 2) Then
                    If (chiffre2b > chiffre1h) Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If
                    calc.signe1.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = (Int(2 * Rnd() + 1))
                    If (mul = 1) Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If
                    calc.signe1.Text = "x"
                ElseIf (operation = 4) Then
                    If (chiffre2b > chiffre1h) Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If
                    calc.signe1.Text = ":"
                End If

                ' The second pair is the left neighbour's chiffre3d against chiffre1g, as in
                ' layout 2.
                If (trd3 = 1) Then
                    If (operation = 1) Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"

                    ElseIf (operation = 2) Then
                        If (chiffre3d > chiffre1g) Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = (Int(2 * Rnd() + 1))
                        If (mul = 1) Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"
                    ElseIf (operation = 4) Then
                        If (chiffre3d > chiffre1g) Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"
                    End If
                End If


                ' The third pair is the right neighbour's chiffre4g against the tile's right
                ' number chiffre1d = 8.
                If (trh3 = 1) Then
                    If (operation = 1) Then
                        calc.chiffre5.Text = chiffre4g
                        calc.chiffre6.Text = chiffre1d
                        calc.signe3.Text = "+"

                    ElseIf (operation = 2) Then
                        If (chiffre4g > chiffre1d) Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = (Int(2 * Rnd() + 1))
                        If (mul = 1) Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = "x"
                    ElseIf (operation = 4) Then
                        If (chiffre4g > chiffre1d) Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = ":"
                    End If
                End If

                ' Same "/" marking for missing neighbours, keyed on trd3 and trh3.
                If (trd3 = 0) Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If (trh3 = 0) Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If
                If (trd3 = 0 And trh3 = 0) Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If

                If (chiffremultiple = 1) Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If (trd3 = 1) Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If (trh3 = 1) Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' If no layout snapped, the tile goes back to triangle45_1's position. It stays enabled,
        ' because only a snap disables it.
        If (trg1 = 0 And trg2 = 0 And trg3 = 0) Then
            triangle45_2.Top = triangle45_1.Top
            triangle45_2.Left = triangle45_1.Left

        End If

        ' The counter rises only after a snap that passed every colour and overlap check, because
        ' each failure leaves earlier; compteur then shows the new value.
        If (trg1 = 1 Or trg2 = 1 Or trg3 = 1) Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
