' Handles the mouse release on one triangle tile in a tile-matching arithmetic game. A right click
' swaps the tile for its companion control, triangle35_2. A left release tries to snap the tile
' next to an already placed tile, in one of three ways tried in turn: to its right, to its left,
' or above it. Each neighbouring edge must pass a colour test, and any tile already sitting on the
' same spot cancels the move. After a successful placement, a new calculseul form is filled with
' the number pairs found on the matching edges, one row per edge, and the placement counter goes
' up; any rejection puts the tile back at triangle35_2's position.
Imports System.Drawing.Printing
Imports System.Media

Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse-up of the ActiveX picture control triangle35_1. Placement reads and
    ''' writes many form-level fields (the tr flags, the chiffre values, couleur, couleur1,
    ''' chiffre), so the order of the steps below matters.
    ''' </summary>
    Private Sub triangle35_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle35_1.MouseUpEvent

        ' Button value 2 is the right button, which swaps the tile for its companion control
        ' triangle35_2. The placement checks below do not run after the swap.
        If e.button = 2 Then
            triangle35_1.Visible = False
            triangle35_2.Visible = True
            ' BringToFront keeps the companion drawn above any tile it overlaps inside the panel.
            triangle35_2.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears the drag flag; any other button value falls through to the
        ' placement logic with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine flags record which edges matched on this release, so they are reset first.
        ' The g flags mark the anchor tile for each of the three placement modes (1 right of a
        ' tile, 2 left of one, 3 above one). The d flags mark a second side neighbour and the h
        ' flags a tile below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this tile's own edge numbers. Each calculseul row pairs one of them with the
        ' number read from the neighbouring edge it touches: 1g with a tile on its left side, 1d
        ' with a tile on its right side, and 1b with a vertical neighbour.
        chiffre1g = 4
        chiffre1d = 3
        chiffre1b = 9

        ' The candidate anchors are tiles named triangleN_M, with N from 1 to 61 and M in 2, 4 or
        ' 6; the overlap checks further down use the odd suffixes instead.
        For a = 1 To 61

            For b = 2 To 6 Step 2

                triangle = "triangle" + CStr(a) + "_" + CStr(b)

                ' Each name is found by a linear walk over Panel1.Controls, so one pass of this
                ' triple loop costs 61 × 3 × the number of controls in the panel.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A disabled tile is treated as already placed. Only tiles whose top lies
                        ' above socle1.Top minus one tile height can act as an anchor; the
                        ' neighbour scans below have no such limit.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                            ' Mid$ from position 9 drops the 8-letter "triangle" prefix. For
                            ' example, "triangle12_4" gives "coul12_4d", with the trailing letter
                            ' naming the edge being tested.
                            couleur1 = "coul" + Mid$(triangle, 9, 12) + "d"

                            ' The test below reads couleur straight after this call, so couleur1
                            ' must be assigned before it.
                            couleur_triangle()

                            ' Accepts a drop within 10 px of the spot exactly 30 px right of the
                            ' anchor. For example, an anchor at Left 100 and Top 200 with the tile
                            ' dropped at Left 137 and Top 205 gives offsets 7 and 5, so the tile
                            ' snaps to Left 130, Top 200.
                            If triangle35_1.Top - ctrl.Top <= 10 And triangle35_1.Top - ctrl.Top >= -10 And triangle35_1.Left - (ctrl.Left + 30) <= 10 And triangle35_1.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only colour values 1 or 4 on the anchor's edge allow this join;
                                ' any other value sends the tile straight back to triangle35_2's
                                ' spot and ends the handler.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" + Mid$(triangle, 9, 12) + "d"
                                    ' chiffrage is called after chiffre is set, and chiffred is
                                    ' read right after it returns; that value becomes the left
                                    ' operand of the first row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping makes the later neighbour tests able to use exact
                                    ' pixel equality instead of a tolerance.
                                    triangle35_1.Top = ctrl.Top
                                    triangle35_1.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed for the Enabled = False
                                    ' scans. The loop does not stop at the first match, so a later
                                    ' anchor within range would overwrite the position and
                                    ' chiffre2d.
                                    triangle35_1.Enabled = False
                                    trg1 = 1

                                Else

                                    ' A rejected join restores the position from the companion
                                    ' control and leaves before any counting or form display.
                                    triangle35_1.Top = triangle35_2.Top
                                    triangle35_1.Left = triangle35_2.Left
                                    Exit Sub
                                End If

                            End If

                        End If

                    End If

                Next

            Next

        Next

        ' With the tile snapped right of its anchor, this looks for a placed tile exactly 30 px
        ' further right on the same row. That tile's "g" edge is tested.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" + Mid$(triangle2, 9, 12) + "g"

                                couleur_triangle()

                                ' Exact equality is enough here because the tile's position was
                                ' just snapped to the anchor's grid.
                                If triangle35_1.Left + 30 = ctrl2.Left And triangle35_1.Top = ctrl2.Top Then

                                    ' The far neighbour's edge must have colour 3 or 4. The number
                                    ' read from it pairs with chiffre1d in the second row.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid$(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else

                                        ' The tile is re-enabled on rejection because the snap
                                        ' above disabled it; without this it would stay marked as
                                        ' placed at its old spot.
                                        triangle35_1.Top = triangle35_2.Top
                                        triangle35_1.Left = triangle35_2.Left
                                        triangle35_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If

        ' Looks for a placed tile directly below: same Left and a Top exactly 53 px lower. Its "h"
        ' edge needs colour 2 or 4, and its number pairs with chiffre1b.
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 2 To 6 Step 2

                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" + Mid$(triangle3, 9, 12) + "h"

                                couleur_triangle()

                                If triangle35_1.Top + 53 = ctrl3.Top And triangle35_1.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid$(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle35_1.Top = triangle35_2.Top
                                        triangle35_1.Left = triangle35_2.Left
                                        triangle35_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If

                    Next

                Next

            Next

        End If

        ' Checks whether an odd-suffix tile (M in 1, 3 or 5) already occupies exactly this
        ' position. This runs whether or not an anchor was found, and before any form is created,
        ' so an overlap cancels the whole move.
        For h = 1 To 61

            For i = 1 To 5 Step 2

                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' triangle35_1 itself has an odd suffix, so it is excluded by name;
                            ' otherwise it would always collide with itself. Enabled is set twice
                            ' here; a single assignment has the same effect.
                            If triangle35_1.Top = ctrl4.Top And triangle35_1.Left = ctrl4.Left And ctrl4.Name <> "triangle35_1" Then
                                triangle35_1.Enabled = True
                                triangle35_1.Top = triangle35_2.Top
                                triangle35_1.Left = triangle35_2.Left
                                triangle35_1.Enabled = True
                                Exit Sub
                            End If

                        End If

                    End If

                Next

            Next

        Next

        ' Reaching this point means the tile was snapped with no colour rejection and no overlap.
        ' A fresh calculseul form is opened for each successful drop.
        If trg1 = 1 Then

            Dim calcul5 As New calculseul

            calcul5.Show()
            ' Timer2 is started and valide is set to "1" every time a calculation form opens.
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation selects the sign: 1 add, 2 subtract, 3 multiply, 4 divide. The first row
            ' is always filled because trg1 is 1 here.
            If operation = 1 Then
                calcul5.chiffre1.Text = chiffre2d
                calcul5.chiffre2.Text = chiffre1g
                calcul5.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, so 3 and 7 are shown as 7 - 3.
                If chiffre2d > chiffre1g Then
                    calcul5.chiffre1.Text = chiffre2d
                    calcul5.chiffre2.Text = chiffre1g
                Else
                    calcul5.chiffre1.Text = chiffre1g
                    calcul5.chiffre2.Text = chiffre2d
                End If
                calcul5.signe1.Text = "-"
            ElseIf operation = 3 Then

                Call Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2, each equally likely. The result picks which operand comes first in the
                ' product.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul5.chiffre1.Text = chiffre2d
                    calcul5.chiffre2.Text = chiffre1g
                Else
                    calcul5.chiffre1.Text = chiffre1g
                    calcul5.chiffre2.Text = chiffre2d
                End If
                calcul5.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first, so 8 and 2 are shown as 8 : 2.
                If chiffre2d > chiffre1g Then
                    calcul5.chiffre1.Text = chiffre2d
                    calcul5.chiffre2.Text = chiffre1g
                Else
                    calcul5.chiffre1.Text = chiffre1g
                    calcul5.chiffre2.Text = chiffre2d
                End If
                calcul5.signe1.Text = ":"
            End If

            ' The second row is filled only when the far side neighbour matched; it pairs
            ' chiffre3g with the tile's own chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul5.chiffre3.Text = chiffre3g
                    calcul5.chiffre4.Text = chiffre1d
                    calcul5.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul5.chiffre3.Text = chiffre3g
                        calcul5.chiffre4.Text = chiffre1d
                    Else
                        calcul5.chiffre3.Text = chiffre1d
                        calcul5.chiffre4.Text = chiffre3g
                    End If
                    calcul5.signe2.Text = "-"
                ElseIf operation = 3 Then


                    Call Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul5.chiffre3.Text = chiffre3g
                        calcul5.chiffre4.Text = chiffre1d
                    Else
                        calcul5.chiffre3.Text = chiffre1d
                        calcul5.chiffre4.Text = chiffre3g
                    End If
                    calcul5.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul5.chiffre3.Text = chiffre3g
                        calcul5.chiffre4.Text = chiffre1d
                    Else
                        calcul5.chiffre3.Text = chiffre1d
                        calcul5.chiffre4.Text = chiffre3g
                    End If
                    calcul5.signe2.Text = ":"
                End If
            End If

            ' The third row is filled only when a tile below matched; it pairs chiffre4h with
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul5.chiffre5.Text = chiffre4h
                    calcul5.chiffre6.Text = chiffre1b
                    calcul5.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul5.chiffre5.Text = chiffre4h
                        calcul5.chiffre6.Text = chiffre1b
                    Else
                        calcul5.chiffre5.Text = chiffre1b
                        calcul5.chiffre6.Text = chiffre4h
                    End If
                    calcul5.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Call Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul5.chiffre5.Text = chiffre4h
                        calcul5.chiffre6.Text = chiffre1b
                    Else
                        calcul5.chiffre5.Text = chiffre1b
                        calcul5.chiffre6.Text = chiffre4h
                    End If
                    calcul5.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul5.chiffre5.Text = chiffre4h
                        calcul5.chiffre6.Text = chiffre1b
                    Else
                        calcul5.chiffre5.Text = chiffre1b
                        calcul5.chiffre6.Text = chiffre4h
                    End If
                    calcul5.signe3.Text = ":"
                End If
            End If


            ' Rows with no matching neighbour show "/" in every operand and result box, and the
            ' result box is disabled so nothing can be typed into it.
            If trd1 = 0 Then
                calcul5.chiffre3.Text = "/"
                calcul5.chiffre4.Text = "/"
                calcul5.resultat2.Text = "/"
                calcul5.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul5.chiffre5.Text = "/"
                calcul5.chiffre6.Text = "/"
                calcul5.resultat3.Text = "/"
                calcul5.resultat3.Enabled = False
            End If


            ' The total box is disabled only when the first row is the sole row in use.
            If trd1 = 0 And trh1 = 0 Then
                calcul5.total.Text = "/"
                calcul5.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each used row's operands get a "nombrechiffre x" prefix
            ' label; labels of unused rows stay untouched.
            If chiffremultiple = 1 Then
                calcul5.m1.Text = CStr(nombrechiffre) + " x"
                calcul5.m2.Text = CStr(nombrechiffre) + " x"
                If trd1 = 1 Then
                    calcul5.m3.Text = CStr(nombrechiffre) + " x"
                    calcul5.m4.Text = CStr(nombrechiffre) + " x"
                End If
                If trh1 = 1 Then
                    calcul5.m5.Text = CStr(nombrechiffre) + " x"
                    calcul5.m6.Text = CStr(nombrechiffre) + " x"
                End If
            End If
        End If


        ' The second mode runs only when no right-side anchor was found. It mirrors the first
        ' mode: the tile is placed left of an anchor, whose "g" edge must have colour 3 or 4.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" + Mid$(triangle, 9, 12) + "g"

                                couleur_triangle()

                                ' Here the target spot is 30 px left of the anchor. An anchor at
                                ' Left 100 and a drop at Left 64 gives 64 - 70 = -6, which is
                                ' within range, so the tile snaps to Left 70.
                                If triangle35_1.Top - ctrl.Top <= 10 And triangle35_1.Top - ctrl.Top >= -10 And triangle35_1.Left - (ctrl.Left - 30) <= 10 And triangle35_1.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid$(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle35_1.Top = ctrl.Top
                                        triangle35_1.Left = ctrl.Left - 30
                                        triangle35_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this mode and never reset in this
                                        ' handler; it is kept for whatever code reads it later.
                                        gauche = 1
                                    Else

                                        triangle35_1.Top = triangle35_2.Top
                                        triangle35_1.Left = triangle35_2.Left
                                        Exit Sub
                                    End If

                                End If


                            End If

                        End If

                    Next

                Next

            Next

            ' Looks for a placed tile a further 30 px to the left. Its "d" edge must have colour 1
            ' or 4, and its number pairs with chiffre1g in row two.
            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid$(triangle2, 9, 12) + "d"

                                    couleur_triangle()

                                    If triangle35_1.Left - 30 = ctrl2.Left And triangle35_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid$(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle35_1.Top = triangle35_2.Top
                                            triangle35_1.Left = triangle35_2.Left
                                            triangle35_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If


                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' Same below-neighbour check as in the first mode, recorded in trh2.
            If trg2 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid$(triangle3, 9, 12) + "h"

                                    couleur_triangle()

                                    If triangle35_1.Top + 53 = ctrl3.Top And triangle35_1.Left = ctrl3.Left Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid$(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle35_1.Top = triangle35_2.Top
                                            triangle35_1.Left = triangle35_2.Left
                                            triangle35_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If


                        Next

                    Next

                Next

            End If

            ' Same overlap check as in the first mode, repeated so that a left-side placement
            ' cannot land on an occupied spot.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle35_1.Top = ctrl4.Top And triangle35_1.Left = ctrl4.Left And ctrl4.Name <> "triangle35_1" Then
                                    triangle35_1.Enabled = True
                                    triangle35_1.Top = triangle35_2.Top
                                    triangle35_1.Left = triangle35_2.Left
                                    triangle35_1.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Row pairing for this mode: the anchor's chiffre2g goes with chiffre1d, the far
            ' neighbour's chiffre3d with chiffre1g, and chiffre4h with chiffre1b.
            If trg2 = 1 Then

                Dim calcul7 As New calculseul

                calcul7.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                ' The sign and operand order rules match the first mode: the larger value first
                ' for subtraction and division, and a coin flip for multiplication.
                If operation = 1 Then
                    calcul7.chiffre1.Text = chiffre2g
                    calcul7.chiffre2.Text = chiffre1d
                    calcul7.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2g > chiffre1d Then
                        calcul7.chiffre1.Text = chiffre2g
                        calcul7.chiffre2.Text = chiffre1d
                    Else
                        calcul7.chiffre1.Text = chiffre1d
                        calcul7.chiffre2.Text = chiffre2g
                    End If
                    calcul7.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Call Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul7.chiffre1.Text = chiffre2g
                        calcul7.chiffre2.Text = chiffre1d
                    Else
                        calcul7.chiffre1.Text = chiffre1d
                        calcul7.chiffre2.Text = chiffre2g
                    End If
                    calcul7.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calcul7.chiffre1.Text = chiffre2g
                        calcul7.chiffre2.Text = chiffre1d
                    Else
                        calcul7.chiffre1.Text = chiffre1d
                        calcul7.chiffre2.Text = chiffre2g
                    End If
                    calcul7.signe1.Text = ":"

                End If


                ' Row two appears only if the far left neighbour matched.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul7.chiffre3.Text = chiffre3d
                        calcul7.chiffre4.Text = chiffre1g
                        calcul7.signe2.Text = "+"
                    ElseIf operation = 2 Then


                        If chiffre3d > chiffre1g Then
                            calcul7.chiffre3.Text = chiffre3d
                            calcul7.chiffre4.Text = chiffre1g
                        Else

                            calcul7.chiffre3.Text = chiffre1g
                            calcul7.chiffre4.Text = chiffre3d
                        End If
                        calcul7.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Call Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul7.chiffre3.Text = chiffre3d
                            calcul7.chiffre4.Text = chiffre1g
                        Else
                            calcul7.chiffre3.Text = chiffre1g
                            calcul7.chiffre4.Text = chiffre3d
                        End If
                        calcul7.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul7.chiffre3.Text = chiffre3d
                            calcul7.chiffre4.Text = chiffre1g
                        Else
                            calcul7.chiffre3.Text = chiffre1g
                            calcul7.chiffre4.Text = chiffre3d
                        End If
                        calcul7.signe2.Text = ":"

                    End If
                End If

                ' Row three appears only if the tile below matched.
                If trh2 = 1 Then

                    If operation = 1 Then
                        calcul7.chiffre5.Text = chiffre4h
                        calcul7.chiffre6.Text = chiffre1b
                        calcul7.signe3.Text = "+"
                    ElseIf operation = 2 Then


                        If chiffre4h > chiffre1b Then
                            calcul7.chiffre5.Text = chiffre4h
                            calcul7.chiffre6.Text = chiffre1b
                        Else

                            calcul7.chiffre5.Text = chiffre1b
                            calcul7.chiffre6.Text = chiffre4h
                        End If
                        calcul7.signe3.Text = "-"

                    ElseIf operation = 3 Then

                        Call Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul7.chiffre5.Text = chiffre4h
                            calcul7.chiffre6.Text = chiffre1b
                        Else
                            calcul7.chiffre5.Text = chiffre1b
                            calcul7.chiffre6.Text = chiffre4h
                        End If
                        calcul7.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calcul7.chiffre5.Text = chiffre4h
                            calcul7.chiffre6.Text = chiffre1b
                        Else

                            calcul7.chiffre5.Text = chiffre1b
                            calcul7.chiffre6.Text = chiffre4h
                        End If
                        calcul7.signe3.Text = ":"

                    End If
                End If


                ' Placeholders and disabled boxes follow the same rules as the first mode's form.
                If trd2 = 0 Then
                    calcul7.chiffre3.Text = "/"
                    calcul7.chiffre4.Text = "/"
                    calcul7.resultat2.Text = "/"
                    calcul7.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul7.chiffre5.Text = "/"
                    calcul7.chiffre6.Text = "/"
                    calcul7.resultat3.Text = "/"
                    calcul7.resultat3.Enabled = False
                End If


                If trd2 = 0 And trh2 = 0 Then
                    calcul7.total.Text = "/"
                    calcul7.total.Enabled = False
                End If

                ' The multiple labels are set only for the rows that are in use.
                If chiffremultiple = 1 Then
                    calcul7.m1.Text = CStr(nombrechiffre) + " x"
                    calcul7.m2.Text = CStr(nombrechiffre) + " x"
                    If trd2 = 1 Then
                        calcul7.m3.Text = CStr(nombrechiffre) + " x"
                        calcul7.m4.Text = CStr(nombrechiffre) + " x"
                    End If

                    If trh2 = 1 Then
                        calcul7.m5.Text = CStr(nombrechiffre) + " x"
                        calcul7.m6.Text = CStr(nombrechiffre) + " x"
                    End If
                End If
            End If
        End If


        ' The third mode runs only when neither side placement worked. It places the tile directly
        ' above an anchor, whose "h" edge must have colour 2 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 2 To 6 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" + Mid$(triangle, 9, 12) + "h"

                                couleur_triangle()

                                ' The offset Top - anchor.Top + 53 is near zero when the tile sits
                                ' about 53 px above the anchor with its Left within 10 px. For
                                ' example, an anchor at Top 200 and a drop at Top 150 gives 3, so
                                ' the tile snaps to Top 147 at the anchor's Left.
                                If triangle35_1.Top - ctrl.Top + 53 <= 10 And triangle35_1.Top - ctrl.Top + 53 >= -10 And triangle35_1.Left - ctrl.Left <= 10 And triangle35_1.Left - ctrl.Left >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid$(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle35_1.Top = ctrl.Top - 53
                                        triangle35_1.Left = ctrl.Left
                                        triangle35_1.Enabled = False
                                        trg3 = 1
                                    Else

                                        triangle35_1.Top = triangle35_2.Top
                                        triangle35_1.Left = triangle35_2.Left
                                        Exit Sub
                                    End If


                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Checks for a placed tile 30 px to the left whose "d" edge has colour 1 or 4, and
            ' stores its number in chiffre3d.
            If trg3 = 1 Then

                For c = 1 To 61

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" + Mid$(triangle2, 9, 12) + "d"

                                    couleur_triangle()

                                    If triangle35_1.Left - 30 = ctrl2.Left And triangle35_1.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid$(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle35_1.Top = triangle35_2.Top
                                            triangle35_1.Left = triangle35_2.Left
                                            triangle35_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If


                                End If

                            End If

                        Next

                    Next

                Next

            End If

            ' Checks for a placed tile 30 px to the right whose "g" edge has colour 3 or 4. A
            ' match here also raises trd3, but it stores its number in chiffre3g.
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid$(triangle3, 9, 12) + "g"

                                    couleur_triangle()

                                    If triangle35_1.Left + 30 = ctrl3.Left And triangle35_1.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid$(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle35_1.Top = triangle35_2.Top
                                            triangle35_1.Left = triangle35_2.Left
                                            triangle35_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If


                        Next

                    Next

                Next

            End If

            ' Overlap check for the vertical placement, with the same odd-suffix scan and
            ' self-exclusion as before.
            For h = 1 To 61

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle35_1.Top = ctrl4.Top And triangle35_1.Left = ctrl4.Left And ctrl4.Name <> "triangle35_1" Then
                                    triangle35_1.Enabled = True
                                    triangle35_1.Top = triangle35_2.Top
                                    triangle35_1.Left = triangle35_2.Left
                                    triangle35_1.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If

                    Next

                Next

            Next

            ' Row one pairs the anchor's chiffre2h with chiffre1b. Row two uses chiffre3d with
            ' chiffre1g whenever trd3 is 1.
            If trg3 = 1 Then

                Dim calcul9 As New calculseul

                calcul9.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                ' Sign and ordering follow the same four operation codes as the other two forms.
                If operation = 1 Then
                    calcul9.chiffre1.Text = chiffre2h
                    calcul9.chiffre2.Text = chiffre1b
                    calcul9.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then
                        calcul9.chiffre1.Text = chiffre2h
                        calcul9.chiffre2.Text = chiffre1b
                    Else
                        calcul9.chiffre1.Text = chiffre1b
                        calcul9.chiffre2.Text = chiffre2h
                    End If
                    calcul9.signe1.Text = "-"

                ElseIf operation = 3 Then

                    Call Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul9.chiffre1.Text = chiffre2h
                        calcul9.chiffre2.Text = chiffre1b
                    Else
                        calcul9.chiffre1.Text = chiffre1b
                        calcul9.chiffre2.Text = chiffre2h
                    End If
                    calcul9.signe1.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        calcul9.chiffre1.Text = chiffre2h
                        calcul9.chiffre2.Text = chiffre1b
                    Else
                        calcul9.chiffre1.Text = chiffre1b
                        calcul9.chiffre2.Text = chiffre2h
                    End If
                    calcul9.signe1.Text = ":"

                End If

                ' Row two of the vertical placement is filled from chiffre3d and chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul9.chiffre3.Text = chiffre3d
                        calcul9.chiffre4.Text = chiffre1g
                        calcul9.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calcul9.chiffre3.Text = chiffre3d
                            calcul9.chiffre4.Text = chiffre1g
                        Else

                            calcul9.chiffre3.Text = chiffre1g
                            calcul9.chiffre4.Text = chiffre3d
                        End If
                        calcul9.signe2.Text = "-"

                    ElseIf operation = 3 Then

                        Call Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul9.chiffre3.Text = chiffre3d
                            calcul9.chiffre4.Text = chiffre1g
                        Else
                            calcul9.chiffre3.Text = chiffre1g
                            calcul9.chiffre4.Text = chiffre3d
                        End If
                        calcul9.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul9.chiffre3.Text = chiffre3d
                            calcul9.chiffre4.Text = chiffre1g
                        Else
                            calcul9.chiffre3.Text = chiffre1g
                            calcul9.chiffre4.Text = chiffre3d
                        End If
                        calcul9.signe2.Text = ":"

                    End If
                End If


                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul9.chiffre5.Text = chiffre4h
                        calcul9.chiffre6.Text = chiffre1b
                        calcul9.signe3.Text = "+"
                    ElseIf operation = 2 Then


                        If chiffre4h > chiffre1b Then
                            calcul9.chiffre5.Text = chiffre4h
                            calcul9.chiffre6.Text = chiffre1b
                        Else

                            calcul9.chiffre5.Text = chiffre1b
                            calcul9.chiffre6.Text = chiffre4h
                        End If
                        calcul9.signe3.Text = "-"

                    ElseIf operation = 3 Then


                        Call Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul9.chiffre5.Text = chiffre4h
                            calcul9.chiffre6.Text = chiffre1b
                        Else
                            calcul9.chiffre5.Text = chiffre1b
                            calcul9.chiffre6.Text = chiffre4h
                        End If
                        calcul9.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calcul9.chiffre5.Text = chiffre4h
                            calcul9.chiffre6.Text = chiffre1b
                        Else

                            calcul9.chiffre5.Text = chiffre1b
                            calcul9.chiffre6.Text = chiffre4h
                        End If
                        calcul9.signe3.Text = ":"

                    End If
                End If


                ' Unused rows again show "/" and have their result boxes disabled, and the total
                ' follows when rows two and three are both unused.
                If trd3 = 0 Then
                    calcul9.chiffre3.Text = "/"
                    calcul9.chiffre4.Text = "/"
                    calcul9.resultat2.Text = "/"
                    calcul9.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul9.chiffre5.Text = "/"
                    calcul9.chiffre6.Text = "/"
                    calcul9.resultat3.Text = "/"
                    calcul9.resultat3.Enabled = False
                End If


                If trd3 = 0 And trh3 = 0 Then
                    calcul9.total.Text = "/"
                    calcul9.total.Enabled = False
                End If

                ' The multiple labels are set for row one and for each further row whose flag is
                ' set.
                If chiffremultiple = 1 Then
                    calcul9.m1.Text = CStr(nombrechiffre) + " x"
                    calcul9.m2.Text = CStr(nombrechiffre) + " x"
                    If trd3 = 1 Then
                        calcul9.m3.Text = CStr(nombrechiffre) + " x"
                        calcul9.m4.Text = CStr(nombrechiffre) + " x"
                    End If
                    If trh3 = 1 Then
                        calcul9.m5.Text = CStr(nombrechiffre) + " x"
                        calcul9.m6.Text = CStr(nombrechiffre) + " x"
                    End If
                End If
            End If
        End If

        ' Exactly one mode can succeed per release, so the counter rises by one per successful
        ' placement. compteur is given the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1

            compteur.Text = compteurtriangle
        End If

        ' When no anchor was found in any mode, the tile returns to the companion's position. The
        ' Exit Sub paths above have already done the same on rejection.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle35_1.Top = triangle35_2.Top
            triangle35_1.Left = triangle35_2.Left
        End If

    End Sub

End Class
