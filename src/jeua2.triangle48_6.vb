' Handles dropping the triangle48_6 piece on the board in Panel1. On release it tries to snap the
' piece beside an already placed piece: first on its right, then on its left, then below it. A
' drop is rejected when touching colours do not match or the spot is taken. After a snap it looks
' for the other neighbours the piece now touches and opens a calculseul window with one operation
' per matched pair of side numbers, set by the shared operation, chiffremultiple and nombrechiffre
' values. Shared trg/trd/trh flags carry which pairs matched from the search loops to the
' window-filling code, and a successful drop bumps the piece counter.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle48_6. Its effects are on shared form
    ''' fields and controls: the piece's Top, Left and Enabled, the trg/trd/trh flags and the
    ''' chiffre values. It also creates a new calculseul window for each successful drop. A colour
    ''' mismatch or an occupied spot ends with Exit Sub, so no window opens and the counter is not
    ''' bumped.
    ''' </summary>
    Private Sub triangle48_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle48_6.MouseUpEvent
        ' The right button swaps which of the two pieces is shown, with triangle48_1 brought to
        ' the front. The handler leaves here, so the placement checks below do not run for the now
        ' hidden triangle48_6.
        If e.button = 2 Then
            triangle48_6.Visible = False
            triangle48_1.Visible = True
            triangle48_1.BringToFront()
            Exit Sub
        End If

        ' _mouseDown is cleared only for the left button; a button value other than 1 or 2 still
        ' runs all the placement checks below without clearing it.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine flags are shared fields, so they are reset on every drop; otherwise a match
        ' left from an earlier drop would make this one look snapped. trg1, trg2 and trg3 mark
        ' which placement succeeded (right of, left of, below a placed piece), and the trd and trh
        ' flags mark extra neighbours found after that placement.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The piece's own side numbers: 2 on its g side, 4 on its d side and 7 on its h side. Each
        ' one is paired with the facing side of a neighbour when the calculation window is filled.
        chiffre1g = 2
        chiffre1d = 4
        chiffre1h = 7

        ' Placement to the right: builds every name triangleA_B with A from 1 to 61 and odd B (1,
        ' 3, 5), 183 names in all, and looks each one up in Panel1 by name. In this handler the
        ' even-numbered names are used only by the occupancy checks.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                ' Panel1.Controls is walked in full for every generated name, so each name costs
                ' one pass over the panel.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is one already fixed on the board. The height test
                        ' allows snapping only while the piece is higher than one piece height
                        ' above socle1's top.
                        If ctrl.Enabled = False And triangle48_6.Top < socle1.Top - triangle1_1.Height Then
                            'positionnement du calcul maison
                            couleur1 = "coul" & Mid$(triangle, 9, 12) & "d"
                            ' couleur is read straight after this call, so couleur_triangle has to
                            ' leave in couleur the value for the key now in couleur1.
                            couleur_triangle()
                            ' Accepts the drop when the piece is within 10 pixels on both axes of
                            ' the slot 30 pixels right of the placed piece. Example: placed piece
                            ' at Top 100, Left 200, piece dropped at Top 106, Left 222. Then
                            ' 106-100=6 and 222-230=-8 are both in range, so it snaps to Top 100,
                            ' Left 230.
                            If triangle48_6.Top - ctrl.Top <= 10 And triangle48_6.Top - ctrl.Top >= -10 And triangle48_6.Left - (ctrl.Left + 30) <= 10 And triangle48_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' On a d side any couleur from 1 to 4 is accepted. Any other value
                                ' sends the piece back onto triangle48_1's position and ends the
                                ' handler.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffrage works from the same key, and its result is read
                                    ' from chiffred. That becomes the neighbour's number facing
                                    ' this piece's g side (chiffre1g).
                                    chiffre = "coul" & Mid$(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snaps to the exact slot so that the later neighbour and
                                    ' occupancy tests, which compare positions for equality, line
                                    ' up.
                                    triangle48_6.Top = ctrl.Top
                                    triangle48_6.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, the same mark the loops
                                    ' use to recognise pieces already on the board.
                                    triangle48_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The piece was not disabled on this path, so it stays movable
                                    ' after being sent back.
                                    triangle48_6.Top = triangle48_1.Top
                                    triangle48_6.Left = triangle48_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'pour le calcul de droite
        If trg1 = 1 Then
            ' Once snapped, looks for a placed piece exactly 30 pixels to the right at the same
            ' Top. Exact equality works here because the snap put this piece on the slot grid.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Suffix g: the right neighbour's left side faces this piece's d
                                ' side, whose number is chiffre1d.
                                couleur1 = "coul" & Mid$(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle48_6.Left + 30 = ctrl2.Left And triangle48_6.Top = ctrl2.Top Then
                                    ' Only couleur 1 or 4 is accepted, a narrower set than on a d
                                    ' side. A mismatch moves the piece back and re-enables it,
                                    ' since it was disabled when snapped. It exits before the
                                    ' window and counter code even though trg1 is still 1.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds row 2 of the calculation window, and
                                        ' trd1 switches that row on.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle48_6.Top = triangle48_1.Top
                                        triangle48_6.Left = triangle48_1.Left
                                        triangle48_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '---------------heureux
        If trg1 = 1 Then
            ' Looks for a placed piece 53 pixels higher at the same Left, using that piece's b
            ' side against this piece's h side (chiffre1h).
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid$(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle48_6.Top - 53 = ctrl3.Top And triangle48_6.Left = ctrl3.Left Then
                                    ' Only couleur 3 or 4 matches a b side. The number goes to
                                    ' chiffre4b for row 3, gated by trh1, and a mismatch sends the
                                    ' piece back as above.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle48_6.Top = triangle48_1.Top
                                        triangle48_6.Left = triangle48_1.Left
                                        triangle48_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Occupancy check, run whether or not the piece snapped. It walks the even-numbered names
        ' triangleH_2/4/6 and rejects the drop if a placed one sits at exactly the same Top and
        ' Left.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            'Calcul maison
                            If triangle48_6.Top = ctrl4.Top And triangle48_6.Left = ctrl4.Left And ctrl4.Name <> "triangle48_6" Then
                                triangle48_6.Enabled = True
                                triangle48_6.Top = triangle48_1.Top
                                triangle48_6.Left = triangle48_1.Left
                                triangle48_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Builds the window for a right-side placement. Row 1 uses chiffre1/chiffre2 with signe1,
        ' row 2 uses chiffre3/chiffre4 with signe2, and row 3 uses chiffre5/chiffre6 with signe3.
        If trg1 = 1 Then
            'vu la difference entr $Operation 
            'l operation de gauche (Calculseul) recoit les elements voulues
            Dim calcul As New calculseul
            ' A fresh calculseul is created and shown for each successful drop, then its labels
            ' are filled.
            calcul.Show()
            'POUR L ADDITION
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

                'pour la soustaction
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value by the > comparison first: with chiffre2d 9
                ' and chiffre1g 2 the row reads 9 - 2. On a tie the Else order is used, which
                ' shows the same two numbers.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"


                'pour la multipllication
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer, and Int(2 * Rnd + 1) gives 1 or 2
                ' because Rnd is below 1. For Rnd 0.7 it is Int(2.4) = 2, which puts chiffre1g
                ' first; only the displayed order changes.
                Randomize()
                mul = Int(2 * Rnd + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"


                'pour la division
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, so the first number
                ' shown is never the smaller one by that comparison.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            '--------------------------------------------------------------------------
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                    '*********************************************************************
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d

                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g

                    End If
                    calcul.signe2.Text = "-"
                    '*******************************************************************************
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
                    '*********************************************************************************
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
            '------------------------------------------------------------------------------------------------------
            If trh1 = 1 Then
                ' Row 3 pairs the upper neighbour's b number with this piece's h number, again
                ' with the same ordering rules.
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"
                    '*********************************************************************
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "-"
                    '*******************************************************************************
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
                    '*********************************************************************************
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

            ' A row with no matched neighbour shows "/" in its operands and result, and its result
            ' box is disabled so it cannot be filled in.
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
            ' With only row 1 active the total box is disabled too; with at least one more row it
            ' stays open.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            '****************************************************************************
            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, each active operand gets a multiplier prefix from
                ' nombrechiffre, so 3 gives "3 x". Rows 2 and 3 get it only when their neighbour
                ' matched.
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

        'POUR LA GAUCHE
        '-------------------------sa sers à verifier si l'on click sur le triangle gauche-----------
        If trg1 = 0 Then
            ' Placement to the left, tried only when the right-side placement did not snap. It
            ' uses the same scan, but the slot is 30 pixels left of the placed piece, whose g side
            ' faces this piece's d side (chiffre1d).
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle48_6.Top < socle1.Top - triangle1_1.Height Then
                                'positionnement du calcul maison
                                couleur1 = "coul" & Mid$(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same 10-pixel window as before, centred on ctrl.Left - 30.
                                ' Example: placed piece at Left 200, piece at Left 175 gives
                                ' 175-170=5, in range, so it snaps to Left 170.
                                If triangle48_6.Top - ctrl.Top <= 10 And triangle48_6.Top - ctrl.Top >= -10 And triangle48_6.Left - (ctrl.Left - 30) <= 10 And triangle48_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' As for any g side, only couleur 1 or 4 is accepted; anything
                                    ' else sends the piece back before it is disabled.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle48_6.Top = ctrl.Top
                                        triangle48_6.Left = ctrl.Left - 30
                                        triangle48_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 here and is not reset anywhere in
                                        ' this handler.
                                        gauche = 1
                                    Else
                                        triangle48_6.Top = triangle48_1.Top
                                        triangle48_6.Left = triangle48_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'pour le calcul de droite
            If trg2 = 1 Then
                ' Neighbour exactly 30 pixels to the left: its d side faces this piece's g side
                ' (chiffre1g), and any couleur from 1 to 4 is accepted.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle48_6.Left - 30 = ctrl2.Left And triangle48_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle48_6.Top = triangle48_1.Top
                                            triangle48_6.Left = triangle48_1.Left
                                            triangle48_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '---------------heureux
            If trg2 = 1 Then
                ' Upper neighbour, with the same position test, colour set, chiffre4b slot and
                ' rejection path as in the right-side placement.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle48_6.Top - 53 = ctrl3.Top And triangle48_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else

                                            triangle48_6.Top = triangle48_1.Top
                                            triangle48_6.Left = triangle48_1.Left
                                            triangle48_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If



            ' Same occupancy check as before, with the same reason for excluding triangle48_6's
            ' own name.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle48_6.Top = ctrl4.Top And triangle48_6.Left = ctrl4.Left And ctrl4.Name <> "triangle48_6" Then
                                    triangle48_6.Enabled = True
                                    triangle48_6.Top = triangle48_1.Top
                                    triangle48_6.Left = triangle48_1.Left
                                    triangle48_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Window for a left-side placement: row 1 is chiffre2g against chiffre1d, row 2 is
            ' chiffre3d against chiffre1g, and row 3 is chiffre4b against chiffre1h. Ordering
            ' rules for each operation match the right-side window.
            If trg2 = 1 Then
                'vu la difference entr $Operation 
                'l operation de gauche (Calculseul) recoit les elements voulues
                Dim calcul2 As New calculseul
                calcul2.Show()
                'POUR L ADDITION
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"

                    'pour la soustaction
                ElseIf operation = 2 Then
                    ' The larger of chiffre2g and chiffre1d by the > comparison goes first, as in
                    ' the other windows.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"


                    'pour la multipllication
                ElseIf operation = 3 Then
                    Randomize()
                    ' Random order for multiplication, drawn the same way as before.
                    mul = Int(2 * Rnd + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "x"


                    'pour la division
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

                '--------------------------------------------------------------------------
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                        '*********************************************************************
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                        '*******************************************************************************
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
                        '*********************************************************************************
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

                '------------------------------------------------------------------------------------------------------
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"
                        '*********************************************************************
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "-"
                        '*******************************************************************************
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
                        '*********************************************************************************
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
                ' Same placeholder and disabling rules as the right-side window, driven by trd2
                ' and trh2.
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
                '****************************************************************************
                If chiffremultiple = 1 Then
                    ' Multiplier prefixes follow the same rule, gated by trd2 and trh2.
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


        'POUR LE BAS 
        '-------------------------sa sers à verifier si l'on click sur le triangle gauche-----------
        If trg1 = 0 And trg2 = 0 Then
            ' Placement below, tried only when neither side placement snapped. Example: placed
            ' piece at Top 100 and piece at Top 160 gives 160-100-53=7, in range, so it snaps to
            ' Top 153 at the placed piece's Left.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle48_6.Top < socle1.Top - triangle1_1.Height Then
                                'positionnement du calcul maison
                                couleur1 = "coul" & Mid$(triangle, 9, 12) & "b"
                                couleur_triangle()
                                If triangle48_6.Top - ctrl.Top - 53 <= 10 And triangle48_6.Top - ctrl.Top - 53 >= -10 And triangle48_6.Left - (ctrl.Left) <= 10 And triangle48_6.Left - (ctrl.Left) >= -10 Then
                                    ' Only couleur 3 or 4 is accepted, and the number goes to
                                    ' chiffre2b. A mismatch exits before the piece is disabled, so
                                    ' it stays movable.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid$(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle48_6.Top = ctrl.Top + 53
                                        triangle48_6.Left = ctrl.Left
                                        triangle48_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle48_6.Top = triangle48_1.Top
                                        triangle48_6.Left = triangle48_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then
                ' Left neighbour at exactly Left - 30: its d side faces this piece's g side. The
                ' number is stored in chiffre3d with flag trd3.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle48_6.Left - 30 = ctrl2.Left And triangle48_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle48_6.Top = triangle48_1.Top
                                            triangle48_6.Left = triangle48_1.Left
                                            triangle48_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '---------------heureux
            If trg3 = 1 Then
                ' Right neighbour at exactly Left + 30: its g side faces this piece's d side. In
                ' this placement row 3 holds this right neighbour (chiffre4g, trh3), not an upper
                ' one.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid$(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle48_6.Left + 30 = ctrl3.Left And triangle48_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid$(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else

                                            triangle48_6.Top = triangle48_1.Top
                                            triangle48_6.Left = triangle48_1.Left
                                            triangle48_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Occupancy check for the placement below, with the same self-exclusion.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle48_6.Top = ctrl4.Top And triangle48_6.Left = ctrl4.Left And ctrl4.Name <> "triangle48_6" Then
                                    triangle48_6.Enabled = True
                                    triangle48_6.Top = triangle48_1.Top
                                    triangle48_6.Left = triangle48_1.Left
                                    triangle48_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Window for a placement below: row 1 is chiffre2b against chiffre1h, row 2 is
            ' chiffre3d against chiffre1g, and row 3 is chiffre4g against chiffre1d.
            If trg3 = 1 Then


                'vu la difference entr $Operation 
                'l operation de gauche (Calculseul) recoit les elements voulues
                Dim calcul3 As New calculseul
                calcul3.Show()
                'POUR L ADDITION
                If operation = 1 Then
                    ' Addition shows the upper placed piece's b number first, then this piece's h
                    ' number.
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"

                    'pour la soustaction
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "-"


                    'pour la multipllication
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "x"


                    'pour la division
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
                '--------------------------------------------------------------------------
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                        '*********************************************************************
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g

                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d

                        End If
                        calcul3.signe2.Text = "-"
                        '*******************************************************************************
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
                        '*********************************************************************************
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
                '-----------------------------------------------------------------------------
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"
                        '*********************************************************************
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "-"
                        '*******************************************************************************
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
                        '*********************************************************************************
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

                ' Same placeholders as the other windows, driven by trd3 and trh3.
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
                '****************************************************************************
                If chiffremultiple = 1 Then
                    ' Multiplier prefixes follow the same rule, gated by trd3 and trh3.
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


        '******************************************************************************************
        'si aucun triangle est colle alors ce dernier doit revenir à  sa position initiale
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No placement snapped, so the piece goes back onto triangle48_1's position. None of
            ' the three scans disabled it on this path.
            triangle48_6.Top = triangle48_1.Top
            triangle48_6.Left = triangle48_1.Left
        End If
        ' A set flag here means the drop snapped and passed the colour and occupancy checks, since
        ' those checks exit early. compteurtriangle counts such drops and compteur shows the
        ' count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
