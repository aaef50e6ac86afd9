' Handles the release of the draggable tile triangle52_2 on the Panel1 board. It tries to snap the
' tile next to a tile that is already placed, checks each edge the tile now touches, and opens a
' calculseul form with one arithmetic row per touching edge. Three placements are tried in turn:
' to the right of a placed tile, to its left, then below it, and each later one runs only when the
' earlier ones did not snap. A placed tile is recognised by being disabled, and a neighbour's edge
' value comes from setting couleur1 or chiffre, calling couleur_triangle or chiffrage, and then
' reading couleur or chiffreg, chiffred or chiffreb. A rejected drop sends the tile back to
' triangle52_1's position, and a successful one adds one to compteurtriangle.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' The handler has several exits. A right click swaps tiles. A wrong colour or an overlap sends
    ''' the tile home and leaves early. Otherwise the end of the handler either sends the tile home,
    ''' when nothing snapped, or counts the placement.
    ''' </summary>
    Private Sub triangle52_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle52_2.MouseUpEvent

        ' Right button (2) hides this tile and brings triangle52_3 to the front. The rest of the
        ' handler does not run for this tile.
        If e.button = 2 Then
            triangle52_2.Visible = False
            triangle52_3.Visible = True
            ' BringToFront raises triangle52_3 in the Panel1 z-order, so it is drawn above any
            ' overlapping controls.
            triangle52_3.BringToFront()
            Exit Sub
        End If

        ' A left release clears _mouseDown. A button value other than 1 or 2 leaves _mouseDown as
        ' it is but still runs all the snapping below.
        If e.button = 1 Then _mouseDown = False

        ' There is one trg, trd and trh flag per attempt (1 to 3): trg marks that the tile snapped
        ' to an anchor, and trd and trh mark that a second and a third neighbour were found. All
        ' start at 0 on each release, and every later branch tests them for 1.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the tile's own edge values. chiffre1g is paired with the neighbour on its
        ' left, chiffre1d with the neighbour on its right and chiffre1h with the neighbour above,
        ' as the calculseul rows below show. Changing them changes every sum shown for this tile.
        chiffre1g = 6
        chiffre1d = 4
        chiffre1h = 2

        ' Attempt 1 looks for a placed anchor on the left. Names triangle1_1 to triangle61_5 with
        ' odd suffixes 1, 3 and 5 are built, and each is compared with every control in Panel1, so
        ' only controls inside Panel1 count. The drop is considered only while the tile's top is
        ' more than one triangle1_1 height above socle1's top. For example, socle1.Top 500 and
        ' height 53 require Top below 447.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle And ctrl.Enabled = False And triangle52_2.Top < (socle1.Top - triangle1_1.Height) Then
                        ' Mid from character 9 drops the eight letters of "triangle", so
                        ' "triangle12_3" gives "12_3" and couleur1 "coul12_3d". The trailing d, g
                        ' or b selects which edge of that tile is queried, and couleur is read
                        ' after couleur_triangle returns.
                        couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                        couleur_triangle()
                        ' This is the snap window. The tile's top must be within 10 px of the
                        ' anchor's top, and its left within 10 px of anchor.Left + 30. For
                        ' example, an anchor at Left 100, Top 200 and a drop at Left 137, Top 195
                        ' give 137 - 130 = 7 and 195 - 200 = -5, both inside, so the tile moves to
                        ' Left 130, Top 200.
                        If triangle52_2.Top - ctrl.Top <= 10 And triangle52_2.Top - ctrl.Top >= -10 And triangle52_2.Left - (ctrl.Left + 30) <= 10 And triangle52_2.Left - (ctrl.Left + 30) >= -10 Then
                            ' Only colour 1 or 4 on the anchor's d edge is accepted. Any other
                            ' colour on a tile inside the window rejects the drop.
                            If couleur = 1 Or couleur = 4 Then
                                chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                ' chiffre is set to the same coul name before chiffrage is called.
                                ' The value is then taken from chiffred, matching the d suffix,
                                ' and becomes the neighbour operand of the first row.
                                chiffrage()
                                chiffre2d = chiffred
                                ' Exact coordinates are set here so that the exact-equality
                                ' neighbour tests below can match. Disabling the tile marks it as
                                ' placed, which is the same test this handler applies to every
                                ' other tile.
                                triangle52_2.Top = ctrl.Top
                                triangle52_2.Left = ctrl.Left + 30
                                triangle52_2.Enabled = False
                                ' The scan goes on after a snap, so any later controls are
                                ' compared against the snapped position rather than the drop
                                ' position.
                                trg1 = 1
                            Else
                                ' A wrong colour near an anchor sends the tile home and leaves the
                                ' handler at once, without trying attempts 2 or 3 and without
                                ' counting.
                                triangle52_2.Top = triangle52_1.Top
                                triangle52_2.Left = triangle52_1.Left
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' This looks for a second neighbour for attempt 1: a placed tile whose left is exactly 30
        ' px right of the snapped tile, at the same top. Exact equality works only because both
        ' tiles were snapped onto the 30 px step.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g edge of the right-hand tile is the one that faces this
                                ' tile.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle52_2.Left + 30 = ctrl2.Left And triangle52_2.Top = ctrl2.Top Then
                                    ' Colour 3 or 4 is accepted, and its value goes to chiffre3g
                                    ' and sets trd1, which fills the second row of the form. Any
                                    ' other colour undoes the snap: the tile goes home, is enabled
                                    ' again so it no longer counts as placed, and the handler
                                    ' ends.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle52_2.Top = triangle52_1.Top
                                        triangle52_2.Left = triangle52_1.Left
                                        triangle52_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' This looks for a third neighbour: a placed tile exactly 53 px above, at the same left,
        ' queried on its b edge. For example, a tile snapped at Top 200 matches a tile at Top 147.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle52_2.Top - 53 = ctrl3.Top And triangle52_2.Left = ctrl3.Left Then
                                    ' Colours 1 to 4 are all accepted here. Any other value undoes
                                    ' the snap in the same way as the right-hand check.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle52_2.Top = triangle52_1.Top
                                        triangle52_2.Left = triangle52_1.Left
                                        triangle52_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The overlap check runs whether or not attempt 1 snapped. A placed tile with an even
        ' suffix (2, 4 or 6) at exactly the same top and left rejects the drop.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test skips triangle52_2 itself, which is disabled after a
                            ' snap and would otherwise always match its own position.
                            If triangle52_2.Top = ctrl4.Top And triangle52_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle52_2" Then
                                ' Enabled is set both before and after the move. The tile leaves
                                ' the board unplaced, and no form or count follows.
                                triangle52_2.Enabled = True
                                triangle52_2.Top = triangle52_1.Top
                                triangle52_2.Left = triangle52_1.Left
                                triangle52_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Only a snapped tile reaches the form. Each row pairs a neighbour's value with the
        ' matching edge value of this tile.
        If trg1 = 1 Then
            ' A new calculseul instance is created and shown for each successful drop, and its
            ' fields are filled after Show.
            Dim calcul As New calculseul
            calcul.Show()
            ' operation selects the sign. 1 adds, 2 subtracts, 3 multiplies in random order and 4
            ' divides, and 2 and 4 put the larger number first. For example, with chiffre2d 3 and
            ' chiffre1g 6, operation 1 shows 3 + 6 and operation 2 shows 6 - 3. Any other value
            ' leaves the first row as the form sets it.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Ties take the else branch, which puts chiffre1g first; both orders show the same
                ' pair of numbers.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. A value of 1
                ' keeps the neighbour's value first, and 2 swaps the order.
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
                ' Division also puts the larger value first. For example, 6 and 3 show as 6 : 3
                ' whichever tile holds which value.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' The second row pairs the right-hand neighbour (chiffre3g) with chiffre1d and follows
            ' the same sign and ordering rules as the first row.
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

            ' The third row pairs the neighbour above (chiffre4b) with chiffre1h, using the same
            ' rules.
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

            ' A row without a neighbour shows "/" in both number fields and in its answer field,
            ' and that answer field is disabled.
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

            ' When only the first row is filled, the total is also shown as "/" and disabled. With
            ' at least one extra row, it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled number gets a label made of nombrechiffre
            ' followed by " x". Rows left blank keep their m labels as the form sets them.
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


        ' Attempt 2 runs only when attempt 1 did not snap. This time the anchor must be on the
        ' right, and the window is centred on anchor.Left - 30. For example, an anchor at Left 200
        ' and a drop at Left 175 give 175 - 170 = 5, so the tile snaps to Left 170.
        If trg1 = 0 Then


            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle And ctrl.Enabled = False And triangle52_2.Top < (socle1.Top - triangle1_1.Height) Then
                            ' The anchor's g edge is queried, since that edge faces a tile placed
                            ' to its left.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                            couleur_triangle()
                            If triangle52_2.Top - ctrl.Top <= 10 And triangle52_2.Top - ctrl.Top >= -10 And triangle52_2.Left - (ctrl.Left - 30) <= 10 And triangle52_2.Left - (ctrl.Left - 30) >= -10 Then
                                ' Colour 3 or 4 is accepted, and the value goes to chiffre2g to be
                                ' paired with chiffre1d. Any other colour sends the tile home and
                                ' ends the handler.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                    chiffrage()
                                    chiffre2g = chiffreg
                                    triangle52_2.Top = ctrl.Top
                                    triangle52_2.Left = ctrl.Left - 30
                                    triangle52_2.Enabled = False
                                    trg2 = 1
                                    ' gauche is set to 1 only on this path and is not read
                                    ' anywhere in this handler.
                                    gauche = 1
                                Else
                                    triangle52_2.Top = triangle52_1.Top
                                    triangle52_2.Left = triangle52_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The second neighbour here is a placed tile exactly 30 px to the left, queried on its
            ' d edge.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' A match needs exact equality with the snapped position,
                                    ' which holds only for tiles placed on the same 30 px step.
                                    If triangle52_2.Left - 30 = ctrl2.Left And triangle52_2.Top = ctrl2.Top Then
                                        ' Colour 1 or 4 is accepted into chiffre3d, which is later
                                        ' paired with chiffre1g. Any other colour undoes the snap,
                                        ' re-enables the tile and ends the handler.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle52_2.Top = triangle52_1.Top
                                            triangle52_2.Left = triangle52_1.Left
                                            triangle52_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The check for a neighbour above works as in attempt 1 and stores its value in
            ' chiffre4b as well.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    ' The tile above must be exactly 53 px higher at the same
                                    ' left. For example, a tile at Top 300 matches one at Top 247.
                                    If triangle52_2.Top - 53 = ctrl3.Top And triangle52_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle52_2.Top = triangle52_1.Top
                                            triangle52_2.Left = triangle52_1.Left
                                            triangle52_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap check as before, now run against the position from attempt
            ' 2. It rejects the drop if a placed even-suffix tile occupies that exact spot.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle52_2.Top = ctrl4.Top And triangle52_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle52_2" Then
                                    triangle52_2.Enabled = True
                                    triangle52_2.Top = triangle52_1.Top
                                    triangle52_2.Left = triangle52_1.Left
                                    triangle52_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The form rows mirror attempt 1 with the sides swapped. Row 1 pairs chiffre2g with
            ' chiffre1d, row 2 pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4b with
            ' chiffre1h.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For subtraction the larger value goes first. For example, chiffre2g 2 and
                    ' chiffre1d 4 show 4 - 2.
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

                ' Row 2 is filled only when a left-hand neighbour was found. Otherwise it gets the
                ' "/" treatment below.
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

                ' Row 3 is filled only when a tile was found directly above.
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

                ' Rows without a neighbour are blanked and their answer field is disabled, just as
                ' for the first attempt's form.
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

                ' The m labels are filled only for the rows that hold numbers.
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


        ' Attempt 3 runs only when neither side snap happened. The tile must sit about 53 px below
        ' a placed tile, at the same left. For example, an anchor at Top 100, Left 60 and a drop
        ' at Top 160, Left 55 give 160 - 100 - 53 = 7 and -5, so the tile snaps to Top 153, Left
        ' 60.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        ' The same socle1 height limit as in the other attempts applies before any
                        ' anchor is considered.
                        If ctrl.Name = triangle And ctrl.Enabled = False And triangle52_2.Top < (socle1.Top - triangle1_1.Height) Then
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                            couleur_triangle()
                            ' The 53 px offset is subtracted before the ±10 px test, so the window
                            ' is centred one tile height below the anchor.
                            If triangle52_2.Top - ctrl.Top - 53 <= 10 And triangle52_2.Top - ctrl.Top - 53 >= -10 And triangle52_2.Left - ctrl.Left <= 10 And triangle52_2.Left - ctrl.Left >= -10 Then
                                ' Any colour from 1 to 4 on the anchor's b edge is accepted, and
                                ' its value in chiffre2b is paired with chiffre1h.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                    chiffrage()
                                    chiffre2b = chiffreb
                                    ' The tile is moved exactly one step of 53 px below the
                                    ' anchor, so the exact side checks that follow can match.
                                    triangle52_2.Top = ctrl.Top + 53
                                    triangle52_2.Left = ctrl.Left
                                    triangle52_2.Enabled = False
                                    trg3 = 1
                                Else
                                    triangle52_2.Top = triangle52_1.Top
                                    triangle52_2.Left = triangle52_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the tile under an anchor, the side neighbours are checked next, starting with a
            ' tile 30 px to the left on its d edge. Colour 1 or 4 is accepted into chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' A match needs the same top and a left exactly 30 px smaller
                                    ' than this tile's left.
                                    If triangle52_2.Left - 30 = ctrl2.Left And triangle52_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle52_2.Top = triangle52_1.Top
                                            triangle52_2.Left = triangle52_1.Left
                                            triangle52_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The right-hand neighbour is checked next, on its g edge. Colour 3 or 4 is accepted
            ' into chiffre4g, and trh3 is set, so here the third row holds a side neighbour rather
            ' than one above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' For example, a tile snapped at Left 60 matches a right-hand
                                    ' tile at Left 90 with the same top.
                                    If triangle52_2.Left + 30 = ctrl3.Left And triangle52_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle52_2.Top = triangle52_1.Top
                                            triangle52_2.Left = triangle52_1.Left
                                            triangle52_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated for the position from attempt 3 before any form opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle52_2.Top = ctrl4.Top And triangle52_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle52_2" Then
                                    triangle52_2.Enabled = True
                                    triangle52_2.Top = triangle52_1.Top
                                    triangle52_2.Left = triangle52_1.Left
                                    triangle52_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The rows pair chiffre2b with chiffre1h, chiffre3d with chiffre1g, and chiffre4g with
            ' chiffre1d.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' If both values are equal, the else branch puts chiffre1h first; either order
                    ' shows the same pair.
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

                ' Row 2 holds the left-hand neighbour found in attempt 3.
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

                ' Row 3 holds the right-hand neighbour, using chiffre4g and chiffre1d.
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

                ' An empty side is blanked with "/" and its answer field is disabled.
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

                ' The total is disabled only when neither side neighbour was found.
                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If

                ' The multiplier labels follow the same rule as in the other two attempts.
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

        ' When nothing snapped, the tile goes back to triangle52_1's position. Enabled is not
        ' changed here.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle52_2.Top = triangle52_1.Top
            triangle52_2.Left = triangle52_1.Left
        End If

        ' Each successful placement adds one to compteurtriangle and shows it in compteur. Early
        ' exits above never reach this point, so rejected drops are not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
