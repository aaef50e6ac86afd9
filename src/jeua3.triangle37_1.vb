' Handles the mouse release on the triangle37_1 tile in Panel1. It tries to snap the tile next to
' an already placed tile whose touching side has an accepted colour code, then opens a calculseul
' form with one calculation row per matched side. There are three tries in fixed order: to the
' right of a tile, to its left, or above it. Each later try runs only while the earlier flags
' (trg1, then trg2) are still 0. A colour mismatch, or landing on an occupied odd-numbered tile,
' sends the tile back to triangle37_2's position and ends the handler. The flags, side values,
' loop counters and the operation, chiffremultiple and nombrechiffre settings all live outside
' this method.
Imports System.Drawing.Text
Imports System.Drawing.Drawing2D
Imports System.Object
Imports System.Data.SqlClient
Imports System.Math

Partial Public Class jeua3
    Inherits Form



    ''' <summary>
    ''' Every path through this handler ends in one of two ways: the tile is snapped and disabled,
    ''' or it is put back at triangle37_2's Top and Left. triangle37_2 itself is only read for its
    ''' position, apart from being shown in the button 2 branch.
    ''' </summary>
    Private Sub triangle37_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle37_1.MouseUpEvent

        ' Button 2 shows the triangle37_2 tile in place of this one. The drop checks below do not
        ' run on triangle37_1.
        If (e.button = 2) Then

            triangle37_1.Visible = False
            triangle37_2.Visible = True
            triangle37_2.BringToFront()
            Exit Sub

        End If

        ' Only a button 1 release clears the drag flag. The rest of the handler runs for any
        ' button other than 2.
        If (e.button = 1) Then _mouseDown = False

        ' All nine flags are reset on every release so results from an earlier drop never carry
        ' over. trgN records that try N snapped the tile; trdN and trhN record a matched second
        ' and third neighbour for that try.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed side values of this tile: 7 on the g side, 4 on the d side and 1 on the b side.
        ' Each is paired in a calculseul row with the value read from the neighbour side it
        ' touches.
        chiffre1g = 7
        chiffre1d = 4
        chiffre1b = 1

        ' Scans the names triangle1_2 to triangle61_6, using only even second numbers (2, 4, 6) as
        ' anchors. The overlap scan further down uses the odd numbers 1, 3 and 5 instead.
        a = 1
        Do While a <= 61
            b = 2

            Do While b <= 6

                triangle = "triangle" + a.ToString + "_" + b.ToString

                ' Each built name is matched by walking every control in Panel1, so a name with no
                ' control is simply skipped. The full scan walks the panel 61 x 3 times.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled tiles count as placed. For this first try, a tile also
                        ' qualifies as an anchor only if its Top is higher than socle1's Top by
                        ' more than one tile height.
                        If (ctrl.Enabled = False) And (ctrl.Top < socle1.Top - triangle1_1.Height) Then

                            ' Mid from position 9 drops the 8-letter prefix "triangle":
                            ' triangle12_4 yields 12_4, so couleur1 becomes coul12_4d. couleur1
                            ' must be set before couleur_triangle is called, and couleur is read
                            ' after it.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d" : couleur_triangle()

                            ' Snap window of plus or minus 10 pixels around the spot 30 pixels
                            ' right of the anchor. With the anchor at Top 100, Left 200 and a drop
                            ' at Top 105, Left 236, the differences are 5 and 6, so the tile snaps
                            ' to Top 100, Left 230.
                            If triangle37_1.Top - ctrl.Top <= 10 And triangle37_1.Top - ctrl.Top >= -10 And triangle37_1.Left - (ctrl.Left + 30) <= 10 And triangle37_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's d side must carry code 1 or 4; code 4 is accepted
                                ' on every side throughout this handler.
                                If (couleur = 1 Or couleur = 4) Then
                                    ' chiffre is set before chiffrage runs and chiffred is read
                                    ' right after it, so this order must be kept.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d" : chiffrage()
                                    chiffre2d = chiffred

                                    triangle37_1.Top = ctrl.Top
                                    triangle37_1.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, which is the same
                                    ' test this handler applies to every other tile.
                                    triangle37_1.Enabled = False
                                    trg1 = 1


                                Else
                                    ' Inside the snap window but with the wrong colour: the tile
                                    ' goes back to triangle37_2's place and the handler ends
                                    ' before any form opens or the counter changes.
                                    triangle37_1.Top = triangle37_2.Top
                                    triangle37_1.Left = triangle37_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

                b = b + 2

            Loop

            a = a + 1

        Loop

        If (trg1 = 1) Then
            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++TRIANGLES +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

            c = 1
            ' Second neighbour for the first try: a disabled even tile exactly 30 pixels to the
            ' right at the same Top. Only an exact match counts here, since the tile now sits on
            ' the anchor's grid.
            Do While c <= 61
                d = 2

                Do While d <= 6

                    triangle2 = "triangle" + c.ToString + "_" + d.ToString

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g" : couleur_triangle()

                                If triangle37_1.Left + 30 = ctrl2.Left And triangle37_1.Top = ctrl2.Top Then
                                    ' That right-hand neighbour's g side must carry code 3 or 4;
                                    ' its value becomes chiffre3g for row 2.
                                    If (couleur = 3 Or couleur = 4) Then

                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g" : chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else

                                        ' A wrong colour here undoes the snap: the tile returns to
                                        ' triangle37_2's place and is re-enabled so it can be
                                        ' dragged again.
                                        triangle37_1.Top = triangle37_2.Top
                                        triangle37_1.Left = triangle37_2.Left
                                        triangle37_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next

                    d = d + 2

                Loop
                c = c + 1
            Loop

        End If


        If trg1 = 1 Then


            f = 1
            ' Third neighbour for the first try: a disabled even tile exactly 53 pixels lower at
            ' the same Left.
            Do While f <= 61
                g = 2

                Do While g <= 6

                    triangle3 = "triangle" + f.ToString + "_" + g.ToString

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h" : couleur_triangle()

                                If triangle37_1.Top + 53 = ctrl3.Top And triangle37_1.Left = ctrl3.Left Then
                                    ' The lower tile's h side must carry code 2 or 4; its value
                                    ' becomes chiffre4h for row 3.
                                    If (couleur = 2 Or couleur = 4) Then

                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h" : chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else

                                        triangle37_1.Top = triangle37_2.Top
                                        triangle37_1.Left = triangle37_2.Left
                                        triangle37_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next

                    g = g + 2

                Loop
                f = f + 1
            Loop
        End If


        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++socles++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        h = 1
        ' Overlap check against disabled odd-numbered tiles (second number 1, 3, 5). Landing
        ' exactly on one of them undoes the placement. This check runs whether or not the first
        ' try snapped.
        Do While h <= 61
            i = 1

            Do While i <= 5

                triangle4 = "triangle" + h.ToString + "_" + i.ToString

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test stops the tile from matching itself: triangle37_1 is
                            ' itself an odd-numbered name, and after a snap it is disabled.
                            If (triangle37_1.Top = ctrl4.Top) And (triangle37_1.Left = ctrl4.Left) And ctrl4.Name <> "triangle37_1" Then

                                triangle37_1.Enabled = True
                                triangle37_1.Top = triangle37_2.Top
                                triangle37_1.Left = triangle37_2.Left
                                triangle37_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

                i = i + 2

            Loop
            h = h + 1
        Loop

        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        If trg1 = 1 Then

            ' A new calculseul form is created and shown before its fields are filled. Each row
            ' holds a neighbour's value and this tile's fixed value for the side they share.
            Dim calcul As calculseul = New calculseul

            calcul.Show()

            ' Row 1 pairs the anchor's d value with this tile's g value (7). For "+" the order is
            ' fixed. For "-" and ":" the larger value goes first: chiffre2d 9 shows 9 - 7, while 3
            ' shows 7 - 3. For "x" the order is random.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with even chance. This picks which operand is shown first.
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
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' Row 2 is filled only when the right-hand neighbour matched. It pairs that
            ' neighbour's g value with this tile's d value (4), using the same ordering rules as
            ' row 1.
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

            ' Row 3 is filled only when the tile below matched. It pairs that tile's h value with
            ' this tile's b value (1).
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"
                End If

            End If

            ' A row with no neighbour shows "/" in both operands and its result box, and that
            ' result box is disabled.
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
            ' When both extra rows are missing, the total box is disabled as well, leaving row 1
            ' as the only calculation to answer.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, both labels of each active row get nombrechiffre followed
            ' by " x". Rows shown as "/" keep their labels unchanged.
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

        '                                                                     ++++++++++++++++++++++++++++++++++++++++++++++
        If trg1 = 0 Then



            ' Second try, run only when the first did not snap. The tile is placed 30 pixels to
            ' the left of an anchor above the socle, and the anchor's g side must face it.
            a = 1
            Do While a <= 61
                b = 2

                Do While b <= 6

                    triangle = "triangle" + a.ToString + "_" + b.ToString

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If (ctrl.Enabled = False) And (ctrl.Top < socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g" : couleur_triangle()

                                ' The window is centred 30 pixels left of the anchor: an anchor at
                                ' Left 200 means a drop Left from 160 to 180 snaps to 170, with
                                ' Top within 10 of the anchor.
                                If triangle37_1.Top - ctrl.Top <= 10 And triangle37_1.Top - ctrl.Top >= -10 And triangle37_1.Left - (ctrl.Left - 30) <= 10 And triangle37_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The anchor's g side must carry code 3 or 4; its value
                                    ' becomes chiffre2g for row 1.
                                    If (couleur = 3 Or couleur = 4) Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g" : chiffrage()
                                        chiffre2g = chiffreg
                                        triangle37_1.Top = ctrl.Top
                                        triangle37_1.Left = ctrl.Left - 30
                                        triangle37_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this try and is not reset at
                                        ' the start of the handler.
                                        gauche = 1
                                    Else
                                        triangle37_1.Top = triangle37_2.Top
                                        triangle37_1.Left = triangle37_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                    b = b + 2

                Loop

                a = a + 1

            Loop


            If trg2 = 1 Then
                '++++++++++++++++++++++++++++++++++++++++++++++++++++++++TRIANGLES +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

                c = 1
                ' After a left-side snap, the tile further left, exactly 30 pixels away at the
                ' same Top, is checked.
                Do While c <= 61
                    d = 2

                    Do While d <= 6

                        triangle2 = "triangle" + c.ToString + "_" + d.ToString

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d" : couleur_triangle()

                                    If triangle37_1.Left - 30 = ctrl2.Left And triangle37_1.Top = ctrl2.Top Then
                                        ' That left-hand neighbour's d side must carry code 1 or
                                        ' 4; its value becomes chiffre3d for row 2.
                                        If (couleur = 1 Or couleur = 4) Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d" : chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else

                                            triangle37_1.Top = triangle37_2.Top
                                            triangle37_1.Left = triangle37_2.Left
                                            triangle37_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If
                        Next

                        d = d + 2

                    Loop
                    c = c + 1
                Loop

            End If


            If trg2 = 1 Then


                f = 1
                ' Same exact check as in the first try for a tile 53 pixels below at the same
                ' Left.
                Do While f <= 61
                    g = 2

                    Do While g <= 6

                        triangle3 = "triangle" + f.ToString + "_" + g.ToString

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h" : couleur_triangle()

                                    If triangle37_1.Top + 53 = ctrl3.Top And triangle37_1.Left = ctrl3.Left Then
                                        ' The lower tile's h side must carry code 2 or 4. It fills
                                        ' the same chiffre4h field the first try uses.
                                        If (couleur = 2 Or couleur = 4) Then

                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h" : chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1

                                        Else

                                            triangle37_1.Top = triangle37_2.Top
                                            triangle37_1.Left = triangle37_2.Left
                                            triangle37_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If
                        Next

                        g = g + 2

                    Loop
                    f = f + 1
                Loop
            End If


            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++socles++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

            h = 1
            ' Overlap check for the left-side position. The earlier check ran before this try
            ' moved the tile, so it could not catch this position.
            Do While h <= 61
                i = 1

                Do While i <= 5

                    triangle4 = "triangle" + h.ToString + "_" + i.ToString

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If (triangle37_1.Top = ctrl4.Top) And (triangle37_1.Left = ctrl4.Left) And ctrl4.Name <> "triangle37_1" Then

                                    triangle37_1.Enabled = True
                                    triangle37_1.Top = triangle37_2.Top
                                    triangle37_1.Left = triangle37_2.Left
                                    triangle37_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                    i = i + 2

                Loop
                h = h + 1
            Loop

            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
            If trg2 = 1 Then

                ' Rows mirror the first try with the sides swapped. Row 1 pairs the anchor's g
                ' value with this tile's d value (4). Row 2 pairs the left neighbour's d value
                ' with this tile's g value (7).
                Dim calcul1 As calculseul = New calculseul

                calcul1.Show()

                If operation = 1 Then
                    calcul1.chiffre1.Text = chiffre2g
                    calcul1.chiffre2.Text = chiffre1d
                    calcul1.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Same 1-or-2 draw as before, picking the operand order for "x".
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = ":"
                End If

                ' Row 2 exists only when the left-hand neighbour matched.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul1.chiffre3.Text = chiffre3d
                        calcul1.chiffre4.Text = chiffre1g
                        calcul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = ":"
                    End If

                End If

                ' Row 3 exists only when the tile 53 pixels below matched, and pairs chiffre4h
                ' with this tile's b value (1).
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                        calcul1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul1.chiffre5.Text = chiffre4h
                            calcul1.chiffre6.Text = chiffre1b
                        Else
                            calcul1.chiffre5.Text = chiffre1b
                            calcul1.chiffre6.Text = chiffre4h
                        End If
                        calcul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul1.chiffre5.Text = chiffre4h
                            calcul1.chiffre6.Text = chiffre1b
                        Else
                            calcul1.chiffre5.Text = chiffre1b
                            calcul1.chiffre6.Text = chiffre4h
                        End If
                        calcul1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul1.chiffre5.Text = chiffre4h
                            calcul1.chiffre6.Text = chiffre1b
                        Else
                            calcul1.chiffre5.Text = chiffre1b
                            calcul1.chiffre6.Text = chiffre4h
                        End If
                        calcul1.signe3.Text = ":"
                    End If

                End If

                ' Missing rows are shown as "/" and disabled, exactly as after the first try.
                If trd2 = 0 Then
                    calcul1.chiffre3.Text = "/"
                    calcul1.chiffre4.Text = "/"
                    calcul1.resultat2.Text = "/"
                    calcul1.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    calcul1.chiffre5.Text = "/"
                    calcul1.chiffre6.Text = "/"
                    calcul1.resultat3.Text = "/"
                    calcul1.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul1.total.Text = "/"
                    calcul1.total.Enabled = False
                End If

                ' The nombrechiffre prefix is applied only to the rows this try filled.
                If chiffremultiple = 1 Then
                    calcul1.m1.Text = nombrechiffre & " x"
                    calcul1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul1.m3.Text = nombrechiffre & " x"
                        calcul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul1.m5.Text = nombrechiffre & " x"
                        calcul1.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If


        End If

        '                                                   +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

        If trg1 = 0 And trg2 = 0 Then

            ' Third try, run only when neither side snap happened. The tile goes directly above an
            ' anchor, at the same Left, and the anchor's h side must face it.
            a = 1
            Do While a <= 61
                b = 2

                Do While b <= 6

                    triangle = "triangle" + a.ToString + "_" + b.ToString

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If (ctrl.Enabled = False) And (ctrl.Top < socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h" : couleur_triangle()

                                ' The +53 moves the target to 53 pixels above the anchor. An
                                ' anchor at Top 300 means a drop Top from 237 to 257, with Left
                                ' within 10 of the anchor's Left, and the tile snaps to Top 247.
                                If triangle37_1.Top - ctrl.Top + 53 <= 10 And triangle37_1.Top - ctrl.Top + 53 >= -10 And triangle37_1.Left - ctrl.Left <= 10 And triangle37_1.Left - ctrl.Left >= -10 Then
                                    ' The anchor's h side must carry code 2 or 4; its value
                                    ' becomes chiffre2h for row 1.
                                    If (couleur = 2 Or couleur = 4) Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h" : chiffrage()
                                        chiffre2h = chiffreh
                                        triangle37_1.Top = ctrl.Top - 53
                                        triangle37_1.Left = ctrl.Left
                                        triangle37_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle37_1.Top = triangle37_2.Top
                                        triangle37_1.Left = triangle37_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                    b = b + 2

                Loop

                a = a + 1

            Loop


            If trg3 = 1 Then
                '++++++++++++++++++++++++++++++++++++++++++++++++++++++++TRIANGLES +++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

                c = 1
                ' After snapping above, the tile exactly 30 pixels to the left at the same Top is
                ' checked.
                Do While c <= 61
                    d = 2

                    Do While d <= 6

                        triangle2 = "triangle" + c.ToString + "_" + d.ToString

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d" : couleur_triangle()

                                    If triangle37_1.Left - 30 = ctrl2.Left And triangle37_1.Top = ctrl2.Top Then
                                        ' That left-hand neighbour's d side must carry code 1 or
                                        ' 4; its value becomes chiffre3d for row 2.
                                        If (couleur = 1 Or couleur = 4) Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d" : chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else

                                            triangle37_1.Top = triangle37_2.Top
                                            triangle37_1.Left = triangle37_2.Left
                                            triangle37_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If
                        Next

                        d = d + 2

                    Loop
                    c = c + 1
                Loop

            End If

            If trg3 = 1 Then


                f = 1
                ' A disabled even tile exactly 30 pixels to the right at the same Top must show g
                ' code 3 or 4. Otherwise the placement is undone.
                Do While f <= 61
                    g = 2

                    Do While g <= 6

                        triangle3 = "triangle" + f.ToString + "_" + g.ToString

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g" : couleur_triangle()

                                    If triangle37_1.Left + 30 = ctrl3.Left And triangle37_1.Top = ctrl3.Top Then
                                        If (couleur = 3 Or couleur = 4) Then

                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g" : chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1

                                        Else

                                            triangle37_1.Top = triangle37_2.Top
                                            triangle37_1.Left = triangle37_2.Left
                                            triangle37_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If
                        Next

                        g = g + 2

                    Loop
                    f = f + 1
                Loop
            End If


            '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++socles++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++

            h = 1
            ' Overlap check for the position above the anchor, with the same rules as the two
            ' earlier checks.
            Do While h <= 61
                i = 1

                Do While i <= 5

                    triangle4 = "triangle" + h.ToString + "_" + i.ToString

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If (triangle37_1.Top = ctrl4.Top) And (triangle37_1.Left = ctrl4.Left) And ctrl4.Name <> "triangle37_1" Then

                                    triangle37_1.Enabled = True
                                    triangle37_1.Top = triangle37_2.Top
                                    triangle37_1.Left = triangle37_2.Left
                                    triangle37_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                    i = i + 2

                Loop
                h = h + 1
            Loop


            If trg3 = 1 Then

                ' Row 1 pairs the lower anchor's h value with this tile's b value (1). Row 2 pairs
                ' the left neighbour's d value with this tile's g value (7).
                Dim calcul2 As calculseul = New calculseul

                calcul2.Show()


                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2h
                    calcul2.chiffre2.Text = chiffre1b
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul2.chiffre1.Text = chiffre2h
                        calcul2.chiffre2.Text = chiffre1b
                    Else
                        calcul2.chiffre1.Text = chiffre1b
                        calcul2.chiffre2.Text = chiffre2h
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' Same 1-or-2 draw as before, picking the operand order for "x".
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2h
                        calcul2.chiffre2.Text = chiffre1b
                    Else
                        calcul2.chiffre1.Text = chiffre1b
                        calcul2.chiffre2.Text = chiffre2h
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul2.chiffre1.Text = chiffre2h
                        calcul2.chiffre2.Text = chiffre1b
                    Else
                        calcul2.chiffre1.Text = chiffre1b
                        calcul2.chiffre2.Text = chiffre2h
                    End If
                    calcul2.signe1.Text = ":"
                End If

                ' Row 2 is filled only when trd3 is 1.
                If trd3 = 1 Then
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
                        mul = Int((2 * Rnd()) + 1)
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

                ' Row 3 is filled only when trh3 is 1, using chiffre4h against this tile's b value
                ' (1).
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If


                ' Rows without a neighbour are shown as "/" and disabled. The total box is
                ' disabled when both extra rows are missing.
                If trd3 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If

                ' The nombrechiffre prefix is applied to row 1 always and to rows 2 and 3 only
                ' when they were filled.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If

        End If

        '++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++++
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            ' The counter rises once per successful snap, whichever try made it, and is written to
            ' the compteur label. A placement undone by any earlier Exit Sub never reaches this
            ' point, so it is not counted.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No try snapped, so the dropped tile returns to triangle37_2's position. No form has
            ' opened and the counter is unchanged.
            triangle37_1.Top = triangle37_2.Top
            triangle37_1.Left = triangle37_2.Left

        End If

    End Sub


End Class
