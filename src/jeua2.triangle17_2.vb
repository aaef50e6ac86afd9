' Handles the release of the draggable tile triangle17_2 on Panel1: a right click swaps it for
' triangle17_3, and a left release tries to attach it to a tile already placed on the board. Three
' placement attempts run in order: this tile to the right of a placed tile, then to its left, then
' below it. The later attempts run only when the earlier ones did not snap. Each attempt tests
' edge colours through couleur_triangle, reads edge numbers through chiffrage, looks for further
' neighbours at exact offsets, and rejects a spot already occupied. A successful drop opens a
' calculseul form whose rows pair this tile's fixed edge numbers with its neighbours' numbers, and
' it raises the shared counter. The handler passes all of this through shared fields: the tr*
' flags, the chiffre* values, couleur1/couleur, chiffre, operation, chiffremultiple and
' nombrechiffre.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Every rejection ends with an early Exit Sub, which skips both the calculation form and the
    ''' counter update at the end. Only a drop that reaches the bottom with one of trg1, trg2 or
    ''' trg3 set counts as placed.
    ''' </summary>
    Private Sub triangle17_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle17_2.MouseUpEvent

        ' Button 2 is the right button. It swaps the tile for triangle17_3, which is brought to
        ' the front so it gets the next clicks. The handler leaves here, so the placement checks
        ' below do not run.
        If e.button = 2 Then

            triangle17_2.Visible = False
            triangle17_3.Visible = True
            triangle17_3.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears _mouseDown; any button other than 1 or 2 still runs the
        ' placement checks below with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine shared flags are reset on every release, so neighbours found on an earlier
        ' drop cannot show up in this drop's form. trgN records that pass N snapped the tile, and
        ' trdN and trhN record the two extra neighbours found in that same pass.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own edge numbers, and each form row pairs one of them with the
        ' facing edge of a neighbour. chiffre1g is paired with a tile 30 px to its left, chiffre1d
        ' with a tile 30 px to its right, and chiffre1h with a tile 53 px above.
        chiffre1g = 2
        chiffre1d = 5
        chiffre1h = 4

        ' Pass one looks for a placed tile that this one was dropped against on its right side.
        ' Names triangle1_1 to triangle61_5 with odd suffixes are built and matched against every
        ' control in the panel. Because only odd suffixes are used, triangle17_2 itself is never a
        ' candidate here.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control is taken to be a tile already placed on the board.
                        ' The height test blocks snapping when the drop is too low: with
                        ' socle1.Top at 400 and triangle1_1.Height at 50, Top must be under 350.
                        If ctrl.Enabled = False And triangle17_2.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight-character "triangle" prefix, so
                            ' "triangle5_3" gives "5_3" and couleur1 becomes "coul5_3d". The
                            ' length 12 is longer than any suffix built here, so the whole
                            ' remainder is kept.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' Every scan in this handler sets couleur1 just before calling
                            ' couleur_triangle and tests couleur right after it, so that order
                            ' must be kept.
                            couleur_triangle()
                            ' The drop matches when it lies within 10 px in both directions of the
                            ' spot 30 px right of the placed tile. For example, with ctrl at Left
                            ' 100, Top 200 and a drop at 137, 195, the offsets are 137-130=7 and
                            ' 195-200=-5, so the tile snaps to 130, 200.
                            If triangle17_2.Top - ctrl.Top <= 10 And triangle17_2.Top - ctrl.Top >= -10 And triangle17_2.Left - (ctrl.Left + 30) <= 10 And triangle17_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this edge couleur 1 or 4 is accepted. The "g" checks accept 3
                                ' or 4 and the "b" checks accept 2 or 4, so couleur 4 passes on
                                ' every edge.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre uses the same key as couleur1, and chiffrage is
                                    ' called with it set. The chiffred value is copied into
                                    ' chiffre2d straight away so the form built later can use it.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle17_2.Top = ctrl.Top
                                    triangle17_2.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, which is the test
                                    ' every scan uses. It is also why the overlap guard further
                                    ' down has to exclude triangle17_2 by name.
                                    triangle17_2.Enabled = False
                                    ' trg1 gates both neighbour scans and the form, and because it
                                    ' is set, passes two and three are skipped. The loop does not
                                    ' stop at this match, so another placed tile in range later in
                                    ' the scan would snap the tile again and overwrite chiffre2d.
                                    trg1 = 1
                                Else
                                    ' A wrong colour sends the tile back to triangle17_1's
                                    ' position and leaves. No form opens and the counter is
                                    ' unchanged.
                                    triangle17_2.Top = triangle17_1.Top
                                    triangle17_2.Left = triangle17_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' After the snap the tile sits exactly on a placed tile's grid position, so this neighbour
        ' test uses exact equality. It looks for a placed tile 30 px to the right at the same Top,
        ' read through its "g" key.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, after snapping to 130, 200, a placed tile at 160,
                                ' 200 matches, but one at 161, 200 does not.
                                If triangle17_2.Left + 30 = ctrl2.Left And triangle17_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is later paired with chiffre1d in the form's
                                        ' second row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A colour clash with the right-hand neighbour undoes the
                                        ' snap. The tile returns to triangle17_1's position and is
                                        ' enabled again so it can be dragged once more.
                                        triangle17_2.Top = triangle17_1.Top
                                        triangle17_2.Left = triangle17_1.Left
                                        triangle17_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        ' The third check of pass one looks for a placed tile exactly 53 px above, read through
        ' its "b" key, with couleur 2 or 4 accepted. A tile snapped to 130, 200 matches a placed
        ' tile at 130, 147.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle17_2.Top - 53 = ctrl3.Top And triangle17_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is later paired with chiffre1h in the form's
                                        ' third row.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle17_2.Top = triangle17_1.Top
                                        triangle17_2.Left = triangle17_1.Left
                                        triangle17_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        ' The overlap guard scans even-suffixed names, which include triangle17_2 itself. The name
        ' test therefore skips this tile once the snap has disabled it. Any other placed even tile
        ' at exactly the same Top and Left sends this tile back. The guard runs even when trg1 is
        ' 0, and then it compares the raw drop position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle17_2.Top = ctrl4.Top And triangle17_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle17_2" Then

                                triangle17_2.Enabled = True

                                triangle17_2.Top = triangle17_1.Top
                                triangle17_2.Left = triangle17_1.Left

                                triangle17_2.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A new calculseul instance is opened for every successful pass-one drop. Row one pairs
        ' the left tile's chiffre2d with this tile's chiffre1g.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()

            ' operation picks the exercise: 1 for "+", 2 for "-", 3 for "x" and 4 for ":". Any
            ' other value leaves the number fields and the sign as the form created them.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For subtraction the value that compares greater goes first. With chiffre2d 3 and
                ' chiffre1g 2 the row reads 3 - 2; with chiffre2d 1 it reads 2 - 1. A tie takes
                ' the Else branch, which puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If

                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Rnd returns a value in [0, 1), so 2*Rnd()+1 lies in [1, 3) and Int yields 1 or
                ' 2. For example, Rnd 0.3 gives 1.6 and then 1, which keeps the neighbour's number
                ' first, while Rnd 0.8 gives 2.6 and then 2, which swaps the order.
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

                ' Division uses the same greater-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If

                calcul.signe1.Text = ":"

            End If

            ' The second row is filled only when a right-hand neighbour was accepted, and it pairs
            ' chiffre3g with chiffre1d under the same operation rules as row one.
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
            ' The third row is filled only when a tile above was accepted, and it pairs chiffre4b
            ' with chiffre1h.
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
                    mul = Int((2 * Rnd()) + 1)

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

            ' A row without a neighbour is shown as "/" and its result box is disabled, so only
            ' rows that have a pair can take an answer.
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
            ' The total is disabled only when both extra rows are empty. With at least one extra
            ' row filled it stays editable.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row's labels get nombrechiffre followed by "
            ' x". Row one is always filled. For example, nombrechiffre 3 gives "3 x".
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

        ' Pass two runs only when pass one did not snap, and it treats the drop as sitting left of
        ' a placed tile. With ctrl at 100, 200 and a drop at 65, 208, the offsets are 65-70=-5 and
        ' 208-200=8, so the tile snaps to 70, 200.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle17_2.Top < (socle1.Top - triangle1_1.Height) Then
                                ' Here the placed tile's "g" edge faces this tile, so colours 3 or
                                ' 4 are accepted and chiffre2g is later paired with chiffre1d.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                If triangle17_2.Top - ctrl.Top <= 10 And triangle17_2.Top - ctrl.Top >= -10 And triangle17_2.Left - (ctrl.Left - 30) <= 10 And triangle17_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle17_2.Top = ctrl.Top
                                        triangle17_2.Left = ctrl.Left - 30
                                        triangle17_2.Enabled = False
                                        trg2 = 1
                                        ' This handler only ever sets gauche to 1 and does not
                                        ' clear it with the other flags.
                                        gauche = 1
                                    Else
                                        triangle17_2.Top = triangle17_1.Top
                                        triangle17_2.Left = triangle17_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This looks for a placed tile exactly 30 px to the left, read through its "d" key
            ' with couleur 1 or 4. Its number chiffre3d goes to row two against chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle17_2.Left - 30 = ctrl2.Left And triangle17_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle17_2.Top = triangle17_1.Top
                                            triangle17_2.Left = triangle17_1.Left
                                            triangle17_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' This looks for a tile exactly 53 px above, as in pass one, but sets trh2. It writes
            ' the same shared chiffre4b that pass one uses.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle17_2.Top - 53 = ctrl3.Top And triangle17_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle17_2.Top = triangle17_1.Top
                                            triangle17_2.Left = triangle17_1.Left
                                            triangle17_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' The same overlap guard runs on the pass-two position. It runs even when trg2 is 0,
            ' so an unsnapped drop that sits exactly on a placed even tile is still sent back.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle17_2.Top = ctrl4.Top And triangle17_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle17_2" Then

                                    triangle17_2.Enabled = True

                                    triangle17_2.Top = triangle17_1.Top
                                    triangle17_2.Left = triangle17_1.Left

                                    triangle17_2.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The pass-two form puts chiffre2g against chiffre1d in row one, chiffre3d against
            ' chiffre1g in row two, and chiffre4b against chiffre1h in row three.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then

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
                    mul = Int((2 * Rnd()) + 1)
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

                ' Row two is filled only when the left-hand neighbour was accepted.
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
                ' Row three is filled only when the tile above was accepted.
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
                        mul = Int((2 * Rnd()) + 1)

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

                ' Rows left without a neighbour are shown as "/" and locked, as in the pass-one
                ' form.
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
                ' The prefix labels follow the same rule as before: row one always, and rows two
                ' and three only when filled.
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

        ' Pass three runs only when neither side snap happened, and it takes the placed tile to be
        ' directly above, 53 px higher. With ctrl at 100, 200 and a drop at 95, 258, the offsets
        ' are 258-200-53=5 and 95-100=-5, so the tile snaps to 100, 253.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle17_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                If triangle17_2.Top - ctrl.Top - 53 <= 10 And triangle17_2.Top - ctrl.Top - 53 >= -10 And triangle17_2.Left - ctrl.Left <= 10 And triangle17_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b comes from the placed tile's "b" edge and is
                                        ' later paired with chiffre1h in row one.
                                        chiffre2b = chiffreb
                                        triangle17_2.Top = ctrl.Top + 53
                                        triangle17_2.Left = ctrl.Left
                                        triangle17_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle17_2.Top = triangle17_1.Top
                                        triangle17_2.Left = triangle17_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This looks for a placed tile exactly 30 px to the left, read through its "d" key
            ' with couleur 1 or 4, and stores chiffre3d for row two.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle17_2.Left - 30 = ctrl2.Left And triangle17_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle17_2.Top = triangle17_1.Top
                                            triangle17_2.Left = triangle17_1.Left
                                            triangle17_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' This looks for a placed tile exactly 30 px to the right, read through its "g" key
            ' with couleur 3 or 4. In this pass trh3 therefore marks a right-hand neighbour, not a
            ' tile above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle17_2.Left + 30 = ctrl3.Left And triangle17_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle17_2.Top = triangle17_1.Top
                                            triangle17_2.Left = triangle17_1.Left
                                            triangle17_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If

            ' The same overlap guard applies to the pass-three position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle17_2.Top = ctrl4.Top And triangle17_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle17_2" Then

                                    triangle17_2.Enabled = True

                                    triangle17_2.Top = triangle17_1.Top
                                    triangle17_2.Left = triangle17_1.Left

                                    triangle17_2.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The pass-three form puts chiffre2b against chiffre1h in row one, chiffre3d against
            ' chiffre1g in row two, and chiffre4g against chiffre1d in row three.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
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
                    mul = Int((2 * Rnd()) + 1)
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
                        mul = Int((2 * Rnd()) + 1)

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
                ' Row three in this pass pairs the right-hand neighbour's chiffre4g with
                ' chiffre1d.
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
                        mul = Int((2 * Rnd()) + 1)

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

                ' Rows without a neighbour are locked with "/", and the total is locked only when
                ' both extra rows are empty.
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
                ' The prefix labels follow the same rule as in the other two forms.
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
        ' When no pass snapped and no early exit fired, the tile is returned to triangle17_1's
        ' position. It was never disabled in that case, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle17_2.Top = triangle17_1.Top
            triangle17_2.Left = triangle17_1.Left
        End If

        ' The passes exclude each other, so at most one of the three flags is set and the counter
        ' rises by exactly one for each accepted drop. The new count is written to the compteur
        ' label.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
