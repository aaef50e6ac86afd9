' Handles the release of a dragged triangle piece on the board panel. A right click swaps it for a
' sibling piece. Any other release tries to snap the piece next to a piece already placed and then
' checks its neighbours. Three placements are tried in order: to the right of an anchor, to its
' left, then 53 pixels above it, each only when the earlier ones did not snap. Colours and numbers
' of adjoining edges come back through shared fields filled by couleur_triangle and chiffrage, and
' a refused drop returns the piece to triangle61_2's position. A successful drop opens a
' calculseul form with the number pairs for the current operation and raises the placed-piece
' counter.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' All results flow through form-level state. The flags trg1 to trh3 record which placement
    ''' snapped and which neighbours matched, and the chiffre fields carry the numbers to the
    ''' arithmetic form. Only button code 2 takes an early path; any other button code also runs the
    ''' placement logic.
    ''' </summary>
    Private Sub triangle61_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle61_3.MouseUpEvent
        ' Button code 2 is the right button. It swaps this piece for triangle61_4, brought to the
        ' front so it is drawn above the other pieces. The rest of the handler does not run for
        ' triangle61_3.
        If e.button = 2 Then
            triangle61_3.Visible = False
            triangle61_4.Visible = True
            triangle61_4.BringToFront()
            Exit Sub
        End If
        ' A left-button release ends the drag by clearing _mouseDown. Other buttons skip this step
        ' but still go through every placement check below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are reset on every release so a result from an earlier drop cannot leak
        ' into this one. trg1, trg2 and trg3 mark which placement snapped, and the trd and trh
        ' flags mark whether a side or bottom neighbour was found for that placement.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are fixed numbers for this piece's own edges, each paired below with a neighbour's
        ' number. chiffre1g goes with a piece on its left, chiffre1d with one on its right, and
        ' chiffre1b with one 53 pixels below.
        chiffre1g = 5
        chiffre1d = 1
        chiffre1b = 6
        ' First placement: search the pieces with suffix _2, _4 or _6 (61 x 3 names) for an
        ' anchor, and try to put this piece 30 pixels to its right. Each name is looked up by
        ' walking all of Panel1.Controls, so a name with no control is simply skipped.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a piece already on the board, because this
                        ' handler disables a piece once it snaps. Anchors at or below socle1.Top
                        ' minus one piece height are ignored.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' "triangle" has 8 characters, so Mid from position 9 keeps the
                            ' suffix: triangle12_4 gives coul12_4d. couleur_triangle takes no
                            ' argument, so couleur1 must be set before the call, and its outcome
                            ' is read from couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window: the drop must be within 10 pixels vertically of the
                            ' anchor and within 10 pixels horizontally of the spot 30 pixels to
                            ' its right. Example: an anchor at Left 200, Top 100 and a drop at
                            ' Left 235, Top 95 give 235 - 230 = 5 and 95 - 100 = -5, so the piece
                            ' snaps to Left 230, Top 100.
                            If triangle61_3.Top - ctrl.Top <= 10 And triangle61_3.Top - ctrl.Top >= -10 And triangle61_3.Left - (ctrl.Left + 30) <= 10 And triangle61_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour values 2 and 4 on the anchor's d edge allow a piece
                                ' on its right. Any other value ends the handler with the piece
                                ' back at triangle61_2's position, with no calculation form and no
                                ' counter change.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage also works through shared fields: chiffre names
                                    ' the edge, and the number comes back in chiffred. It is kept
                                    ' in chiffre2d for the first row of the calculation.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle61_3.Top = ctrl.Top
                                    triangle61_3.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which the neighbour
                                    ' scans and the overlap check rely on. The loops keep running
                                    ' after a snap, so any later anchor is compared against the
                                    ' snapped position.
                                    triangle61_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Enabled is left as it is here, because on this path the
                                    ' piece has not been disabled yet.
                                    triangle61_3.Top = triangle61_2.Top
                                    triangle61_3.Left = triangle61_2.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' Right-hand neighbour: a placed piece whose Left is exactly 30 more and whose Top is
        ' equal. Exact equality is used, so only a piece lying exactly one 30-pixel step away
        ' matches.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Here the neighbour's g edge is read. It accepts colour values 1
                                ' to 4, a wider set than the 2 or 4 required of the anchor's d
                                ' edge.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle61_3.Left + 30 = ctrl2.Left And triangle61_3.Top = ctrl2.Top Then
                                    ' Any other colour undoes the placement. The piece goes back
                                    ' to triangle61_2's spot and is enabled again, since the snap
                                    ' above disabled it.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the number for the second row, paired
                                        ' with chiffre1d, and trd1 marks that row as in use.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle61_3.Top = triangle61_2.Top
                                        triangle61_3.Left = triangle61_2.Left
                                        triangle61_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Bottom neighbour: a placed piece exactly 53 pixels lower at the same Left, whose h edge
        ' must have colour 3 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()

                                If triangle61_3.Top + 53 = ctrl3.Top And triangle61_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h feeds the third row, paired with chiffre1b,
                                        ' and trh1 marks that row as in use.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' A wrong bottom colour refuses the whole drop even when
                                        ' the side neighbour matched, because Exit Sub skips the
                                        ' form and the counter.
                                        triangle61_3.Top = triangle61_2.Top
                                        triangle61_3.Left = triangle61_2.Left
                                        triangle61_3.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check, run whatever the snap result. If any disabled piece with suffix _1, _3 or
        ' _5 already sits at exactly this piece's Top and Left, the drop is refused. The name test
        ' skips this piece itself, which would otherwise always match once the snap has disabled
        ' it.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle61_3.Top = ctrl4.Top And triangle61_3.Left = ctrl4.Left And ctrl4.Name <> "triangle61_3" Then
                                ' The piece is enabled so it can be dragged again and returned to
                                ' triangle61_2's spot. The handler then exits before any form or
                                ' counter is touched.
                                triangle61_3.Enabled = True

                                triangle61_3.Top = triangle61_2.Top
                                triangle61_3.Left = triangle61_2.Left
                                triangle61_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A new calculseul form is created for each successful first placement. Its boxes are
        ' filled after Show is called.
        If trg1 = 1 Then
            Dim calcul61 As New calculseul
            calcul61.Show()
            ' Row one pairs the anchor's number chiffre2d with chiffre1g. Addition keeps that
            ' order, and the sign label shows the operation.
            If operation = 1 Then ' addition
                calcul61.chiffre1.Text = chiffre2d
                calcul61.chiffre2.Text = chiffre1g
                calcul61.signe1.Text = "+"
            ElseIf operation = 2 Then 'soust
                ' Subtraction puts the larger number first so the difference is never negative.
                ' Example: chiffre2d = 3 and chiffre1g = 5 show 5 - 3. With equal numbers the Else
                ' branch runs, which writes the same pair.
                If chiffre2d > chiffre1g Then
                    calcul61.chiffre1.Text = chiffre2d
                    calcul61.chiffre2.Text = chiffre1g

                Else
                    calcul61.chiffre1.Text = chiffre1g
                    calcul61.chiffre2.Text = chiffre2d
                End If

                calcul61.signe1.Text = "-"
            ElseIf operation = 3 Then ' multiplication
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd() + 1) is 1 or 2 and picks at random which factor is written first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul61.chiffre1.Text = chiffre2d
                    calcul61.chiffre2.Text = chiffre1g
                Else
                    calcul61.chiffre1.Text = chiffre1g
                    calcul61.chiffre2.Text = chiffre2d
                End If
                calcul61.signe1.Text = "x"
            ElseIf operation = 4 Then ' diviser
                ' Division uses the same larger-first order as subtraction, so the first number is
                ' never the smaller of the two.
                If chiffre2d > chiffre1g Then
                    calcul61.chiffre1.Text = chiffre2d
                    calcul61.chiffre2.Text = chiffre1g

                Else
                    calcul61.chiffre1.Text = chiffre1g
                    calcul61.chiffre2.Text = chiffre2d
                End If
                calcul61.signe1.Text = ":"
            End If
            ' The second row is filled only when a right-hand neighbour matched. It uses chiffre3g
            ' and chiffre1d, ordered by the same rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then ' addition
                    calcul61.chiffre3.Text = chiffre3g
                    calcul61.chiffre4.Text = chiffre1d
                    calcul61.signe2.Text = "+"
                ElseIf operation = 2 Then 'soust
                    If chiffre3g > chiffre1d Then
                        calcul61.chiffre3.Text = chiffre3g
                        calcul61.chiffre4.Text = chiffre1d

                    Else
                        calcul61.chiffre3.Text = chiffre1d
                        calcul61.chiffre4.Text = chiffre3g
                    End If

                    calcul61.signe2.Text = "-"
                ElseIf operation = 3 Then ' multiplication
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul61.chiffre3.Text = chiffre3g
                        calcul61.chiffre4.Text = chiffre1d
                    Else
                        calcul61.chiffre3.Text = chiffre1d
                        calcul61.chiffre4.Text = chiffre3g
                    End If
                    calcul61.signe2.Text = "x"
                ElseIf operation = 4 Then ' diviser
                    If chiffre3g > chiffre1d Then
                        calcul61.chiffre3.Text = chiffre3g
                        calcul61.chiffre4.Text = chiffre1d

                    Else
                        calcul61.chiffre3.Text = chiffre1d
                        calcul61.chiffre4.Text = chiffre3g
                    End If
                    calcul61.signe2.Text = ":"
                End If
            End If

            ' The third row sets the bottom neighbour's chiffre4h against chiffre1b, with the same
            ' ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then ' addition
                    calcul61.chiffre5.Text = chiffre4h
                    calcul61.chiffre6.Text = chiffre1b
                    calcul61.signe3.Text = "+"
                ElseIf operation = 2 Then 'soust
                    If chiffre4h > chiffre1b Then
                        calcul61.chiffre5.Text = chiffre4h
                        calcul61.chiffre6.Text = chiffre1b

                    Else
                        calcul61.chiffre5.Text = chiffre1b
                        calcul61.chiffre6.Text = chiffre4h
                    End If

                    calcul61.signe3.Text = "-"
                ElseIf operation = 3 Then ' multiplication
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul61.chiffre5.Text = chiffre4h
                        calcul61.chiffre6.Text = chiffre1b
                    Else
                        calcul61.chiffre5.Text = chiffre1b
                        calcul61.chiffre6.Text = chiffre4h
                    End If
                    calcul61.signe3.Text = "x"
                ElseIf operation = 4 Then ' diviser
                    If chiffre4h > chiffre1b Then
                        calcul61.chiffre5.Text = chiffre4h
                        calcul61.chiffre6.Text = chiffre1b

                    Else
                        calcul61.chiffre5.Text = chiffre1b
                        calcul61.chiffre6.Text = chiffre4h
                    End If
                    calcul61.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour gets "/" in both number boxes. Its result box also shows "/"
            ' and is disabled so nothing can be entered there.
            If trd1 = 0 Then
                calcul61.chiffre3.Text = "/"
                calcul61.chiffre4.Text = "/"
                calcul61.resultat2.Text = "/"
                calcul61.resultat2.Enabled = False

            End If
            If trh1 = 0 Then
                calcul61.chiffre5.Text = "/"
                calcul61.chiffre6.Text = "/"
                calcul61.resultat3.Text = "/"
                calcul61.resultat3.Enabled = False
            End If
            ' The total box is disabled only when neither extra row is in use, which leaves row
            ' one alone on the form.
            If trd1 = 0 And trh1 = 0 Then
                calcul61.total.Text = "/"
                calcul61.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each label of a row in use starts with nombrechiffre
            ' followed by " x". The first-row labels are always set.
            If chiffremultiple = 1 Then
                calcul61.m1.Text = nombrechiffre & " x"
                calcul61.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul61.m3.Text = nombrechiffre & " x"
                    calcul61.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul61.m5.Text = nombrechiffre & " x"
                    calcul61.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second placement, tried only when the first did not snap: the piece goes 30 pixels to
        ' the left of an anchor, whose g edge must have colour 1 to 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This uses the same plus or minus 10 window, now around ctrl.Left
                                ' - 30. Example: an anchor at Left 200, Top 100 and a drop at Left
                                ' 162, Top 108 give 162 - 170 = -8 and 8, so the piece snaps to
                                ' Left 170, Top 100.
                                If triangle61_3.Top - ctrl.Top <= 10 And triangle61_3.Top - ctrl.Top >= -10 And triangle61_3.Left - (ctrl.Left - 30) <= 10 And triangle61_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' On this path the anchor's number for row one is
                                        ' chiffre2g, paired with chiffre1d. gauche is set to 1
                                        ' only here.
                                        chiffre2g = chiffreg
                                        triangle61_3.Top = ctrl.Top
                                        triangle61_3.Left = ctrl.Left - 30
                                        triangle61_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' As in the first placement, an anchor with the wrong
                                        ' colour refuses the drop at once. The piece has not been
                                        ' disabled at this point.
                                        triangle61_3.Top = triangle61_2.Top
                                        triangle61_3.Left = triangle61_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The left-hand neighbour must sit exactly 30 pixels further left at the same Top,
            ' with colour 2 or 4 on its d edge. Its number chiffre3d goes against chiffre1g in row
            ' two.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle61_3.Left - 30 = ctrl2.Left And triangle61_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle61_3.Top = triangle61_2.Top
                                            triangle61_3.Left = triangle61_2.Left
                                            triangle61_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The bottom neighbour for this placement follows the same rule as before: 53 pixels
            ' lower, same Left, colour 3 or 4 on its h edge.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()

                                    If triangle61_3.Top + 53 = ctrl3.Top And triangle61_3.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle61_3.Top = triangle61_2.Top
                                            triangle61_3.Left = triangle61_2.Left
                                            triangle61_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is run again because this placement may have moved the piece onto
            ' a spot already taken.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle61_3.Top = ctrl4.Top And triangle61_3.Left = ctrl4.Left And ctrl4.Name <> "triangle61_3" Then
                                    triangle61_3.Enabled = True

                                    triangle61_3.Top = triangle61_2.Top
                                    triangle61_3.Left = triangle61_2.Left
                                    triangle61_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form for the second placement mirrors the first; only the sources change. Row
            ' one is chiffre2g with chiffre1d, row two is chiffre3d with chiffre1g, and row three
            ' is chiffre4h with chiffre1b.
            If trg2 = 1 Then
                Dim calcul61 As New calculseul
                calcul61.Show()
                If operation = 1 Then ' addition
                    calcul61.chiffre1.Text = chiffre2g
                    calcul61.chiffre2.Text = chiffre1d
                    calcul61.signe1.Text = "+"
                ElseIf operation = 2 Then 'soust
                    If chiffre2g > chiffre1d Then
                        calcul61.chiffre1.Text = chiffre2g
                        calcul61.chiffre2.Text = chiffre1d

                    Else
                        calcul61.chiffre1.Text = chiffre1d
                        calcul61.chiffre2.Text = chiffre2g
                    End If

                    calcul61.signe1.Text = "-"
                ElseIf operation = 3 Then ' multiplication
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul61.chiffre1.Text = chiffre2g
                        calcul61.chiffre2.Text = chiffre1d
                    Else
                        calcul61.chiffre1.Text = chiffre1d
                        calcul61.chiffre2.Text = chiffre2g
                    End If
                    calcul61.signe1.Text = "x"
                ElseIf operation = 4 Then ' diviser
                    If chiffre2g > chiffre1d Then
                        calcul61.chiffre1.Text = chiffre2g
                        calcul61.chiffre2.Text = chiffre1d

                    Else
                        calcul61.chiffre1.Text = chiffre1d
                        calcul61.chiffre2.Text = chiffre2g
                    End If
                    calcul61.signe1.Text = ":"
                End If
                ' Row two appears only when the left-hand neighbour matched. Subtraction and
                ' division again put the larger of chiffre3d and chiffre1g first.
                If trd2 = 1 Then
                    If operation = 1 Then ' addition
                        calcul61.chiffre3.Text = chiffre3d
                        calcul61.chiffre4.Text = chiffre1g
                        calcul61.signe2.Text = "+"
                    ElseIf operation = 2 Then 'soust
                        If chiffre3d > chiffre1g Then
                            calcul61.chiffre3.Text = chiffre3d
                            calcul61.chiffre4.Text = chiffre1g

                        Else
                            calcul61.chiffre3.Text = chiffre1g
                            calcul61.chiffre4.Text = chiffre3d
                        End If

                        calcul61.signe2.Text = "-"
                    ElseIf operation = 3 Then ' multiplication
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul61.chiffre3.Text = chiffre3d
                            calcul61.chiffre4.Text = chiffre1g
                        Else
                            calcul61.chiffre3.Text = chiffre1g
                            calcul61.chiffre4.Text = chiffre3d
                        End If
                        calcul61.signe2.Text = "x"
                    ElseIf operation = 4 Then ' diviser
                        If chiffre3d > chiffre1g Then
                            calcul61.chiffre3.Text = chiffre3d
                            calcul61.chiffre4.Text = chiffre1g

                        Else
                            calcul61.chiffre3.Text = chiffre1g
                            calcul61.chiffre4.Text = chiffre3d
                        End If
                        calcul61.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then ' addition
                        calcul61.chiffre5.Text = chiffre4h
                        calcul61.chiffre6.Text = chiffre1b
                        calcul61.signe3.Text = "+"
                    ElseIf operation = 2 Then 'soust
                        If chiffre4h > chiffre1b Then
                            calcul61.chiffre5.Text = chiffre4h
                            calcul61.chiffre6.Text = chiffre1b

                        Else
                            calcul61.chiffre5.Text = chiffre1b
                            calcul61.chiffre6.Text = chiffre4h
                        End If

                        calcul61.signe3.Text = "-"
                    ElseIf operation = 3 Then ' multiplication
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul61.chiffre5.Text = chiffre4h
                            calcul61.chiffre6.Text = chiffre1b
                        Else
                            calcul61.chiffre5.Text = chiffre1b
                            calcul61.chiffre6.Text = chiffre4h
                        End If
                        calcul61.signe3.Text = "x"
                    ElseIf operation = 4 Then ' diviser
                        If chiffre4h > chiffre1b Then
                            calcul61.chiffre5.Text = chiffre4h
                            calcul61.chiffre6.Text = chiffre1b

                        Else
                            calcul61.chiffre5.Text = chiffre1b
                            calcul61.chiffre6.Text = chiffre4h
                        End If
                        calcul61.signe3.Text = ":"
                    End If

                End If

                ' Unused rows are blanked and disabled as for the first placement, this time using
                ' trd2 and trh2.
                If trd2 = 0 Then
                    calcul61.chiffre3.Text = "/"
                    calcul61.chiffre4.Text = "/"
                    calcul61.resultat2.Text = "/"
                    calcul61.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    calcul61.chiffre5.Text = "/"
                    calcul61.chiffre6.Text = "/"
                    calcul61.resultat3.Text = "/"
                    calcul61.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul61.total.Text = "/"
                    calcul61.total.Enabled = False

                End If
                ' The label prefixes follow the same rule, driven by trd2 and trh2.
                If chiffremultiple = 1 Then
                    calcul61.m1.Text = nombrechiffre & " x"
                    calcul61.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul61.m3.Text = nombrechiffre & " x"
                        calcul61.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul61.m5.Text = nombrechiffre & " x"
                        calcul61.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Third placement, tried only when neither side placement snapped: the piece goes 53
        ' pixels above an anchor whose h edge must have colour 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 measures the drop against the spot 53 pixels above the
                                ' anchor. Example: an anchor at Left 200, Top 153 and a drop at
                                ' Left 204, Top 96 give 96 - 153 + 53 = -4 and 204 - 200 = 4, so
                                ' the piece snaps to Top 100, Left 200.
                                If triangle61_3.Top - ctrl.Top + 53 <= 10 And triangle61_3.Top - ctrl.Top + 53 >= -10 And triangle61_3.Left - ctrl.Left <= 10 And triangle61_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        ' On this path row one's number is chiffre2h, paired with
                                        ' chiffre1b.
                                        chiffre2h = chiffreh
                                        triangle61_3.Top = ctrl.Top - 53
                                        triangle61_3.Left = ctrl.Left
                                        triangle61_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle61_3.Top = triangle61_2.Top
                                        triangle61_3.Left = triangle61_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left-hand neighbour for this placement: 30 pixels to the left at the same Top, with
            ' colour 2 or 4 on its d edge. chiffre3d is kept for row two.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle61_3.Left - 30 = ctrl2.Left And triangle61_3.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle61_3.Top = triangle61_2.Top
                                            triangle61_3.Left = triangle61_2.Left
                                            triangle61_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A right-hand neighbour 30 pixels to the right, with g colour 1 to 4, stores its
            ' number in chiffre3g and also sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle61_3.Left + 30 = ctrl3.Left And triangle61_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle61_3.Top = triangle61_2.Top
                                            triangle61_3.Left = triangle61_2.Left
                                            triangle61_3.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check runs once more, now for the position chosen by the third
            ' placement.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle61_3.Top = ctrl4.Top And triangle61_3.Left = ctrl4.Left And ctrl4.Name <> "triangle61_3" Then
                                    triangle61_3.Enabled = True

                                    triangle61_3.Top = triangle61_2.Top
                                    triangle61_3.Left = triangle61_2.Left
                                    triangle61_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form for the third placement: row one pairs chiffre2h with chiffre1b, row two
            ' chiffre3d with chiffre1g, and row three chiffre4h with chiffre1b. Each operation
            ' uses the same ordering rules as before.
            If trg3 = 1 Then
                Dim calcul61 As New calculseul
                calcul61.Show()
                If operation = 1 Then ' addition
                    calcul61.chiffre1.Text = chiffre2h
                    calcul61.chiffre2.Text = chiffre1b
                    calcul61.signe1.Text = "+"

                ElseIf operation = 2 Then 'soust
                    If chiffre2h > chiffre1b Then
                        calcul61.chiffre1.Text = chiffre2h
                        calcul61.chiffre2.Text = chiffre1b

                    Else
                        calcul61.chiffre1.Text = chiffre1b
                        calcul61.chiffre2.Text = chiffre2h
                    End If

                    calcul61.signe1.Text = "-"
                ElseIf operation = 3 Then ' multiplication
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul61.chiffre1.Text = chiffre2h
                        calcul61.chiffre2.Text = chiffre1b
                    Else
                        calcul61.chiffre1.Text = chiffre1b
                        calcul61.chiffre2.Text = chiffre2h
                    End If
                    calcul61.signe1.Text = "x"
                ElseIf operation = 4 Then ' diviser
                    If chiffre2h > chiffre1b Then
                        calcul61.chiffre1.Text = chiffre2h
                        calcul61.chiffre2.Text = chiffre1b

                    Else
                        calcul61.chiffre1.Text = chiffre1b
                        calcul61.chiffre2.Text = chiffre2h
                    End If
                    calcul61.signe1.Text = ":"
                End If


                If trd3 = 1 Then
                    If operation = 1 Then ' addition
                        calcul61.chiffre3.Text = chiffre3d
                        calcul61.chiffre4.Text = chiffre1g
                        calcul61.signe2.Text = "+"
                    ElseIf operation = 2 Then 'soust
                        If chiffre3d > chiffre1g Then
                            calcul61.chiffre3.Text = chiffre3d
                            calcul61.chiffre4.Text = chiffre1g

                        Else
                            calcul61.chiffre3.Text = chiffre1g
                            calcul61.chiffre4.Text = chiffre3d
                        End If

                        calcul61.signe2.Text = "-"
                    ElseIf operation = 3 Then ' multiplication
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul61.chiffre3.Text = chiffre3d
                            calcul61.chiffre4.Text = chiffre1g
                        Else
                            calcul61.chiffre3.Text = chiffre1g
                            calcul61.chiffre4.Text = chiffre3d
                        End If
                        calcul61.signe2.Text = "x"
                    ElseIf operation = 4 Then ' diviser
                        If chiffre3d > chiffre1g Then
                            calcul61.chiffre3.Text = chiffre3d
                            calcul61.chiffre4.Text = chiffre1g

                        Else
                            calcul61.chiffre3.Text = chiffre1g
                            calcul61.chiffre4.Text = chiffre3d
                        End If
                        calcul61.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then ' addition
                        calcul61.chiffre5.Text = chiffre4h
                        calcul61.chiffre6.Text = chiffre1b
                        calcul61.signe3.Text = "+"
                    ElseIf operation = 2 Then 'soust
                        If chiffre4h > chiffre1b Then
                            calcul61.chiffre5.Text = chiffre4h
                            calcul61.chiffre6.Text = chiffre1b

                        Else
                            calcul61.chiffre5.Text = chiffre1b
                            calcul61.chiffre6.Text = chiffre4h
                        End If

                        calcul61.signe3.Text = "-"
                    ElseIf operation = 3 Then ' multiplication
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul61.chiffre5.Text = chiffre4h
                            calcul61.chiffre6.Text = chiffre1b
                        Else
                            calcul61.chiffre5.Text = chiffre1b
                            calcul61.chiffre6.Text = chiffre4h
                        End If
                        calcul61.signe3.Text = "x"
                    ElseIf operation = 4 Then ' diviser
                        If chiffre4h > chiffre1b Then
                            calcul61.chiffre5.Text = chiffre4h
                            calcul61.chiffre6.Text = chiffre1b

                        Else
                            calcul61.chiffre5.Text = chiffre1b
                            calcul61.chiffre6.Text = chiffre4h
                        End If
                        calcul61.signe3.Text = ":"
                    End If

                End If

                ' Rows whose flag is 0 are blanked and disabled as before. The total is disabled
                ' only when both extra rows are unused.
                If trd3 = 0 Then
                    calcul61.chiffre3.Text = "/"
                    calcul61.chiffre4.Text = "/"
                    calcul61.resultat2.Text = "/"
                    calcul61.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    calcul61.chiffre5.Text = "/"
                    calcul61.chiffre6.Text = "/"
                    calcul61.resultat3.Text = "/"
                    calcul61.resultat3.Enabled = False

                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul61.total.Text = "/"
                    calcul61.total.Enabled = False


                End If
                ' The label prefixes follow the same rule as for the other placements, driven by
                ' trd3 and trh3.
                If chiffremultiple = 1 Then
                    calcul61.m1.Text = nombrechiffre & " x"
                    calcul61.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul61.m3.Text = nombrechiffre & " x"
                        calcul61.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul61.m5.Text = nombrechiffre & " x"
                        calcul61.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' The counter goes up once per successful drop, whichever placement snapped. Refused drops
        ' leave through Exit Sub earlier and never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
        ' A drop that snapped nowhere goes back to triangle61_2's position. Enabled is left as it
        ' is, since no placement disabled the piece on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle61_3.Top = triangle61_2.Top
            triangle61_3.Left = triangle61_2.Left
        End If

    End Sub
End Class
