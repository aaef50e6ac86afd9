' Handles releasing the mouse over the tile triangle31_3 on Panel1. A right click swaps the tile
' for triangle31_4. Otherwise the handler tries three drop targets in turn: 30 pixels to the right
' of an already placed tile, 30 pixels to its left, and 53 pixels above it. For each candidate it
' builds a "coul…" name, calls couleur_triangle and checks couleur, then reads the tile's number
' back from chiffred, chiffreg or chiffreh after calling chiffrage. Any mismatched edge sends the
' tile back to triangle31_2's position and ends the handler. A successful drop opens a calculseul
' form whose rows pair this tile's fixed numbers with the neighbours' numbers, using the operator
' selected by the shared operation value, and it adds one to the placement counter.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Runs on every button release over the tile. It keeps no state between calls except through
    ''' the shared fields it writes: the chiffre, couleur and trg/trd/trh values, gauche, mul and
    ''' compteurtriangle. Each release therefore re-evaluates the drop against the current layout of
    ''' Panel1.
    ''' </summary>
    Private Sub triangle31_3_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle31_3.MouseUpEvent

        ' Button 2 is the right mouse button, and it swaps this tile for triangle31_4 on screen.
        ' The placement code below does not run for triangle31_3 afterwards.
        If e.button = 2 Then
            Me.triangle31_3.Visible = False
            Me.triangle31_4.Visible = True
            ' BringToFront puts the replacement tile above its sibling controls, so it is not
            ' hidden behind a tile that overlaps the same spot.
            Me.triangle31_4.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown. Any button other than 1 or 2 still goes through
        ' placement, with _mouseDown left unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags are reset on each release. trg1, trg2 and trg3 mark which of the three
        ' drop targets matched. trd and trh mark which extra neighbour edges also matched.
        ' Everything below tests them only for 0 or 1.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers on this tile's three sides, and each form row pairs one of
        ' them with a neighbour's number. For example, with operation 1 and a left-hand anchor
        ' whose number is 5, the first row reads 5 + 8.
        chiffre1g = 8
        chiffre1d = 2
        chiffre1b = 2

        ' This is the anchor scan for a drop to the right of a placed tile. Only names with index
        ' 1 to 61 and an even suffix (2, 4 or 6) are tried, which makes 183 names. Each name costs
        ' a full pass over Panel1.Controls.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False is the marker of a placed tile: this handler disables
                        ' triangle31_3 when it snaps and re-enables it when it reverts. Tiles
                        ' whose Top is not above socle1.Top minus one tile height are never taken
                        ' as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - Me.triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' triangle5_2 gives coul5_2d. The code then reads couleur after
                            ' couleur_triangle as the code of that tile's d edge.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' The drop must fall within ±10 pixels of a point 30 pixels right of
                            ' the anchor at the same Top. For example, an anchor at Left 100 and
                            ' Top 200 accepts a drop with Left 120 to 140 and Top 190 to 210.
                            If Me.triangle31_3.Top - ctrl.Top <= 10 And Me.triangle31_3.Top - ctrl.Top >= -10 And Me.triangle31_3.Left - (ctrl.Left + 30) <= 10 And Me.triangle31_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' On an anchor's d edge only codes 1 and 4 are accepted. Across
                                ' this handler, code 4 passes on every edge, code 1 only on d
                                ' edges, code 2 only on g edges and code 3 only on h edges.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage works on the name placed in chiffre. The anchor's
                                    ' number is taken from chiffred straight after the call,
                                    ' before any later call can overwrite it.
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping to the exact offset is what lets the neighbour
                                    ' scans below compare positions with plain equality instead of
                                    ' a tolerance window.
                                    Me.triangle31_3.Top = (ctrl.Top)
                                    Me.triangle31_3.Left = (ctrl.Left + 30)
                                    ' Disabling marks the tile as placed, which is the same marker
                                    ' this handler looks for on other tiles.
                                    Me.triangle31_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong edge code sends the tile back to triangle31_2's
                                    ' position and leaves the handler, so no form opens and the
                                    ' counter does not move.
                                    Me.triangle31_3.Top = Me.triangle31_2.Top
                                    Me.triangle31_3.Left = Me.triangle31_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a


        ' The right-neighbour check runs only after a snap to the right of an anchor. It looks for
        ' a placed tile exactly 30 pixels further right at the same Top, which must offer code 2
        ' or 4 on its g edge.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the anchor scan, the neighbour scans apply no socle1 height
                            ' filter. Any disabled tile at the exact offset counts.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If Me.triangle31_3.Left + 30 = ctrl2.Left And Me.triangle31_3.Top = ctrl2.Top Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g is the neighbour number for the second form
                                        ' row, where it is paired with this tile's chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        Me.triangle31_3.Top = Me.triangle31_2.Top
                                        Me.triangle31_3.Left = Me.triangle31_2.Left
                                        ' The tile is re-enabled here because the snap above had
                                        ' already disabled it. Without this it would sit at the
                                        ' home position still marked as placed.
                                        Me.triangle31_3.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c

        End If
        '2ème x 2e cerle
        If trg1 = 1 Then
            ' The below-neighbour check looks for a placed tile exactly 53 pixels lower in the
            ' same column, which must offer code 3 or 4 on its h edge. Its number is stored in
            ' chiffre4h for the third row.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                If Me.triangle31_3.Top + 53 = ctrl3.Top And Me.triangle31_3.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        Me.triangle31_3.Top = Me.triangle31_2.Top
                                        Me.triangle31_3.Left = Me.triangle31_2.Left
                                        Me.triangle31_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If
        '1er petit cercle
        For h = 1 To 61
            ' This is the overlap check over odd-suffix names (1, 3 or 5). If another placed tile
            ' already sits at exactly the tile's position, the drop is undone. It runs whether or
            ' not trg1 is 1.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops triangle31_3, which has an odd suffix and is now
                            ' disabled, from matching its own position.
                            If Me.triangle31_3.Top = ctrl4.Top And Me.triangle31_3.Left = ctrl4.Left And ctrl4.Name <> "triangle31_3" Then
                                Me.triangle31_3.Enabled = True
                                Me.triangle31_3.Top = Me.triangle31_2.Top
                                Me.triangle31_3.Left = Me.triangle31_2.Left
                                Me.triangle31_3.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next ctrl4
            Next i
        Next h

        If trg1 = 1 Then
            ' A new calculseul form is created and shown for each successful drop. Its fields are
            ' filled in after Show, one row per matched edge.
            Dim calcul As New calculseul()
            calcul.Show()
            ' Timer2 is started and valide is set to "1" together with the form being opened, and
            ' only on the successful path.
            Me.Timer2.Enabled = True
            Me.valide.Text = "1"

            ' The operand order depends on the operation. With 1 the neighbour's number comes
            ' first; with 2 and 4 the larger value comes first; with 3 the order is random. Any
            ' other value of operation leaves the first row's fields untouched.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger value is put first, so 5 and 8 show as 8 - 5. On a tie the Else
                ' branch runs, and the display is the same either way.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator from the system timer on every call, before each
                ' draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal chance. For example, Rnd = 0.7 gives 2.4, so mul = 2 and this
                ' tile's own number is written first.
                mul = Int((2) * Rnd() + 1)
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
                ' Division uses the same larger-first order as subtraction, so 2 and 8 show as 8 :
                ' 2.
                calcul.signe1.Text = ":"
            End If
            ' The second row is filled only when the right neighbour matched. It pairs chiffre3g
            ' with this tile's chiffre1d using the same operand-order rules as the first row.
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
                    mul = Int((2) * Rnd() + 1)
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
            ' The third row pairs chiffre4h with chiffre1b and is filled only when the below
            ' neighbour matched.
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
                    mul = Int((2) * Rnd() + 1)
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
            ' A row with no matching neighbour shows "/" in both operand fields and in its result
            ' box, and that box is disabled so it cannot take an answer.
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
            ' When only the first row is in use, the total box is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of a filled row gets the shared
            ' nombrechiffre followed by " x". Labels of blanked rows are left unchanged.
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


        ' This second drop target is tried only when the right-of-anchor scan found nothing. The
        ' tile goes 30 pixels left of a placed tile, whose g edge must carry code 2 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - Me.triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The same ±10 pixel window is used, centred on ctrl.Left - 30.
                                ' For example, an anchor at Left 100 accepts a drop Left of 60 to
                                ' 80.
                                If Me.triangle31_3.Top - ctrl.Top <= 10 And Me.triangle31_3.Top - ctrl.Top >= -10 And Me.triangle31_3.Left - (ctrl.Left - 30) <= 10 And Me.triangle31_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg

                                        Me.triangle31_3.Top = (ctrl.Top)
                                        Me.triangle31_3.Left = (ctrl.Left - 30)
                                        Me.triangle31_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this branch, and this handler
                                        ' never clears it.
                                        gauche = 1
                                    Else
                                        Me.triangle31_3.Top = Me.triangle31_2.Top
                                        Me.triangle31_3.Left = Me.triangle31_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            ' The left-neighbour check mirrors the right-hand one above. A placed tile exactly 30
            ' pixels further left must offer code 1 or 4 on its d edge, and its number goes to
            ' chiffre3d for the second row.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If Me.triangle31_3.Left - 30 = ctrl2.Left And Me.triangle31_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            Me.triangle31_3.Top = Me.triangle31_2.Top
                                            Me.triangle31_3.Left = Me.triangle31_2.Left
                                            Me.triangle31_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            'deuxieme tour du cerlce
            If trg2 = 1 Then
                ' The below-neighbour check is the same as in the first branch and writes the same
                ' chiffre4h, but it sets trh2.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If Me.triangle31_3.Top + 53 = ctrl3.Top And Me.triangle31_3.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            Me.triangle31_3.Top = Me.triangle31_2.Top
                                            Me.triangle31_3.Left = Me.triangle31_2.Left
                                            Me.triangle31_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If

            ' The overlap check is repeated for the left-of-anchor position and undoes the drop if
            ' another odd-suffix placed tile has exactly the same Top and Left.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If Me.triangle31_3.Top = ctrl4.Top And Me.triangle31_3.Left = ctrl4.Left And ctrl4.Name <> "triangle31_3" Then
                                    Me.triangle31_3.Enabled = True
                                    Me.triangle31_3.Top = Me.triangle31_2.Top
                                    Me.triangle31_3.Left = Me.triangle31_2.Left
                                    Me.triangle31_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' The form is filled as in the first branch with the sides swapped. The anchor's g
            ' number chiffre2g meets chiffre1d, and the far neighbour's d number chiffre3d meets
            ' chiffre1g.
            If trg2 = 1 Then
                Dim calcul As New calculseul()
                calcul.Show()
                Me.Timer2.Enabled = True
                Me.valide.Text = "1"
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' (2 - 1 + 1) evaluates to 2, so this draw is the same 1-or-2 choice as the
                    ' others.
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If

                    calcul.signe1.Text = ":"
                End If
                If trd2 = 1 Then


                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If

                End If

                If trh2 = 1 Then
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
                        mul = Int((2) * Rnd() + 1)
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

                ' Unmatched rows are blanked and disabled here just as in the first branch, based
                ' on trd2 and trh2.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' This third drop target is tried only when neither side drop matched. The tile goes
        ' directly above a placed tile in the same column, and that tile's h edge must carry code
        ' 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - Me.triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                ' Requiring Top - ctrl.Top + 53 to be within ±10 puts Top between
                                ' ctrl.Top - 63 and ctrl.Top - 43. For example, an anchor at Top
                                ' 300 and Left 100 accepts a drop with Top 237 to 257 and Left 90
                                ' to 110.
                                If Me.triangle31_3.Top - ctrl.Top + 53 <= 10 And Me.triangle31_3.Top - ctrl.Top + 53 >= -10 And Me.triangle31_3.Left - ctrl.Left <= 10 And Me.triangle31_3.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        ' The tile is snapped exactly 53 pixels above the anchor,
                                        ' so the side scans that follow can use exact equality.
                                        Me.triangle31_3.Top = (ctrl.Top - 53)
                                        Me.triangle31_3.Left = (ctrl.Left)
                                        Me.triangle31_3.Enabled = False
                                        trg3 = 1

                                    Else
                                        Me.triangle31_3.Top = Me.triangle31_2.Top
                                        Me.triangle31_3.Left = Me.triangle31_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            ' From the position above an anchor, both side neighbours are checked: the left one at
            ' Left - 30 on its d edge, and the right one at Left + 30 on its g edge.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If Me.triangle31_3.Left - 30 = ctrl2.Left And Me.triangle31_3.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            Me.triangle31_3.Top = Me.triangle31_2.Top
                                            Me.triangle31_3.Left = Me.triangle31_2.Left
                                            Me.triangle31_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            '2eme x 2er cerle
            If trg3 = 1 Then
                ' This right-side scan stores chiffre3g and also sets trd3, the same flag the
                ' left-side scan sets.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If Me.triangle31_3.Left + 30 = ctrl3.Left And Me.triangle31_3.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            Me.triangle31_3.Top = Me.triangle31_2.Top
                                            Me.triangle31_3.Left = Me.triangle31_2.Left
                                            Me.triangle31_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' The overlap check is repeated for the position above the anchor, with the same
            ' self-exclusion by name.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If Me.triangle31_3.Top = ctrl4.Top And Me.triangle31_3.Left = ctrl4.Left And ctrl4.Name <> "triangle31_3" Then
                                    Me.triangle31_3.Enabled = True
                                    Me.triangle31_3.Top = Me.triangle31_2.Top
                                    Me.triangle31_3.Left = Me.triangle31_2.Left
                                    Me.triangle31_3.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' The first row pairs the anchor's h number chiffre2h with this tile's chiffre1b.
            If trg3 = 1 Then
                Dim calcul As New calculseul()
                calcul.Show()
                Me.Timer2.Enabled = True
                Me.valide.Text = "1"
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2) * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = ":"
                End If
                ' The second row is filled when trd3 is 1, from chiffre3d and chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2) * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                ' No scan in this branch sets trh3, so it keeps the 0 from the reset and the
                ' blanking step below clears the third row.
                If trh3 = 1 Then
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
                        mul = Int((2) * Rnd() + 1)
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

                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                If chiffremultiple = 1 Then


                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then

                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Every successful drop, whichever target matched, adds one to the shared compteurtriangle
        ' and shows the new value in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no drop target was within range, the tile returns to triangle31_2's position. No
        ' snap happened on this path, so the tile's Enabled state is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            Me.triangle31_3.Top = Me.triangle31_2.Top
            Me.triangle31_3.Left = Me.triangle31_2.Left
        End If

    End Sub
End Class
