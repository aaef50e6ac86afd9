' Handles the release of the triangle34_4 tile over Panel1. A right click swaps it for
' triangle34_5, and a left release tries to snap it beside a tile already placed, meaning a
' disabled control. Placement is tried in a fixed order: to the right of a placed tile, then to
' its left, then below it. Each try checks the colour code that couleur_triangle leaves in
' couleur, then the tile's other two neighbours, then rejects an exact overlap with a placed
' even-index tile. Values read through chiffrage are paired with this tile's fixed values 3, 8 and
' 2 on a new calculseul form, and any rejection returns the tile to triangle34_1's position.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' All working state lives in form-level fields. Before each couleur_triangle call the code
    ''' sets couleur1 and reads couleur afterwards, and before each chiffrage call it sets chiffre
    ''' and reads chiffreg, chiffred or chiffreb afterwards. Every rejection leaves through Exit
    ''' Sub, so the counter update at the end runs only when a placement path completes.
    ''' </summary>
    Private Sub triangle34_4_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle34_4.MouseUpEvent

        ' The right button swaps this tile for triangle34_5. The handler leaves here, so the
        ' placement checks below do not run.
        If e.button = 2 Then
            triangle34_4.Visible = False
            triangle34_5.Visible = True
            ' BringToFront raises the swapped tile above the other controls in the panel's z-order
            ' so it is not hidden after the swap.
            triangle34_5.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is cleared only for the left button. Any button other than 1 or 2 still goes
        ' through placement with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine match flags are reset on every release, so results from an earlier drop cannot
        ' switch on a form row. gauche is not among them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed values for this tile's three sides. Each is paired with the neighbouring tile's
        ' value on the form; with operation 1, a right-of match shows chiffre2d + 3.
        chiffre1g = 3
        chiffre1d = 8
        chiffre1h = 2
        ' Builds the names triangle1_1 to triangle61_5 with odd second index only, so this tile
        ' (second index 4) is never compared with itself here. Mid(triangle, 9, 12) drops the
        ' eight-letter prefix, so triangle12_3 gives coul12_3d.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed (disabled) tiles count, and only while this tile's Top is
                        ' above socle1.Top by more than one tile height.
                        If ctrl.Enabled = False And triangle34_4.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Accepts a drop within 10 pixels either way of the slot 30 pixels
                            ' right of the placed tile. With the placed tile at Left 100 the slot
                            ' is 130: Left 137 is accepted and 141 is rejected. The scan does not
                            ' stop on a match, so any later name is measured from the snapped
                            ' position.
                            If triangle34_4.Top - ctrl.Top <= 10 And triangle34_4.Top - ctrl.Top >= -10 And triangle34_4.Left - (ctrl.Left + 30) <= 10 And triangle34_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' couleur 3 or 4 lets this tile join the placed tile's d side. Any
                                ' other code sends the tile back, but only when the tile was
                                ' inside the window.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact slot matters, because the neighbour
                                    ' checks below compare positions with = and no tolerance.
                                    triangle34_4.Top = ctrl.Top
                                    triangle34_4.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed, which is the same test
                                    ' this handler applies to every other tile.
                                    triangle34_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The tile returns to triangle34_1's position. Leaving here
                                    ' skips the other phases and the counter, and the tile stays
                                    ' enabled.
                                    triangle34_4.Top = triangle34_1.Top
                                    triangle34_4.Left = triangle34_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' With the tile snapped, look for a placed tile exactly 30 pixels to its right whose g
        ' side must have couleur 1 or 4. Its value goes to chiffre3g.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The colour is looked up for every placed tile, but it is only
                                ' acted on when the position test on the next line matches.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle34_4.Left + 30 = ctrl2.Left And triangle34_4.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A rejection after a snap must also re-enable the tile,
                                        ' since the snap disabled it.
                                        triangle34_4.Top = triangle34_1.Top
                                        triangle34_4.Left = triangle34_1.Left
                                        triangle34_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Next, look for a placed tile exactly 53 pixels above with the same Left. Its b side
        ' needs couleur 2 or 4, and its value goes to chiffre4b.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' For example, with this tile at Top 120, only a placed tile at
                                ' Top 67 and the same Left matches.
                                If triangle34_4.Top - 53 = ctrl3.Top And triangle34_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle34_4.Top = triangle34_1.Top
                                        triangle34_4.Left = triangle34_1.Left
                                        triangle34_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The even-index names triangle1_2 to triangle61_6 include this tile, which is why its own
        ' name is excluded. An exact overlap with any other placed one sends the tile back. This
        ' check runs even when nothing snapped, and exiting here also skips the later placement
        ' phases.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle34_4.Top = ctrl4.Top And triangle34_4.Left = ctrl4.Left And ctrl4.Name <> "triangle34_4" Then
                                ' Enabled is set before and after the move, so the tile ends
                                ' enabled either way.
                                triangle34_4.Enabled = True
                                triangle34_4.Top = triangle34_1.Top
                                triangle34_4.Left = triangle34_1.Left
                                triangle34_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The first row always pairs the left neighbour's chiffre2d with this tile's chiffre1g.
        ' The form is shown first and filled afterwards. If operation is none of 1 to 4, this
        ' row's operand and sign labels are not written.
        If trg1 = 1 Then

            Dim calcul27 As New calculseul
            calcul27.Show()
            If operation = 1 Then
                calcul27.chiffre1.Text = chiffre2d
                calcul27.chiffre2.Text = chiffre1g
                calcul27.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first. For example, chiffre2d 5 and chiffre1g
                ' 3 give 5 - 3, while chiffre2d 2 gives 3 - 2.
                If chiffre2d > chiffre1g Then
                    calcul27.chiffre1.Text = chiffre2d
                    calcul27.chiffre2.Text = chiffre1g
                Else
                    calcul27.chiffre1.Text = chiffre1g
                    calcul27.chiffre2.Text = chiffre2d
                End If
                calcul27.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal chance. A result of 1 keeps the neighbour's value first.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul27.chiffre1.Text = chiffre2d
                    calcul27.chiffre2.Text = chiffre1g
                Else
                    calcul27.chiffre1.Text = chiffre1g
                    calcul27.chiffre2.Text = chiffre2d
                End If
                calcul27.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction. For example, 8 and 2
                ' show as 8 : 2.
                If chiffre2d > chiffre1g Then
                    calcul27.chiffre1.Text = chiffre2d
                    calcul27.chiffre2.Text = chiffre1g
                Else
                    calcul27.chiffre1.Text = chiffre1g
                    calcul27.chiffre2.Text = chiffre2d
                End If
                calcul27.signe1.Text = ":"
            End If
            ' The second row pairs the right neighbour's chiffre3g with this tile's chiffre1d (8),
            ' using the same ordering rules per operation.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul27.chiffre3.Text = chiffre3g
                    calcul27.chiffre4.Text = chiffre1d
                    calcul27.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul27.chiffre3.Text = chiffre3g
                        calcul27.chiffre4.Text = chiffre1d
                    Else
                        calcul27.chiffre3.Text = chiffre1d
                        calcul27.chiffre4.Text = chiffre3g
                    End If
                    calcul27.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul27.chiffre3.Text = chiffre3g
                        calcul27.chiffre4.Text = chiffre1d
                    Else
                        calcul27.chiffre3.Text = chiffre1d
                        calcul27.chiffre4.Text = chiffre3g
                    End If
                    calcul27.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul27.chiffre3.Text = chiffre3g
                        calcul27.chiffre4.Text = chiffre1d
                    Else
                        calcul27.chiffre3.Text = chiffre1d
                        calcul27.chiffre4.Text = chiffre3g
                    End If
                    calcul27.signe2.Text = ":"

                End If
            End If
            ' The third row pairs the upper neighbour's chiffre4b with this tile's chiffre1h (2).
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul27.chiffre5.Text = chiffre4b
                    calcul27.chiffre6.Text = chiffre1h
                    calcul27.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul27.chiffre5.Text = chiffre4b
                        calcul27.chiffre6.Text = chiffre1h
                    Else
                        calcul27.chiffre5.Text = chiffre1h
                        calcul27.chiffre6.Text = chiffre4b
                    End If
                    calcul27.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul27.chiffre5.Text = chiffre4b
                        calcul27.chiffre6.Text = chiffre1h
                    Else
                        calcul27.chiffre5.Text = chiffre1h
                        calcul27.chiffre6.Text = chiffre4b
                    End If
                    calcul27.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul27.chiffre5.Text = chiffre4b
                        calcul27.chiffre6.Text = chiffre1h
                    Else
                        calcul27.chiffre5.Text = chiffre1h
                        calcul27.chiffre6.Text = chiffre4b
                    End If
                    calcul27.signe3.Text = ":"
                End If
            End If
            ' A row with no matching neighbour is filled with "/" and its result box is disabled.
            If trd1 = 0 Then
                calcul27.chiffre3.Text = "/"
                calcul27.chiffre4.Text = "/"
                calcul27.resultat2.Text = "/"
                calcul27.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul27.chiffre5.Text = "/"
                calcul27.chiffre6.Text = "/"
                calcul27.resultat3.Text = "/"
                calcul27.resultat3.Enabled = False
            End If
            ' With both extra rows empty, the total box is disabled too, leaving only the first
            ' calculation to answer.
            If trd1 = 0 And trh1 = 0 Then
                calcul27.total.Text = "/"
                calcul27.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand of an active row gets a "nombrechiffre x"
            ' label. Rows shown as "/" keep their m labels untouched.
            If chiffremultiple = 1 Then
                calcul27.m1.Text = nombrechiffre & " x"
                calcul27.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul27.m3.Text = nombrechiffre & " x"
                    calcul27.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul27.m5.Text = nombrechiffre & " x"
                    calcul27.m6.Text = nombrechiffre & " x"

                End If
            End If
        End If

        ' The second phase is tried only when no right-of snap happened. The slot is 30 pixels
        ' left of a placed tile, joined on that tile's g side (couleur 1 or 4).
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle34_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same 10-pixel window, centred on ctrl.Left - 30. With the
                                ' placed tile at Left 100, Left 62 to 82 is accepted.
                                If triangle34_4.Top - ctrl.Top <= 10 And triangle34_4.Top - ctrl.Top >= -10 And triangle34_4.Left - (ctrl.Left - 30) <= 10 And triangle34_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle34_4.Top = ctrl.Top
                                        triangle34_4.Left = ctrl.Left - 30
                                        triangle34_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not cleared at
                                        ' the top of the handler, so it stays 1 through later
                                        ' drops.
                                        gauche = 1
                                    Else
                                        triangle34_4.Top = triangle34_1.Top
                                        triangle34_4.Left = triangle34_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The neighbour on the other side now lies exactly 30 pixels to the left. Its d side
            ' must have couleur 3 or 4, and its value goes to chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle34_4.Left - 30 = ctrl2.Left And triangle34_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle34_4.Top = triangle34_1.Top
                                            triangle34_4.Left = triangle34_1.Left
                                            triangle34_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The upper-neighbour check matches the first phase's and writes the same chiffre4b
            ' field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle34_4.Top - 53 = ctrl3.Top And triangle34_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle34_4.Top = triangle34_1.Top
                                            triangle34_4.Left = triangle34_1.Left
                                            triangle34_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap rejection as the first phase, now measured from the left-of snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle34_4.Top = ctrl4.Top And triangle34_4.Left = ctrl4.Left And ctrl4.Name <> "triangle34_4" Then
                                    triangle34_4.Enabled = True
                                    triangle34_4.Top = triangle34_1.Top
                                    triangle34_4.Left = triangle34_1.Left
                                    triangle34_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Rows here: chiffre2g with chiffre1d (8), chiffre3d with chiffre1g (3), and chiffre4b
            ' with chiffre1h (2). Each uses the same sign and ordering rules as the first form.
            If trg2 = 1 Then
                Dim calcul28 As New calculseul
                calcul28.Show()
                If operation = 1 Then
                    calcul28.chiffre1.Text = chiffre2g
                    calcul28.chiffre2.Text = chiffre1d
                    calcul28.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2g 9 against chiffre1d 8 shows 9 - 8, and chiffre2g 4
                    ' shows 8 - 4.
                    If chiffre2g > chiffre1d Then
                        calcul28.chiffre1.Text = chiffre2g
                        calcul28.chiffre2.Text = chiffre1d
                    Else
                        calcul28.chiffre1.Text = chiffre1d
                        calcul28.chiffre2.Text = chiffre2g
                    End If
                    calcul28.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul28.chiffre1.Text = chiffre2g
                        calcul28.chiffre2.Text = chiffre1d
                    Else
                        calcul28.chiffre1.Text = chiffre1d
                        calcul28.chiffre2.Text = chiffre2g
                    End If
                    calcul28.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul28.chiffre1.Text = chiffre2g
                        calcul28.chiffre2.Text = chiffre1d
                    Else
                        calcul28.chiffre1.Text = chiffre1d
                        calcul28.chiffre2.Text = chiffre2g
                    End If
                    calcul28.signe1.Text = ":"
                End If
                ' The second row uses the left neighbour found at Left - 30 against this tile's
                ' value 3.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul28.chiffre3.Text = chiffre3d
                        calcul28.chiffre4.Text = chiffre1g
                        calcul28.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul28.chiffre3.Text = chiffre3d
                            calcul28.chiffre4.Text = chiffre1g
                        Else
                            calcul28.chiffre3.Text = chiffre1g
                            calcul28.chiffre4.Text = chiffre3d
                        End If
                        calcul28.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul28.chiffre3.Text = chiffre3d
                            calcul28.chiffre4.Text = chiffre1g
                        Else
                            calcul28.chiffre3.Text = chiffre1g
                            calcul28.chiffre4.Text = chiffre3d
                        End If
                        calcul28.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul28.chiffre3.Text = chiffre3d
                            calcul28.chiffre4.Text = chiffre1g
                        Else
                            calcul28.chiffre3.Text = chiffre1g
                            calcul28.chiffre4.Text = chiffre3d
                        End If
                        calcul28.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul28.chiffre5.Text = chiffre4b
                        calcul28.chiffre6.Text = chiffre1h
                        calcul28.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul28.chiffre5.Text = chiffre4b
                            calcul28.chiffre6.Text = chiffre1h
                        Else
                            calcul28.chiffre5.Text = chiffre1h
                            calcul28.chiffre6.Text = chiffre4b
                        End If
                        calcul28.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul28.chiffre5.Text = chiffre4b
                            calcul28.chiffre6.Text = chiffre1h
                        Else
                            calcul28.chiffre5.Text = chiffre1h
                            calcul28.chiffre6.Text = chiffre4b
                        End If
                        calcul28.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul28.chiffre5.Text = chiffre4b
                            calcul28.chiffre6.Text = chiffre1h
                        Else
                            calcul28.chiffre5.Text = chiffre1h
                            calcul28.chiffre6.Text = chiffre4b
                        End If
                        calcul28.signe3.Text = ":"
                    End If
                End If
                ' Missing rows and the total are blanked in the same way as on the first form.
                If trd2 = 0 Then
                    calcul28.chiffre3.Text = "/"
                    calcul28.chiffre4.Text = "/"
                    calcul28.resultat2.Text = "/"
                    calcul28.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul28.chiffre5.Text = "/"
                    calcul28.chiffre6.Text = "/"
                    calcul28.resultat3.Text = "/"
                    calcul28.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul28.total.Text = "/"
                    calcul28.total.Enabled = False
                End If
                ' The m labels follow the same rule: the first row always gets them, and the other
                ' rows only when matched.
                If chiffremultiple = 1 Then
                    calcul28.m1.Text = nombrechiffre & " x"
                    calcul28.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul28.m3.Text = nombrechiffre & " x"
                        calcul28.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul28.m5.Text = nombrechiffre & " x"
                        calcul28.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If


        ' The third phase runs only when neither side snap happened. The tile sits 53 pixels below
        ' a placed tile, joined on that tile's b side (couleur 2 or 4).
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle34_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Accepts Top within 10 pixels of ctrl.Top + 53 and Left within 10
                                ' of ctrl.Left. For example, a placed tile at Top 40 accepts Top
                                ' 83 to 103.
                                If triangle34_4.Top - ctrl.Top - 53 <= 10 And triangle34_4.Top - ctrl.Top - 53 >= -10 And triangle34_4.Left - (ctrl.Left) <= 10 And triangle34_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snapping to exactly 53 below lets the equality-based
                                        ' neighbour checks that follow line up.
                                        triangle34_4.Top = ctrl.Top + 53
                                        triangle34_4.Left = ctrl.Left
                                        triangle34_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle34_4.Top = triangle34_1.Top
                                        triangle34_4.Left = triangle34_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' From the snapped position, a placed tile exactly 30 pixels left supplies a d value
            ' (couleur 3 or 4), stored in chiffre3d as in the second phase.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle34_4.Left - 30 = ctrl2.Left And triangle34_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle34_4.Top = triangle34_1.Top
                                            triangle34_4.Left = triangle34_1.Left
                                            triangle34_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' A placed tile exactly 30 pixels right supplies a g value (couleur 1 or 4), stored in
            ' chiffre4g. In this phase, trh3 marks a side neighbour and not one above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle34_4.Left + 30 = ctrl3.Left And triangle34_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle34_4.Top = triangle34_1.Top
                                            triangle34_4.Left = triangle34_1.Left
                                            triangle34_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap rejection, now measured from the below snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle34_4.Top = ctrl4.Top And triangle34_4.Left = ctrl4.Left And ctrl4.Name <> "triangle34_4" Then
                                    triangle34_4.Enabled = True
                                    triangle34_4.Top = triangle34_1.Top
                                    triangle34_4.Left = triangle34_1.Left
                                    triangle34_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Rows here: chiffre2b with chiffre1h (2), chiffre3d with chiffre1g (3), and chiffre4g
            ' with chiffre1d (8).
            If trg3 = 1 Then
                Dim calcul29 As New calculseul
                calcul29.Show()
                If operation = 1 Then
                    calcul29.chiffre1.Text = chiffre2b
                    calcul29.chiffre2.Text = chiffre1h
                    calcul29.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2b 1 against chiffre1h 2 shows 2 - 1.
                    If chiffre2b > chiffre1h Then
                        calcul29.chiffre1.Text = chiffre2b
                        calcul29.chiffre2.Text = chiffre1h
                    Else
                        calcul29.chiffre1.Text = chiffre1h
                        calcul29.chiffre2.Text = chiffre2b
                    End If
                    calcul29.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul29.chiffre1.Text = chiffre2b
                        calcul29.chiffre2.Text = chiffre1h
                    Else
                        calcul29.chiffre1.Text = chiffre1h
                        calcul29.chiffre2.Text = chiffre2b
                    End If
                    calcul29.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul29.chiffre1.Text = chiffre2b
                        calcul29.chiffre2.Text = chiffre1h
                    Else
                        calcul29.chiffre1.Text = chiffre1h
                        calcul29.chiffre2.Text = chiffre2b
                    End If
                    calcul29.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul29.chiffre3.Text = chiffre3d
                        calcul29.chiffre4.Text = chiffre1g
                        calcul29.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul29.chiffre3.Text = chiffre3d
                            calcul29.chiffre4.Text = chiffre1g
                        Else
                            calcul29.chiffre3.Text = chiffre1g
                            calcul29.chiffre4.Text = chiffre3d
                        End If
                        calcul29.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul29.chiffre3.Text = chiffre3d
                            calcul29.chiffre4.Text = chiffre1g
                        Else
                            calcul29.chiffre3.Text = chiffre1g
                            calcul29.chiffre4.Text = chiffre3d
                        End If
                        calcul29.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul29.chiffre3.Text = chiffre3d
                            calcul29.chiffre4.Text = chiffre1g
                        Else
                            calcul29.chiffre3.Text = chiffre1g
                            calcul29.chiffre4.Text = chiffre3d
                        End If
                        calcul29.signe2.Text = ":"

                    End If
                End If
                ' The third row pairs the right neighbour's chiffre4g with this tile's value 8.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul29.chiffre5.Text = chiffre4g
                        calcul29.chiffre6.Text = chiffre1d
                        calcul29.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul29.chiffre5.Text = chiffre4g
                            calcul29.chiffre6.Text = chiffre1d
                        Else
                            calcul29.chiffre5.Text = chiffre1d
                            calcul29.chiffre6.Text = chiffre4g
                        End If
                        calcul29.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul29.chiffre5.Text = chiffre4g
                            calcul29.chiffre6.Text = chiffre1d
                        Else
                            calcul29.chiffre5.Text = chiffre1d
                            calcul29.chiffre6.Text = chiffre4g
                        End If
                        calcul29.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul29.chiffre5.Text = chiffre4g
                            calcul29.chiffre6.Text = chiffre1d
                        Else
                            calcul29.chiffre5.Text = chiffre1d
                            calcul29.chiffre6.Text = chiffre4g
                        End If
                        calcul29.signe3.Text = ":"
                    End If
                End If
                ' Blanking of missing rows and the total works as on the other two forms.
                If trd3 = 0 Then
                    calcul29.chiffre3.Text = "/"
                    calcul29.chiffre4.Text = "/"
                    calcul29.resultat2.Text = "/"
                    calcul29.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul29.chiffre5.Text = "/"
                    calcul29.chiffre6.Text = "/"
                    calcul29.resultat3.Text = "/"
                    calcul29.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul29.total.Text = "/"
                    calcul29.total.Enabled = False
                End If
                ' The m labels go on the first row and on any matched row, as before.
                If chiffremultiple = 1 Then
                    calcul29.m1.Text = nombrechiffre & " x"
                    calcul29.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul29.m3.Text = nombrechiffre & " x"
                        calcul29.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul29.m5.Text = nombrechiffre & " x"
                        calcul29.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If

        ' No phase snapped, so the tile goes back to triangle34_1's position. This handler did not
        ' disable it on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle34_4.Top = triangle34_1.Top
            triangle34_4.Left = triangle34_1.Left
        End If
        ' At most one of the three flags can be 1, because each later phase runs only when the
        ' earlier ones set nothing. The counter therefore rises by exactly one per accepted drop.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
    End Sub
End Class
