' Handles the release of the draggable triangle tile triangle23_1 on Panel1. It tries to attach
' the tile to an already placed tile and checks that the touching edges carry accepted color
' codes. On success it opens a calculseul form with one arithmetic row per touching edge. The
' anchor is tried in a fixed order: a tile to the tile's left, then to its right, then below it,
' and the first match fixes the snap position; two exact-position searches then pick up further
' neighbours. Edge colors and numbers come from couleur_triangle and chiffrage, which are fed
' through couleur1 and chiffre and are read back right after each call from couleur and from
' chiffred, chiffreg or chiffreh. A rejected drop sends the tile back to the spot of its twin
' triangle23_2, and an accepted one raises the placed-tile counter.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every release of the mouse over the tile. Besides the panel controls, it reads the
    ''' fields operation, chiffremultiple and nombrechiffre, and it updates compteurtriangle, so
    ''' those must hold their current game values before the player drops a tile.
    ''' </summary>
    Private Sub triangle23_1_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle23_1.MouseUpEvent
        ' The right button swaps this tile for triangle23_2 and brings that one to the front. The
        ' left button ends the drag. The snap logic below does not run after a right release.
        If e.button = 2 Then
            triangle23_1.Visible = False
            triangle23_2.Visible = True
            triangle23_2.BringToFront()
            Exit Sub

        End If
        ' Only a left release clears _mouseDown. Any other button code except 2 leaves _mouseDown
        ' as it is but still falls through to the snap logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The match flags are fields, so they are reset on every release; otherwise a match from
        ' the previous drop would leak into this one. trg1, trg2 and trg3 record which anchor
        ' direction matched; trd and trh record the second and third neighbour found for that
        ' direction.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers on this tile's three edges (7, 8 and 3). Each exercise row
        ' pairs one of them with the number on the neighbour edge it touches.
        chiffre1g = 7
        chiffre1d = 8
        chiffre1b = 3

        ' Candidate anchors are the controls named triangle1_2 through triangle61_6 with an even
        ' suffix, 183 names in all. Each name is found by a full scan of Panel1.Controls, so the
        ' cost grows with names times controls.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count, because a disabled control marks a tile
                        ' already placed. The anchor must also sit above socle1 by at least the
                        ' height of triangle1_1; for example, with socle1.Top at 400 and a height
                        ' of 50, only tiles whose Top is below 350 qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-character "triangle" prefix, so
                            ' "triangle12_4" gives "12_4" and couleur1 becomes "coul12_4d"; the 12
                            ' only caps the length. The trailing letter picks the anchor edge that
                            ' faces this tile.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for every placed candidate before the distance
                            ' test, so couleur is overwritten even by far-away tiles. Only the
                            ' value computed for the tile that passes the test below is acted on.
                            couleur_triangle()
                            ' Both offsets must be within ±10 pixels of the slot 30 pixels right
                            ' of the anchor. For example, an anchor at Left 100, Top 200 and a
                            ' drop at Left 137, Top 205 give 137-130=7 and 5, so the tile snaps.
                            If triangle23_1.Top - ctrl.Top <= 10 And triangle23_1.Top - ctrl.Top >= -10 And triangle23_1.Left - (ctrl.Left + 30) <= 10 And triangle23_1.Left - (ctrl.Left + 30) >= -10 Then
                                ' Codes 2 and 4 are accepted on this edge. The other edges accept
                                ' 3 or 4 and 1 or 4, so code 4 is accepted on every edge.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' The anchor's edge number is kept in chiffre2d for the first
                                    ' exercise row, paired with chiffre1g.
                                    chiffre2d = chiffred
                                    ' The tile is snapped to the exact slot. This is needed
                                    ' because the neighbour and overlap searches below compare
                                    ' positions with strict equality.
                                    triangle23_1.Top = ctrl.Top
                                    triangle23_1.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed: that is the flag
                                    ' every scan uses, so from now on this tile can serve as an
                                    ' anchor or an obstacle for later drops.
                                    triangle23_1.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A color mismatch returns the tile to triangle23_2's position
                                    ' and stops. The tile was not snapped yet, so it is still
                                    ' enabled and needs no reset here.
                                    triangle23_1.Top = triangle23_2.Top
                                    triangle23_1.Left = triangle23_2.Left

                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' After a left anchor has snapped the tile, look for a second placed tile exactly 30
        ' pixels to its right at the same Top. Exact equality works because the snap put the tile
        ' on the grid.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The "g" edge of that right-hand neighbour is the one facing this
                                ' tile's 8 edge.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, a tile snapped at Left 130, Top 200 matches a
                                ' neighbour at exactly Left 160, Top 200.
                                If triangle23_1.Left + 30 = ctrl2.Left And triangle23_1.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' A bad color on the second edge undoes the whole
                                        ' placement. The tile goes back to its twin's spot and is
                                        ' re-enabled, otherwise it would stay marked as placed
                                        ' away from the board.
                                        triangle23_1.Top = triangle23_2.Top
                                        triangle23_1.Left = triangle23_2.Left
                                        triangle23_1.Enabled = True

                                        Exit Sub

                                    End If
                                End If

                            End If
                        End If

                    Next
                Next
            Next
        End If
        ' The third search looks for a placed tile exactly 53 pixels below, at the same Left; for
        ' example, a tile snapped at Top 200 matches one at Top 253.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                ' The "h" edge of the tile below pairs with this tile's bottom
                                ' number chiffre1b (3).
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle23_1.Top + 53 = ctrl3.Top And triangle23_1.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh

                                        trh1 = 1
                                    Else

                                        ' A mismatch on the lower edge also cancels the placement
                                        ' and re-enables the tile, exactly as in the
                                        ' right-neighbour search.
                                        triangle23_1.Top = triangle23_2.Top
                                        triangle23_1.Left = triangle23_2.Left
                                        triangle23_1.Enabled = True

                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If
        ' Overlap check against odd-suffix tiles (_1, _3, _5). triangle23_1 itself carries such a
        ' name, so it is excluded by name. If the tile's current position equals that of another
        ' placed odd tile, the drop is undone. This check runs even when no anchor matched.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle23_1.Top = ctrl4.Top And triangle23_1.Left = ctrl4.Left And ctrl4.Name <> "triangle23_1" Then
                                triangle23_1.Enabled = True
                                triangle23_1.Top = triangle23_2.Top
                                triangle23_1.Left = triangle23_2.Left
                                triangle23_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' An anchor to the left was found, so build the exercise form. Row 1 always exists; rows 2
        ' and 3 exist only if their neighbour flags are set.
        If trg1 = 1 Then


            ' A new calculseul instance is created for each accepted drop, and it is shown before
            ' its fields are filled.
            Dim calculgaucheseul As New calculseul
            calculgaucheseul.Show()

            ' Timer2 is started and valide is set to "1" for every accepted drop, in all three
            ' anchor branches alike.
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation picks the exercise: 1 is addition, 2 subtraction, 3 multiplication and 4
            ' division. The sign label is set to match, and any other value leaves the row's
            ' numbers and sign as they are.
            If operation = 1 Then
                calculgaucheseul.chiffre1.Text = chiffre2d
                calculgaucheseul.chiffre2.Text = chiffre1g
                calculgaucheseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first; for example, chiffre2d 5 and chiffre1g
                ' 7 give "7 - 5". On a tie the Else branch runs and the display is the same either
                ' way.
                If chiffre2d > chiffre1g Then
                    calculgaucheseul.chiffre1.Text = chiffre2d
                    calculgaucheseul.chiffre2.Text = chiffre1g
                Else
                    calculgaucheseul.chiffre1.Text = chiffre1g
                    calculgaucheseul.chiffre2.Text = chiffre2d
                End If

                calculgaucheseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Int(2*Rnd()+1) yields 1 or 2, since Rnd
                ' is in [0,1); for example, Rnd 0.73 gives Int(2.46)=2, so the tile's own number
                ' is shown first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculgaucheseul.chiffre1.Text = chiffre2d
                    calculgaucheseul.chiffre2.Text = chiffre1g
                Else
                    calculgaucheseul.chiffre1.Text = chiffre1g
                    calculgaucheseul.chiffre2.Text = chiffre2d
                End If
                calculgaucheseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    calculgaucheseul.chiffre1.Text = chiffre2d
                    calculgaucheseul.chiffre2.Text = chiffre1g
                Else
                    calculgaucheseul.chiffre1.Text = chiffre1g
                    calculgaucheseul.chiffre2.Text = chiffre2d
                End If
                calculgaucheseul.signe1.Text = ":"
            End If
            ' Row 2 pairs the right neighbour's "g" number (chiffre3g) with this tile's 8 edge
            ' (chiffre1d), using the same per-operation ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculgaucheseul.chiffre3.Text = chiffre3g
                    calculgaucheseul.chiffre4.Text = chiffre1d
                    calculgaucheseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculgaucheseul.chiffre3.Text = chiffre3g
                        calculgaucheseul.chiffre4.Text = chiffre1d
                    Else
                        calculgaucheseul.chiffre3.Text = chiffre1d
                        calculgaucheseul.chiffre4.Text = chiffre3g
                    End If
                    calculgaucheseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculgaucheseul.chiffre3.Text = chiffre3g
                        calculgaucheseul.chiffre4.Text = chiffre1d
                    Else
                        calculgaucheseul.chiffre3.Text = chiffre1d
                        calculgaucheseul.chiffre4.Text = chiffre3g
                    End If
                    calculgaucheseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculgaucheseul.chiffre3.Text = chiffre3g
                        calculgaucheseul.chiffre4.Text = chiffre1d
                    Else
                        calculgaucheseul.chiffre3.Text = chiffre1d
                        calculgaucheseul.chiffre4.Text = chiffre3g
                    End If

                    calculgaucheseul.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the lower neighbour's "h" number (chiffre4h) with this tile's bottom
            ' number 3.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculgaucheseul.chiffre5.Text = chiffre4h
                    calculgaucheseul.chiffre6.Text = chiffre1b
                    calculgaucheseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calculgaucheseul.chiffre5.Text = chiffre4h
                        calculgaucheseul.chiffre6.Text = chiffre1b
                    Else
                        calculgaucheseul.chiffre5.Text = chiffre1b
                        calculgaucheseul.chiffre6.Text = chiffre4h
                    End If
                    calculgaucheseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculgaucheseul.chiffre5.Text = chiffre4h
                        calculgaucheseul.chiffre6.Text = chiffre1b
                    Else
                        calculgaucheseul.chiffre5.Text = chiffre1b
                        calculgaucheseul.chiffre6.Text = chiffre4h

                    End If
                    calculgaucheseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calculgaucheseul.chiffre5.Text = chiffre4h
                        calculgaucheseul.chiffre6.Text = chiffre1b
                    Else
                        calculgaucheseul.chiffre5.Text = chiffre1b
                        calculgaucheseul.chiffre6.Text = chiffre4h
                    End If

                    calculgaucheseul.signe3.Text = ":"
                End If
            End If

            ' A row with no neighbour is shown as "/" in both operands and in the result. Its
            ' result box is disabled so no answer can be typed there.
            If trd1 = 0 Then
                calculgaucheseul.chiffre3.Text = "/"
                calculgaucheseul.chiffre4.Text = "/"
                calculgaucheseul.resultat2.Text = "/"
                calculgaucheseul.resultat2.Enabled = False

            End If
            If trh1 = 0 Then
                calculgaucheseul.chiffre5.Text = "/"
                calculgaucheseul.chiffre6.Text = "/"
                calculgaucheseul.resultat3.Text = "/"
                calculgaucheseul.resultat3.Enabled = False
            End If
            ' With only row 1 present, no total is asked for, so the total box is blanked with "/"
            ' and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculgaucheseul.total.Text = "/"
                calculgaucheseul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand of each row present gets a "<nombrechiffre>
            ' x" label. Rows marked "/" keep their labels untouched.
            If chiffremultiple = 1 Then
                calculgaucheseul.m1.Text = nombrechiffre & " x"
                calculgaucheseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculgaucheseul.m3.Text = nombrechiffre & " x"
                    calculgaucheseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculgaucheseul.m5.Text = nombrechiffre & " x"
                    calculgaucheseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Reached only when no left anchor matched: now try an anchor on the tile's right, so a
        ' tile that fits both ways always attaches to the left one.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Here the slot is 30 pixels left of the anchor; for example, an
                                ' anchor at Left 100 expects a drop within ±10 of Left 70, and the
                                ' tile snaps to exactly 70.
                                If triangle23_1.Top - ctrl.Top <= 10 And triangle23_1.Top - ctrl.Top >= -10 And triangle23_1.Left - (ctrl.Left - 30) <= 10 And triangle23_1.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The anchor's "g" edge faces this tile's 8 edge, and codes 3
                                    ' or 4 are accepted.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle23_1.Top = ctrl.Top
                                        triangle23_1.Left = ctrl.Left - 30
                                        triangle23_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this branch and is not reset
                                        ' anywhere in this handler.
                                        gauche = 1

                                    Else
                                        triangle23_1.Top = triangle23_2.Top
                                        triangle23_1.Left = triangle23_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The second neighbour must sit exactly 30 pixels to the left; its "d" edge faces this
            ' tile's 7 edge (chiffre1g).
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle23_1.Left - 30 = ctrl2.Left And triangle23_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            ' A mismatch undoes the snap made at the anchor and
                                            ' re-enables the tile before returning it to the
                                            ' twin's spot.
                                            triangle23_1.Top = triangle23_2.Top
                                            triangle23_1.Left = triangle23_2.Left
                                            triangle23_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If
            ' The lower neighbour search is the same as in the left-anchor branch, exactly 53
            ' pixels down, and it writes the same shared chiffre4h field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle23_1.Top + 53 = ctrl3.Top And triangle23_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle23_1.Top = triangle23_2.Top
                                            triangle23_1.Left = triangle23_2.Left
                                            triangle23_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The same exact-overlap check against the other placed odd-suffix tiles runs here; it
            ' can still cancel a drop whose colors matched.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle23_1.Top = ctrl4.Top And triangle23_1.Left = ctrl4.Left And ctrl4.Name <> "triangle23_1" Then
                                    triangle23_1.Enabled = True
                                    triangle23_1.Top = triangle23_2.Top
                                    triangle23_1.Left = triangle23_2.Left
                                    triangle23_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The exercise form for a right anchor: row 1 pairs the anchor's "g" number with 8,
            ' and row 2 pairs the left neighbour's "d" number with 7.
            If trg2 = 1 Then

                Dim calculdroiteseul As New calculseul
                calculdroiteseul.Show()

                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calculdroiteseul.chiffre1.Text = chiffre2g
                    calculdroiteseul.chiffre2.Text = chiffre1d
                    calculdroiteseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For example, chiffre2g 9 and chiffre1d 8 give "9 - 8". Reversed values would
                    ' give "9 - 8" as well, with the tile's own number first.
                    If chiffre2g > chiffre1d Then
                        calculdroiteseul.chiffre1.Text = chiffre2g
                        calculdroiteseul.chiffre2.Text = chiffre1d
                    Else
                        calculdroiteseul.chiffre1.Text = chiffre1d
                        calculdroiteseul.chiffre2.Text = chiffre2g
                    End If
                    calculdroiteseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculdroiteseul.chiffre1.Text = chiffre2g
                        calculdroiteseul.chiffre2.Text = chiffre1d
                    Else
                        calculdroiteseul.chiffre1.Text = chiffre1d
                        calculdroiteseul.chiffre2.Text = chiffre2g
                    End If
                    calculdroiteseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculdroiteseul.chiffre1.Text = chiffre2g
                        calculdroiteseul.chiffre2.Text = chiffre1d
                    Else
                        calculdroiteseul.chiffre1.Text = chiffre1d
                        calculdroiteseul.chiffre2.Text = chiffre2g
                    End If
                    calculdroiteseul.signe1.Text = ":"
                End If
                ' Row 2 only appears when the left neighbour passed its color check; otherwise the
                ' "/" block below blanks it.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculdroiteseul.chiffre3.Text = chiffre3d
                        calculdroiteseul.chiffre4.Text = chiffre1g
                        calculdroiteseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculdroiteseul.chiffre3.Text = chiffre3d
                            calculdroiteseul.chiffre4.Text = chiffre1g
                        Else
                            calculdroiteseul.chiffre3.Text = chiffre1g
                            calculdroiteseul.chiffre4.Text = chiffre3d
                        End If
                        calculdroiteseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculdroiteseul.chiffre3.Text = chiffre3d
                            calculdroiteseul.chiffre4.Text = chiffre1g
                        Else
                            calculdroiteseul.chiffre3.Text = chiffre1g
                            calculdroiteseul.chiffre4.Text = chiffre3d
                        End If
                        calculdroiteseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculdroiteseul.chiffre3.Text = chiffre3d
                            calculdroiteseul.chiffre4.Text = chiffre1g
                        Else
                            calculdroiteseul.chiffre3.Text = chiffre1g
                            calculdroiteseul.chiffre4.Text = chiffre3d
                        End If

                        calculdroiteseul.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculdroiteseul.chiffre5.Text = chiffre4h
                        calculdroiteseul.chiffre6.Text = chiffre1b
                        calculdroiteseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculdroiteseul.chiffre5.Text = chiffre4h
                            calculdroiteseul.chiffre6.Text = chiffre1b
                        Else
                            calculdroiteseul.chiffre5.Text = chiffre1b
                            calculdroiteseul.chiffre6.Text = chiffre4h
                        End If
                        calculdroiteseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculdroiteseul.chiffre5.Text = chiffre4h
                            calculdroiteseul.chiffre6.Text = chiffre1b
                        Else
                            calculdroiteseul.chiffre5.Text = chiffre1b
                            calculdroiteseul.chiffre6.Text = chiffre4h

                        End If
                        calculdroiteseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculdroiteseul.chiffre5.Text = chiffre4h
                            calculdroiteseul.chiffre6.Text = chiffre1b
                        Else
                            calculdroiteseul.chiffre5.Text = chiffre1b
                            calculdroiteseul.chiffre6.Text = chiffre4h
                        End If

                        calculdroiteseul.signe3.Text = ":"
                    End If
                End If

                ' The blanking rules are the same as for the left-anchor form: missing rows become
                ' "/", and the total is disabled when both extra rows are missing.
                If trd2 = 0 Then
                    calculdroiteseul.chiffre3.Text = "/"
                    calculdroiteseul.chiffre4.Text = "/"
                    calculdroiteseul.resultat2.Text = "/"
                    calculdroiteseul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculdroiteseul.chiffre5.Text = "/"
                    calculdroiteseul.chiffre6.Text = "/"
                    calculdroiteseul.resultat3.Text = "/"
                    calculdroiteseul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculdroiteseul.total.Text = "/"
                    calculdroiteseul.total.Enabled = False

                End If
                If chiffremultiple = 1 Then
                    calculdroiteseul.m1.Text = nombrechiffre & " x"
                    calculdroiteseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculdroiteseul.m3.Text = nombrechiffre & " x"
                        calculdroiteseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculdroiteseul.m5.Text = nombrechiffre & " x"
                        calculdroiteseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If


        End If

        ' Last option, tried only when neither side anchor matched: an anchor directly below, with
        ' this tile sitting 53 pixels above it in the same column.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The expression checks the tile's Top against the anchor's Top
                                ' minus 53. For example, an anchor at Top 300, Left 100 accepts
                                ' drops with Top 237 to 257 and Left 90 to 110, and the tile then
                                ' snaps to Top 247, Left 100.
                                If triangle23_1.Top - ctrl.Top + 53 <= 10 And triangle23_1.Top - ctrl.Top + 53 >= -10 And triangle23_1.Left - ctrl.Left <= 10 And triangle23_1.Left - ctrl.Left >= -10 Then

                                    ' The anchor's "h" edge is tested here, with codes 1 or 4
                                    ' accepted, and its number is stored in chiffre2h.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle23_1.Top = ctrl.Top - 53
                                        triangle23_1.Left = ctrl.Left
                                        triangle23_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle23_1.Top = triangle23_2.Top
                                        triangle23_1.Left = triangle23_2.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the tile snapped above the anchor, look for a placed tile exactly 30 pixels to
            ' its left; that tile's "d" edge sets chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle23_1.Left - 30 = ctrl2.Left And triangle23_1.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle23_1.Top = triangle23_2.Top
                                            triangle23_1.Left = triangle23_2.Left
                                            triangle23_1.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' Also look exactly 30 pixels to the right; a match there sets chiffre3g and sets trd3
            ' as well, so both side searches share the one flag.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle23_1.Left + 30 = ctrl3.Left And triangle23_1.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            ' As in the other follow-up searches, a color mismatch
                                            ' undoes the snap, re-enables the tile and returns it
                                            ' to the twin's spot.
                                            triangle23_1.Top = triangle23_2.Top
                                            triangle23_1.Left = triangle23_2.Left
                                            triangle23_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check against other placed odd-suffix tiles is repeated for the position
            ' this branch snapped to.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle23_1.Top = ctrl4.Top And triangle23_1.Left = ctrl4.Left And ctrl4.Name <> "triangle23_1" Then
                                    triangle23_1.Enabled = True
                                    triangle23_1.Top = triangle23_2.Top
                                    triangle23_1.Left = triangle23_2.Left
                                    triangle23_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The exercise form for an anchor below: row 1 pairs the anchor's "h" number chiffre2h
            ' with this tile's bottom number 3.
            If trg3 = 1 Then
                Dim calculbasseseul As New calculseul
                calculbasseseul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calculbasseseul.chiffre1.Text = chiffre2h
                    calculbasseseul.chiffre2.Text = chiffre1b
                    calculbasseseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calculbasseseul.chiffre1.Text = chiffre2h
                        calculbasseseul.chiffre2.Text = chiffre1b
                    Else
                        calculbasseseul.chiffre1.Text = chiffre1b
                        calculbasseseul.chiffre2.Text = chiffre2h
                    End If
                    calculbasseseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculbasseseul.chiffre1.Text = chiffre2h
                        calculbasseseul.chiffre2.Text = chiffre1b
                    Else
                        calculbasseseul.chiffre1.Text = chiffre1b
                        calculbasseseul.chiffre2.Text = chiffre2h
                    End If
                    calculbasseseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calculbasseseul.chiffre1.Text = chiffre2h
                        calculbasseseul.chiffre2.Text = chiffre1b
                    Else
                        calculbasseseul.chiffre1.Text = chiffre1b
                        calculbasseseul.chiffre2.Text = chiffre2h
                    End If
                    calculbasseseul.signe1.Text = ":"
                End If
                ' Row 2 here pairs chiffre3d with this tile's 7 edge (chiffre1g), using the same
                ' operation rules.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculbasseseul.chiffre3.Text = chiffre3d
                        calculbasseseul.chiffre4.Text = chiffre1g
                        calculbasseseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculbasseseul.chiffre3.Text = chiffre3d
                            calculbasseseul.chiffre4.Text = chiffre1g
                        Else
                            calculbasseseul.chiffre3.Text = chiffre1g
                            calculbasseseul.chiffre4.Text = chiffre3d
                        End If
                        calculbasseseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculbasseseul.chiffre3.Text = chiffre3d
                            calculbasseseul.chiffre4.Text = chiffre1g
                        Else
                            calculbasseseul.chiffre3.Text = chiffre1g
                            calculbasseseul.chiffre4.Text = chiffre3d
                        End If
                        calculbasseseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculbasseseul.chiffre3.Text = chiffre3d
                            calculbasseseul.chiffre4.Text = chiffre1g
                        Else
                            calculbasseseul.chiffre3.Text = chiffre1g
                            calculbasseseul.chiffre4.Text = chiffre3d
                        End If

                        calculbasseseul.signe2.Text = ":"
                    End If
                End If


                ' Row 3 is filled only when trh3 is 1.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculbasseseul.chiffre5.Text = chiffre4h
                        calculbasseseul.chiffre6.Text = chiffre1b
                        calculbasseseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculbasseseul.chiffre5.Text = chiffre4h
                            calculbasseseul.chiffre6.Text = chiffre1b
                        Else
                            calculbasseseul.chiffre5.Text = chiffre1b
                            calculbasseseul.chiffre6.Text = chiffre4h
                        End If
                        calculbasseseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculbasseseul.chiffre5.Text = chiffre4h
                            calculbasseseul.chiffre6.Text = chiffre1b
                        Else
                            calculbasseseul.chiffre5.Text = chiffre1b
                            calculbasseseul.chiffre6.Text = chiffre4h

                        End If
                        calculbasseseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calculbasseseul.chiffre5.Text = chiffre4h
                            calculbasseseul.chiffre6.Text = chiffre1b
                        Else
                            calculbasseseul.chiffre5.Text = chiffre1b
                            calculbasseseul.chiffre6.Text = chiffre4h
                        End If

                        calculbasseseul.signe3.Text = ":"
                    End If
                End If

                ' Rows without a flagged neighbour are blanked with "/" and their result boxes
                ' disabled, as in the other two forms.
                If trd3 = 0 Then
                    calculbasseseul.chiffre3.Text = "/"
                    calculbasseseul.chiffre4.Text = "/"
                    calculbasseseul.resultat2.Text = "/"
                    calculbasseseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculbasseseul.chiffre5.Text = "/"
                    calculbasseseul.chiffre6.Text = "/"
                    calculbasseseul.resultat3.Text = "/"
                    calculbasseseul.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculbasseseul.total.Text = "/"
                    calculbasseseul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculbasseseul.m1.Text = nombrechiffre & " x"
                    calculbasseseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculbasseseul.m3.Text = nombrechiffre & " x"
                        calculbasseseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculbasseseul.m5.Text = nombrechiffre & " x"
                        calculbasseseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Any accepted anchor counts as one more placed tile, and the running count is copied into
        ' the compteur label. Rejected drops leave here through Exit Sub, before this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No anchor was in range at all, so the tile goes back to triangle23_2's position. It was
        ' never snapped or disabled, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle23_1.Top = triangle23_2.Top
            triangle23_1.Left = triangle23_2.Left
        End If

    End Sub
End Class
