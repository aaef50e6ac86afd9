' Handles the release of one draggable triangle tile on the board. A release that is not a right
' click tries to dock it beside a tile already placed, in three cases tried in order: placed tile
' on its left, placed tile on its right, placed tile above it. Each case reads edge codes through
' couleur_triangle and chiffrage into shared fields, then checks the other neighbours of the
' docked spot and rejects any overlap. On success it opens a calculseul form with up to three
' arithmetic rows and bumps a shared counter. Any failed match sends the tile back to
' triangle17_1's position.
Imports System.Math

Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs after each button release on triangle17_6. Code that leaves early through Exit Sub
    ''' never reaches the final counter update, so only a full, accepted docking is counted.
    ''' </summary>
    Private Sub triangle17_6_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle17_6.MouseUpEvent
        ' All three statements belong to the single-line If, so a right click swaps this tile for
        ' triangle17_1. The placement checks below do not run after a right release.
        If e.button = vbRightButton Then triangle17_6.Visible = False : triangle17_1.Visible = True : triangle17_1.BringToFront() : Exit Sub

        ' Only a left release clears _mouseDown, but a middle or other non-right release still
        ' falls through to all the placement checks below.
        If e.button = vbLeftButton Then

            _mouseDown = False
        End If

        ' These flags are not declared in this procedure, so they keep their values between
        ' releases. Clearing them makes each drop start with no match: trg marks the anchor found,
        ' trd the second horizontal neighbour and trh the vertical neighbour, for cases 1, 2 and
        ' 3.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' This tile's own fixed numbers. They are the second operand in every row of the
        ' calculseul form: chiffre1g is paired with a neighbour's "d" value, chiffre1d with a "g"
        ' value and chiffre1h with a "b" value.
        chiffre1g = 4
        chiffre1d = 2
        chiffre1h = 5

        ' Case 1 looks for a placed tile just left of the drop point. It builds 183 names
        ' (triangle1_1 to triangle61_5, odd suffixes only) and compares each name with every
        ' control in Panel1. No name is skipped after a hit, so a later match can overwrite
        ' earlier results.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A tile is disabled once it has docked (see the snap below), so Enabled =
                        ' False means "already placed". The height test rejects drops too close to
                        ' socle1. For example, with socle1.Top 500 and triangle1_1.Height 53, the
                        ' tile's Top must be below 447.
                        If ctrl.Enabled = False And triangle17_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the eight letters of "triangle" and keeps
                            ' the suffix. "triangle12_3" gives "12_3", so couleur1 becomes
                            ' "coul12_3d". couleur is read right after couleur_triangle runs on
                            ' that name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) + "d"
                            couleur_triangle()

                            ' Snap tolerance is ±10 px on both axes around a spot 30 px right of
                            ' the candidate. For example, a candidate at (Top 100, Left 200) gives
                            ' a target of (100, 230). A drop at (106, 222) differs by 6 and -8, so
                            ' it is accepted.
                            If triangle17_6.Top - ctrl.Top <= 10 And triangle17_6.Top - ctrl.Top >= -10 And triangle17_6.Left - (ctrl.Left + 30) <= 10 And triangle17_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' A "d" code of 2 or 4 is accepted. The value 4 is accepted on
                                ' every side in this procedure, while 1, 2 and 3 each fit only the
                                ' "g", "d" or "b" side.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage is given the same coded name, and its result is
                                    ' read from chiffred right afterwards.
                                    chiffre = "coul" & Mid(triangle, 9, 12) + "d"
                                    chiffrage()

                                    chiffre2d = chiffred


                                    ' The tile moves exactly onto the target, because the
                                    ' neighbour scans below compare coordinates with strict
                                    ' equality and would miss a tile left a few pixels off.
                                    triangle17_6.Top = ctrl.Top
                                    triangle17_6.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, so later drops of
                                    ' other tiles will treat it as an anchor.
                                    triangle17_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch puts the tile back on triangle17_1's spot
                                    ' and leaves. Enabled is not changed here, and no calculation
                                    ' form is shown.
                                    triangle17_6.Top = triangle17_1.Top
                                    triangle17_6.Left = triangle17_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next



        ' With the tile docked, look for a placed tile exactly 30 px to its right whose "g" code
        ' faces it. That pair becomes the second row of the form.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Exact equality works only because the tile was snapped onto
                                ' whole coordinates above.
                                If triangle17_6.Left + 30 = ctrl2.Left And triangle17_6.Top = ctrl2.Top Then
                                    ' The "g" side accepts 1 or 4. Any other code undoes the
                                    ' docking.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' The tile was disabled at the snap, so re-enabling it
                                        ' here lets it be dragged again after it is sent back.
                                        triangle17_6.Top = triangle17_1.Top
                                        triangle17_6.Left = triangle17_1.Left
                                        triangle17_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Next, look for a placed tile exactly 53 px above, compared on its "b" code. It fills the
        ' third row of the form.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                ' 53 px is the vertical spacing used by every vertical test in
                                ' this procedure, and 30 px is the horizontal one.
                                If triangle17_6.Top - 53 = ctrl3.Top And triangle17_6.Left = ctrl3.Left Then
                                    ' The "b" side accepts 3 or 4, and chiffre4b holds the number
                                    ' for row three.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb

                                        trh1 = 1
                                    Else
                                        triangle17_6.Top = triangle17_1.Top
                                        triangle17_6.Left = triangle17_1.Left
                                        triangle17_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap check on the even-suffix names triangle1_2 to triangle61_6. If any placed one
        ' sits at exactly the same spot, the drop is undone and the procedure leaves before any
        ' form or counter update. This check runs whether or not case 1 matched.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops the tile from colliding with itself.
                            If triangle17_6.Top = ctrl4.Top And triangle17_6.Left = ctrl4.Left And ctrl4.Name <> "triangle17_6" Then
                                ' Enabled is set to True twice here. The second assignment changes
                                ' nothing.
                                triangle17_6.Enabled = True
                                triangle17_6.Top = triangle17_1.Top
                                triangle17_6.Left = triangle17_1.Left
                                triangle17_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Case 1 succeeded. A new calculseul form is shown, and its text boxes are filled after
        ' Show, so the window may appear briefly empty.
        If trg1 = 1 Then
            Dim calculboite As New calculseul
            calculboite.Show()
            ' operation chooses the sign for every row: 1 gives "+" with the neighbour first, 2
            ' gives "-", 3 gives "x" and 4 gives ":". Any other value leaves the operand and sign
            ' boxes untouched.
            If operation = 1 Then
                calculboite.chiffre1.Text = chiffre2d
                calculboite.chiffre2.Text = chiffre1g
                calculboite.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, whichever value compares greater goes first, so the expected
                ' answer is not negative. With chiffre2d 7 and chiffre1g 4 it shows 7 - 4. With
                ' equal values it shows chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calculboite.chiffre1.Text = chiffre2d
                    calculboite.chiffre2.Text = chiffre1g
                Else
                    calculboite.chiffre1.Text = chiffre1g
                    calculboite.chiffre2.Text = chiffre2d
                End If
                calculboite.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd is in [0,1), so 2*Rnd()+1 is in
                ' [1,3) and Int gives 1 or 2. For example, Rnd 0.7 gives 2.4, Int gives 2, and the
                ' operands are swapped.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculboite.chiffre1.Text = chiffre2d
                    calculboite.chiffre2.Text = chiffre1g
                Else
                    calculboite.chiffre1.Text = chiffre1g
                    calculboite.chiffre2.Text = chiffre2d
                End If
                calculboite.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the value that compares greater first, the same way as
                ' subtraction.
                If chiffre2d > chiffre1g Then
                    calculboite.chiffre1.Text = chiffre2d

                    calculboite.chiffre2.Text = chiffre1g
                Else
                    calculboite.chiffre1.Text = chiffre1g

                    calculboite.chiffre2.Text = chiffre2d
                End If
                calculboite.signe1.Text = ":"
            End If
            ' Row two is filled only if the right-hand neighbour matched. Its operands are the
            ' neighbour's "g" number and this tile's chiffre1d, with the same sign and ordering
            ' rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculboite.chiffre3.Text = chiffre3g
                    calculboite.chiffre4.Text = chiffre1d
                    calculboite.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculboite.chiffre3.Text = chiffre3g
                        calculboite.chiffre4.Text = chiffre1d
                    Else
                        calculboite.chiffre3.Text = chiffre1d
                        calculboite.chiffre4.Text = chiffre3g
                    End If
                    calculboite.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculboite.chiffre3.Text = chiffre3g
                        calculboite.chiffre4.Text = chiffre1d
                    Else
                        calculboite.chiffre3.Text = chiffre1d
                        calculboite.chiffre4.Text = chiffre3g
                    End If
                    calculboite.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculboite.chiffre3.Text = chiffre3g
                        calculboite.chiffre4.Text = chiffre1d
                    Else
                        calculboite.chiffre3.Text = chiffre1d
                        calculboite.chiffre4.Text = chiffre3g
                    End If
                    calculboite.signe2.Text = ":"
                End If
            End If
            ' Row three uses the vertical neighbour's "b" number against chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculboite.chiffre5.Text = chiffre4b
                    calculboite.chiffre6.Text = chiffre1h
                    calculboite.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculboite.chiffre5.Text = chiffre4b
                        calculboite.chiffre6.Text = chiffre1h
                    Else
                        calculboite.chiffre5.Text = chiffre1h
                        calculboite.chiffre6.Text = chiffre4b
                    End If
                    calculboite.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculboite.chiffre5.Text = chiffre4b
                        calculboite.chiffre6.Text = chiffre1h
                    Else
                        calculboite.chiffre5.Text = chiffre1h
                        calculboite.chiffre6.Text = chiffre4b
                    End If
                    calculboite.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculboite.chiffre5.Text = chiffre4b
                        calculboite.chiffre6.Text = chiffre1h
                    Else
                        calculboite.chiffre5.Text = chiffre1h
                        calculboite.chiffre6.Text = chiffre4b
                    End If
                    calculboite.signe3.Text = ":"
                End If
            End If

            ' Unused rows get "/" in every box and a disabled result field, so nothing can be
            ' typed into them.
            If trd1 = 0 Then
                calculboite.chiffre3.Text = "/"
                calculboite.chiffre4.Text = "/"
                calculboite.resultat2.Text = "/"
                calculboite.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculboite.chiffre5.Text = "/"
                calculboite.chiffre6.Text = "/"
                calculboite.resultat3.Text = "/"
                calculboite.resultat3.Enabled = False
            End If
            ' The total is disabled only when row one is the sole problem.
            If trd1 = 0 And trh1 = 0 Then
                calculboite.total.Text = "/"
                calculboite.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each used row's m labels get nombrechiffre followed by "
            ' x". Rows shown as "/" are left blank.
            If chiffremultiple = 1 Then
                calculboite.m1.Text = nombrechiffre & " x"
                calculboite.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculboite.m3.Text = nombrechiffre & " x"
                    calculboite.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculboite.m5.Text = nombrechiffre & " x"
                    calculboite.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Case 2 runs only if case 1 found no anchor. It looks for a placed tile just right of the
        ' drop point and compares on that tile's "g" code.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle17_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' Here the target spot is 30 px left of the candidate, again ±10
                                ' px on both axes.
                                If triangle17_6.Top - ctrl.Top <= 10 And triangle17_6.Top - ctrl.Top >= -10 And triangle17_6.Left - (ctrl.Left - 30) <= 10 And triangle17_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle17_6.Top = ctrl.Top
                                        triangle17_6.Left = ctrl.Left - 30
                                        triangle17_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this case. It is not read in this
                                        ' procedure.
                                        gauche = 1
                                    Else
                                        ' As in case 1, a colour mismatch sends the tile home
                                        ' without changing Enabled.
                                        triangle17_6.Top = triangle17_1.Top
                                        triangle17_6.Left = triangle17_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The opposite neighbour in case 2 is exactly 30 px left of the snapped tile, compared
            ' on its "d" code (2 or 4).
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    ' Because the anchor was on the right, this check looks on the
                                    ' left side of the tile.
                                    If triangle17_6.Left - 30 = ctrl2.Left And triangle17_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle17_6.Top = triangle17_1.Top
                                            triangle17_6.Left = triangle17_1.Left
                                            triangle17_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The vertical check matches case 1's: a placed tile exactly 53 px above, on its "b"
            ' code, writing the same chiffre4b field.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle17_6.Top - 53 = ctrl3.Top And triangle17_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle17_6.Top = triangle17_1.Top
                                            triangle17_6.Left = triangle17_1.Left
                                            triangle17_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap check as case 1. It runs even when case 2 found nothing, before case 3
            ' is tried.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle17_6.Top = ctrl4.Top And triangle17_6.Left = ctrl4.Left And ctrl4.Name <> "triangle17_6" Then
                                    triangle17_6.Enabled = True
                                    triangle17_6.Top = triangle17_1.Top
                                    triangle17_6.Left = triangle17_1.Left
                                    triangle17_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form for case 2 pairs the anchor's "g" number with chiffre1d in row one and the
            ' left neighbour's "d" number with chiffre1g in row two. Row three is built as in case
            ' 1.
            If trg2 = 1 Then
                Dim calculboite As New calculseul
                calculboite.Show()
                If operation = 1 Then
                    calculboite.chiffre1.Text = chiffre2g
                    calculboite.chiffre2.Text = chiffre1d
                    calculboite.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction and division keep the larger-first ordering. Only the operand
                    ' sources differ from case 1.
                    If chiffre2g > chiffre1d Then
                        calculboite.chiffre1.Text = chiffre2g
                        calculboite.chiffre2.Text = chiffre1d
                    Else
                        calculboite.chiffre1.Text = chiffre1d
                        calculboite.chiffre2.Text = chiffre2g
                    End If
                    calculboite.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculboite.chiffre1.Text = chiffre2g
                        calculboite.chiffre2.Text = chiffre1d
                    Else
                        calculboite.chiffre1.Text = chiffre1d
                        calculboite.chiffre2.Text = chiffre2g
                    End If
                    calculboite.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculboite.chiffre1.Text = chiffre2g
                        calculboite.chiffre2.Text = chiffre1d
                    Else
                        calculboite.chiffre1.Text = chiffre1d
                        calculboite.chiffre2.Text = chiffre2g
                    End If
                    calculboite.signe1.Text = ":"
                End If
                ' Row two appears only when the left-hand neighbour matched in this case.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculboite.chiffre3.Text = chiffre3d
                        calculboite.chiffre4.Text = chiffre1g
                        calculboite.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculboite.chiffre3.Text = chiffre3d
                            calculboite.chiffre4.Text = chiffre1g
                        Else
                            calculboite.chiffre3.Text = chiffre1g
                            calculboite.chiffre4.Text = chiffre3d
                        End If
                        calculboite.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculboite.chiffre3.Text = chiffre3d
                            calculboite.chiffre4.Text = chiffre1g
                        Else
                            calculboite.chiffre3.Text = chiffre1g
                            calculboite.chiffre4.Text = chiffre3d
                        End If
                        calculboite.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculboite.chiffre3.Text = chiffre3d
                            calculboite.chiffre4.Text = chiffre1g
                        Else
                            calculboite.chiffre3.Text = chiffre1g
                            calculboite.chiffre4.Text = chiffre3d
                        End If
                        calculboite.signe2.Text = ":"
                    End If
                End If
                ' The vertical row is identical to case 1 because both cases store the upper
                ' neighbour in chiffre4b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculboite.chiffre5.Text = chiffre4b
                        calculboite.chiffre6.Text = chiffre1h
                        calculboite.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculboite.chiffre5.Text = chiffre4b
                            calculboite.chiffre6.Text = chiffre1h
                        Else
                            calculboite.chiffre5.Text = chiffre1h
                            calculboite.chiffre6.Text = chiffre4b
                        End If
                        calculboite.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculboite.chiffre5.Text = chiffre4b
                            calculboite.chiffre6.Text = chiffre1h
                        Else
                            calculboite.chiffre5.Text = chiffre1h
                            calculboite.chiffre6.Text = chiffre4b
                        End If
                        calculboite.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculboite.chiffre5.Text = chiffre4b
                            calculboite.chiffre6.Text = chiffre1h
                        Else
                            calculboite.chiffre5.Text = chiffre1h
                            calculboite.chiffre6.Text = chiffre4b
                        End If
                        calculboite.signe3.Text = ":"
                    End If
                End If
                ' Placeholder handling follows the same rules as case 1, now driven by trd2 and
                ' trh2.
                If trd2 = 0 Then
                    calculboite.chiffre3.Text = "/"
                    calculboite.chiffre4.Text = "/"
                    calculboite.resultat2.Text = "/"
                    calculboite.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculboite.chiffre5.Text = "/"
                    calculboite.chiffre6.Text = "/"
                    calculboite.resultat3.Text = "/"
                    calculboite.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculboite.total.Text = "/"
                    calculboite.total.Enabled = False
                End If
                ' Multiplier labels for rows two and three depend on the case-2 flags.
                If chiffremultiple = 1 Then
                    calculboite.m1.Text = nombrechiffre & " x"
                    calculboite.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculboite.m3.Text = nombrechiffre & " x"
                        calculboite.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculboite.m5.Text = nombrechiffre & " x"
                        calculboite.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If


            ' Case 3 is reached only when neither horizontal anchor matched. The trg1 part of this
            ' test is always true here because the enclosing block requires trg1 = 0.
            If trg1 = 0 And trg2 = 0 Then
                For a = 1 To 61 Step 1
                    For b = 1 To 5 Step 2
                        triangle = "triangle" & a & "_" & b
                        For Each ctrl In Panel1.Controls
                            If ctrl.Name = triangle Then
                                If ctrl.Enabled = False And triangle17_6.Top < socle1.Top - triangle1_1.Height Then
                                    couleur1 = "coul" & Mid(triangle, 9, 12) + "b"
                                    couleur_triangle()
                                    ' The target sits 53 px below the candidate, ±10 px. For
                                    ' example, a candidate at (Top 100, Left 200) accepts drops
                                    ' with Top 143 to 163 and Left 190 to 210, then snaps the tile
                                    ' to (153, 200).
                                    If triangle17_6.Top - ctrl.Top - 53 <= 10 And triangle17_6.Top - ctrl.Top - 53 >= -10 And triangle17_6.Left - ctrl.Left <= 10 And triangle17_6.Left - ctrl.Left >= -10 Then
                                        ' The upper tile's "b" code must be 3 or 4. Its number
                                        ' goes into chiffre2b for row one.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle, 9, 12) + "b"
                                            chiffrage()
                                            chiffre2b = chiffreb

                                            triangle17_6.Top = ctrl.Top + 53
                                            triangle17_6.Left = ctrl.Left
                                            triangle17_6.Enabled = False
                                            trg3 = 1
                                        Else
                                            triangle17_6.Top = triangle17_1.Top
                                            triangle17_6.Left = triangle17_1.Left
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
                ' With the tile hanging below an anchor, look left (exactly 30 px) for a "d" code.
                ' The result feeds row two through chiffre3d.
                If trg3 = 1 Then
                    For c = 1 To 61 Step 1
                        For d = 1 To 5 Step 2
                            triangle2 = "triangle" & c & "_" & d
                            For Each ctrl2 In Panel1.Controls
                                If ctrl2.Name = triangle2 Then
                                    If ctrl2.Enabled = False Then
                                        couleur1 = "coul" & Mid(triangle2, 9, 12) + "d"
                                        couleur_triangle()
                                        If triangle17_6.Left - 30 = ctrl2.Left And triangle17_6.Top = ctrl2.Top Then
                                            If couleur = 2 Or couleur = 4 Then
                                                chiffre = "coul" & Mid(triangle2, 9, 12) + "d"
                                                chiffrage()
                                                chiffre3d = chiffred
                                                trd3 = 1
                                            Else
                                                triangle17_6.Top = triangle17_1.Top
                                                triangle17_6.Left = triangle17_1.Left
                                                triangle17_6.Enabled = True
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    Next
                End If

                ' Look right (exactly 30 px) for a "g" code. The result feeds row three through
                ' chiffre4g.
                If trg3 = 1 Then
                    For f = 1 To 61 Step 1
                        For g = 1 To 5 Step 2
                            triangle3 = "triangle" & f & "_" & g
                            For Each ctrl3 In Panel1.Controls
                                If ctrl3.Name = triangle3 Then
                                    If ctrl3.Enabled = False Then
                                        couleur1 = "coul" & Mid(triangle3, 9, 12) + "g"
                                        couleur_triangle()
                                        If triangle17_6.Left + 30 = ctrl3.Left And triangle17_6.Top = ctrl3.Top Then
                                            If couleur = 1 Or couleur = 4 Then
                                                chiffre = "coul" & Mid(triangle3, 9, 12) + "g"
                                                chiffrage()
                                                chiffre4g = chiffreg
                                                trh3 = 1
                                            Else
                                                triangle17_6.Top = triangle17_1.Top
                                                triangle17_6.Left = triangle17_1.Left
                                                triangle17_6.Enabled = True
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    Next
                End If

                ' Final overlap check for case 3. It runs even when case 3 found no anchor, though
                ' a tile that matched nothing is then not disabled and is only moved home.
                For h = 1 To 61 Step 1
                    For i = 2 To 6 Step 2
                        triangle4 = "triangle" & h & "_" & i
                        For Each ctrl4 In Panel1.Controls
                            If ctrl4.Name = triangle4 Then
                                If ctrl4.Enabled = False Then
                                    If triangle17_6.Top = ctrl4.Top And triangle17_6.Left = ctrl4.Left And ctrl4.Name <> "triangle17_6" Then
                                        triangle17_6.Enabled = True
                                        triangle17_6.Top = triangle17_1.Top
                                        triangle17_6.Left = triangle17_1.Left
                                        triangle17_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

                ' The form for case 3 pairs the upper tile's number with chiffre1h in row one, the
                ' left neighbour with chiffre1g in row two and the right neighbour with chiffre1d
                ' in row three.
                If trg3 = 1 Then
                    Dim calculboite As New calculseul
                    calculboite.Show()
                    If operation = 1 Then
                        calculboite.chiffre1.Text = chiffre2b
                        calculboite.chiffre2.Text = chiffre1h
                        calculboite.signe1.Text = "+"
                    ElseIf operation = 2 Then
                        ' Subtraction ordering example: with chiffre2b 3 and chiffre1h 5, the Else
                        ' branch shows 5 - 3.
                        If chiffre2b > chiffre1h Then
                            calculboite.chiffre1.Text = chiffre2b
                            calculboite.chiffre2.Text = chiffre1h
                        Else
                            calculboite.chiffre1.Text = chiffre1h
                            calculboite.chiffre2.Text = chiffre2b
                        End If
                        calculboite.signe1.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculboite.chiffre1.Text = chiffre2b
                            calculboite.chiffre2.Text = chiffre1h
                        Else
                            calculboite.chiffre1.Text = chiffre1h
                            calculboite.chiffre2.Text = chiffre2b
                        End If
                        calculboite.signe1.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre2b > chiffre1h Then
                            calculboite.chiffre1.Text = chiffre2b
                            calculboite.chiffre2.Text = chiffre1h
                        Else
                            calculboite.chiffre1.Text = chiffre1h
                            calculboite.chiffre2.Text = chiffre2b
                        End If
                        calculboite.signe1.Text = ":"
                    End If
                    ' Row two appears only when the left-hand neighbour matched.
                    If trd3 = 1 Then
                        If operation = 1 Then
                            calculboite.chiffre3.Text = chiffre3d
                            calculboite.chiffre4.Text = chiffre1g
                            calculboite.signe2.Text = "+"
                        ElseIf operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculboite.chiffre3.Text = chiffre3d
                                calculboite.chiffre4.Text = chiffre1g
                            Else
                                calculboite.chiffre3.Text = chiffre1g
                                calculboite.chiffre4.Text = chiffre3d
                            End If
                            calculboite.signe2.Text = "-"
                        ElseIf operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculboite.chiffre3.Text = chiffre3d
                                calculboite.chiffre4.Text = chiffre1g
                            Else
                                calculboite.chiffre3.Text = chiffre1g
                                calculboite.chiffre4.Text = chiffre3d
                            End If
                            calculboite.signe2.Text = "x"
                        ElseIf operation = 4 Then
                            If chiffre3d > chiffre1g Then
                                calculboite.chiffre3.Text = chiffre3d
                                calculboite.chiffre4.Text = chiffre1g
                            Else
                                calculboite.chiffre3.Text = chiffre1g
                                calculboite.chiffre4.Text = chiffre3d
                            End If
                            calculboite.signe2.Text = ":"
                        End If
                    End If
                    ' Row three appears only when the right-hand neighbour matched, with the same
                    ' larger-first rule for "-" and ":".
                    If trh3 = 1 Then
                        If operation = 1 Then
                            calculboite.chiffre5.Text = chiffre4g
                            calculboite.chiffre6.Text = chiffre1d
                            calculboite.signe3.Text = "+"
                        ElseIf operation = 2 Then
                            If chiffre4g > chiffre1d Then
                                calculboite.chiffre5.Text = chiffre4g
                                calculboite.chiffre6.Text = chiffre1d
                            Else
                                calculboite.chiffre5.Text = chiffre1d
                                calculboite.chiffre6.Text = chiffre4g
                            End If
                            calculboite.signe3.Text = "-"
                        ElseIf operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculboite.chiffre5.Text = chiffre4g
                                calculboite.chiffre6.Text = chiffre1d
                            Else
                                calculboite.chiffre5.Text = chiffre1d
                                calculboite.chiffre6.Text = chiffre4g
                            End If
                            calculboite.signe3.Text = "x"
                        ElseIf operation = 4 Then
                            If chiffre4g > chiffre1d Then
                                calculboite.chiffre5.Text = chiffre4g
                                calculboite.chiffre6.Text = chiffre1d
                            Else
                                calculboite.chiffre5.Text = chiffre1d
                                calculboite.chiffre6.Text = chiffre4g
                            End If
                            calculboite.signe3.Text = ":"
                        End If
                    End If
                    ' The placeholder and total rules are the same as in the other cases, now
                    ' driven by trd3 and trh3.
                    If trd3 = 0 Then
                        calculboite.chiffre3.Text = "/"
                        calculboite.chiffre4.Text = "/"
                        calculboite.resultat2.Text = "/"
                        calculboite.resultat2.Enabled = False
                    End If
                    If trh3 = 0 Then
                        calculboite.chiffre5.Text = "/"
                        calculboite.chiffre6.Text = "/"
                        calculboite.resultat3.Text = "/"
                        calculboite.resultat3.Enabled = False
                    End If
                    If trd3 = 0 And trh3 = 0 Then
                        calculboite.total.Text = "/"
                        calculboite.total.Enabled = False
                    End If
                    ' Multiplier labels follow the case-3 flags.
                    If chiffremultiple = 1 Then
                        calculboite.m1.Text = nombrechiffre & " x"
                        calculboite.m2.Text = nombrechiffre & " x"
                        If trd3 = 1 Then
                            calculboite.m3.Text = nombrechiffre & " x"
                            calculboite.m4.Text = nombrechiffre & " x"
                        End If
                        If trh3 = 1 Then
                            calculboite.m5.Text = nombrechiffre & " x"
                            calculboite.m6.Text = nombrechiffre & " x"
                        End If
                    End If
                End If

            End If


        End If

        ' No anchor in any case, so the tile returns to triangle17_1's position. Enabled is left
        ' as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle17_6.Top = triangle17_1.Top
            triangle17_6.Left = triangle17_1.Left
        End If
        ' The cases are tried only while earlier ones failed, so at most one trg flag is 1. Each
        ' accepted drop therefore adds exactly one to compteurtriangle, which is then written to
        ' the compteur label.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
