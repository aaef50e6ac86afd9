' Handles the mouse release on the tile triangle28_2 of the form jeua2. The right button swaps it
' for triangle28_3. Any other release tries to snap it beside or under a tile already placed on
' Panel1. Three placements are tried in turn: to the right of an anchor tile, to its left, then 53
' pixels below it. Each touching side is checked through couleur_triangle, and its number is then
' read through chiffrage. A wrong colour, or an overlap with another placed tile, sends the tile
' back to triangle28_1's position. After a snap, a calculseul sheet opens with up to three operand
' pairs, each joining a neighbour's number to one of this tile's fixed side values under the sign
' chosen by operation. Flags and values are fields declared outside the handler, and couleur1 and
' chiffre reach the two helpers through them.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form
#Region " code généré par le Concepteur Windows Form "



    ''' <summary>
    ''' Runs when a mouse button is released over triangle28_2. The drop is tested in a fixed order:
    ''' as a right neighbour of a placed tile, then as a left neighbour, then as a tile below. Each
    ''' later test runs only if the earlier ones did not snap. A colour mismatch or an overlap
    ''' returns the tile to triangle28_1's position and ends the handler at once.
    ''' </summary>
    Private Sub triangle28_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle28_2.MouseUpEvent

        ' The right button (2) shows triangle28_3 in place of this tile. The rest of the handler
        ' does not run for triangle28_2 afterwards.
        If e.button = 2 Then
            Me.triangle28_2.Visible = False
            Me.triangle28_3.Visible = True
            ' BringToFront draws triangle28_3 above the other Panel1 controls, so it is not hidden
            ' under overlapping tiles.
            Me.triangle28_3.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown. Any other button that is not 2 still goes on to
        ' the placement tests below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These flags are not declared in this handler, so they are cleared on every release;
        ' otherwise a snap from an earlier drop would still count. trg marks the anchor found, and
        ' trd and trh mark the two extra neighbours. Suffixes 1, 2 and 3 belong to the right, left
        ' and below attempts.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed values for this tile's three sides: g is 8, d is 1 and h is 7. Each becomes the
        ' operand paired with a neighbour's value on the calculation sheet.
        chiffre1g = 8
        chiffre1d = 1
        chiffre1h = 7

        ' Right-neighbour attempt. It builds the names triangle1_1 through triangle61_5 with odd
        ' suffixes 1, 3 and 5 only, and looks each one up in Panel1 by name. Every one of the 61 ×
        ' 3 names walks all of Panel1.Controls, so the cost grows with the number of controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = ("triangle" & a & "_" & b)
                ' The search is by name inside Panel1 only, so a tile outside Panel1, or one whose
                ' name matches no generated name, is never considered.
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only a placed (disabled) tile counts as an anchor. This holds only while
                        ' triangle28_2 sits higher than socle1's top by at least one tile height,
                        ' taken from triangle1_1.Height. A drop lower on the form skips every
                        ' anchor.
                        If ctrl.Enabled = False And triangle28_2.Top < (Me.socle1.Top - Me.triangle1_1.Height) Then
                            ' Mid from character 9 drops the 8-letter prefix "triangle". For
                            ' triangle12_3, couleur1 becomes "coul12_3d", which names the d side
                            ' of that anchor. couleur, tested below, is the value in place after
                            ' couleur_triangle runs with it.
                            couleur1 = ("coul" & Mid(triangle, 9, 12) & "d")
                            Me.couleur_triangle()
                            ' The tolerance is ±10 pixels around the spot 30 pixels right of the
                            ' anchor, at the same height. For example, with an anchor at Left 100,
                            ' Top 200, a drop at Left 135, Top 205 gives differences of 5 and 5.
                            ' It matches and snaps to Left 130, Top 200.
                            If triangle28_2.Top - ctrl.Top <= 10 And triangle28_2.Top - ctrl.Top >= -10 And (triangle28_2.Left - (ctrl.Left + 30) <= 10 And triangle28_2.Left - (ctrl.Left + 30) >= -10) Then
                                ' The anchor's d side accepts only couleur 1 or 4. Value 4 passes
                                ' every side test in this handler, while 1, 2 and 3 each pass only
                                ' one kind of side.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffred is read after chiffrage runs with chiffre set to
                                    ' the same side name. It is kept as chiffre2d, the anchor's
                                    ' value to pair with chiffre1g.
                                    chiffre = ("coul" & Mid(triangle, 9, 12) & "d")
                                    Me.chiffrage()
                                    chiffre2d = chiffred
                                    triangle28_2.Top = ctrl.Top
                                    triangle28_2.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, the same state the
                                    ' scans test on other tiles. The loop does not stop here, so a
                                    ' later anchor within range can still move the tile again.
                                    triangle28_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Wrong colour: the tile returns to triangle28_1's position,
                                    ' and nothing is counted or shown.
                                    triangle28_2.Top = triangle28_1.Top
                                    triangle28_2.Left = triangle28_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Once the tile is snapped onto the grid, neighbours are compared by exact coordinates.
        ' This pass looks for a placed tile exactly 30 pixels to the right, whose g side must be
        ' couleur 3 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = ("triangle" & c & "_" & d)
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = ("coul" & Mid(triangle2, 9, 12) & "g")
                                Me.couleur_triangle()
                                ' Exact equality works only because the snap above set Top and
                                ' Left to grid values. A neighbour even 1 pixel off is ignored,
                                ' not rejected.
                                If triangle28_2.Left + 30 = ctrl2.Left And triangle28_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle2, 9, 12) & "g")
                                        Me.chiffrage()
                                        ' The right neighbour's g value pairs with this tile's d
                                        ' value (chiffre1d) in the sheet's second row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch here also re-enables the tile, undoing the
                                        ' placed state set when it snapped, before sending it
                                        ' back.
                                        triangle28_2.Top = triangle28_1.Top
                                        triangle28_2.Left = triangle28_1.Left
                                        triangle28_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Looks for a placed tile at the same Left and exactly 53 pixels higher. Its b side must
        ' be couleur 2 or 4, and its value, chiffre4b, pairs with chiffre1h in the third row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = ("triangle" & f & "_" & g)
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = ("coul" & Mid(triangle3, 9, 12) & "b")
                                Me.couleur_triangle()
                                If triangle28_2.Top - 53 = ctrl3.Top And triangle28_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle3, 9, 12) & "b")
                                        Me.chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle28_2.Top = triangle28_1.Top
                                        triangle28_2.Left = triangle28_1.Left
                                        triangle28_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check over the even-suffix names 2, 4 and 6: a placed tile at exactly the same
        ' position rejects the drop. triangle28_2 is excluded by name because it is disabled after
        ' snapping and would otherwise always match itself. This check runs whether or not the
        ' right-neighbour attempt snapped.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = ("triangle" & h & "_" & i)
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle28_2.Top = ctrl4.Top And triangle28_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle28_2" Then
                                triangle28_2.Enabled = True
                                triangle28_2.Top = triangle28_1.Top
                                triangle28_2.Left = triangle28_1.Left
                                triangle28_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Only a snap in the right-neighbour attempt opens this calculseul sheet. Show is
        ' non-modal, so the fields are filled after the sheet is already visible, and the handler
        ' then carries on.
        If trg1 = 1 Then
            Dim feuilcalcul As New calculseul
            feuilcalcul.Show()
            ' operation selects the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":".
            ' Any other value leaves the first row's operands and sign unset.
            If operation = 1 Then
                feuilcalcul.chiffre1.Text = chiffre2d
                feuilcalcul.chiffre2.Text = chiffre1g
                feuilcalcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" and ":" the larger value is written first. For example, chiffre2d 3
                ' against chiffre1g 8 takes the Else branch and shows 8 then 3. Equal values also
                ' take the Else branch, and the text is the same either way.
                If chiffre2d > chiffre1g Then
                    feuilcalcul.chiffre1.Text = chiffre2d
                    feuilcalcul.chiffre2.Text = chiffre1g
                Else
                    feuilcalcul.chiffre1.Text = chiffre1g
                    feuilcalcul.chiffre2.Text = chiffre2d
                End If
                feuilcalcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3), and Int gives 1
                ' or 2. This picks at random which operand comes first for "x". Randomize reseeds
                ' from the system timer on each call.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    feuilcalcul.chiffre1.Text = chiffre2d
                    feuilcalcul.chiffre2.Text = chiffre1g
                Else
                    feuilcalcul.chiffre1.Text = chiffre1g
                    feuilcalcul.chiffre2.Text = chiffre2d
                End If
                feuilcalcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    feuilcalcul.chiffre1.Text = chiffre2d
                    feuilcalcul.chiffre2.Text = chiffre1g
                Else
                    feuilcalcul.chiffre1.Text = chiffre1g
                    feuilcalcul.chiffre2.Text = chiffre2d
                End If
                feuilcalcul.signe1.Text = ":"
            End If
            ' The second row is filled only when the right neighbour matched. It pairs chiffre3g
            ' with chiffre1d under the same operand-order rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    feuilcalcul.chiffre3.Text = chiffre3g
                    feuilcalcul.chiffre4.Text = chiffre1d
                    feuilcalcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        feuilcalcul.chiffre3.Text = chiffre3g
                        feuilcalcul.chiffre4.Text = chiffre1d
                    Else
                        feuilcalcul.chiffre3.Text = chiffre1d
                        feuilcalcul.chiffre4.Text = chiffre3g
                    End If
                    feuilcalcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' A new random draw, so for "x" the order of the second row does not have to
                    ' follow the first row's order.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        feuilcalcul.chiffre3.Text = chiffre3g
                        feuilcalcul.chiffre4.Text = chiffre1d
                    Else
                        feuilcalcul.chiffre3.Text = chiffre1d
                        feuilcalcul.chiffre4.Text = chiffre3g
                    End If
                    feuilcalcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        feuilcalcul.chiffre3.Text = chiffre3g
                        feuilcalcul.chiffre4.Text = chiffre1d
                    Else
                        feuilcalcul.chiffre3.Text = chiffre1d
                        feuilcalcul.chiffre4.Text = chiffre3g
                    End If
                    feuilcalcul.signe2.Text = ":"
                End If
            End If
            ' The third row is filled only when the tile above matched. It pairs chiffre4b with
            ' chiffre1h under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    feuilcalcul.chiffre5.Text = chiffre4b
                    feuilcalcul.chiffre6.Text = chiffre1h
                    feuilcalcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        feuilcalcul.chiffre5.Text = chiffre4b
                        feuilcalcul.chiffre6.Text = chiffre1h
                    Else
                        feuilcalcul.chiffre5.Text = chiffre1h
                        feuilcalcul.chiffre6.Text = chiffre4b
                    End If
                    feuilcalcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        feuilcalcul.chiffre5.Text = chiffre4b
                        feuilcalcul.chiffre6.Text = chiffre1h
                    Else
                        feuilcalcul.chiffre5.Text = chiffre1h
                        feuilcalcul.chiffre6.Text = chiffre4b
                    End If
                    feuilcalcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        feuilcalcul.chiffre5.Text = chiffre4b
                        feuilcalcul.chiffre6.Text = chiffre1h
                    Else
                        feuilcalcul.chiffre5.Text = chiffre1h
                        feuilcalcul.chiffre6.Text = chiffre4b
                    End If
                    feuilcalcul.signe3.Text = ":"
                End If
            End If
            ' A row with no matching neighbour shows "/" in its operands and its result. Its
            ' result box is disabled so it cannot be filled in.
            If trd1 = 0 Then
                feuilcalcul.chiffre3.Text = "/"
                feuilcalcul.chiffre4.Text = "/"
                feuilcalcul.resultat2.Text = "/"
                feuilcalcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                feuilcalcul.chiffre5.Text = "/"
                feuilcalcul.chiffre6.Text = "/"
                feuilcalcul.resultat3.Text = "/"
                feuilcalcul.resultat3.Enabled = False
            End If
            ' When neither extra row is in use, total gets the same treatment, which leaves only
            ' the first row active.
            If trd1 = 0 And trh1 = 0 Then
                feuilcalcul.total.Text = "/"
                feuilcalcul.total.Enabled = False

            End If
            ' When chiffremultiple is 1, each filled operand label gets a prefix, such as "3 x"
            ' for nombrechiffre 3. m3 to m6 are set only for rows that were filled, so the others
            ' keep the text calculseul starts with.
            If chiffremultiple = 1 Then
                feuilcalcul.m1.Text = nombrechiffre & " x"
                feuilcalcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    feuilcalcul.m3.Text = nombrechiffre & " x"
                    feuilcalcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    feuilcalcul.m5.Text = nombrechiffre & " x"
                    feuilcalcul.m6.Text = nombrechiffre & " x"
                End If
            End If

        End If

        ' Left-neighbour attempt, reached only if the right attempt did not snap. It mirrors that
        ' attempt: the target spot is 30 pixels left of an anchor, and the anchor's g side is
        ' tested instead of its d side.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = ("triangle" & a & "_" & b)
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle28_2.Top < (Me.socle1.Top - Me.triangle1_1.Height) Then
                                couleur1 = ("coul" & Mid(triangle, 9, 12) & "g")
                                Me.couleur_triangle()
                                ' For example, with an anchor at Left 100, Top 200, a drop at Left
                                ' 62, Top 195 gives 62 − 70 = −8 and −5. Both are within ±10, so
                                ' the tile snaps to Left 70, Top 200.
                                If triangle28_2.Top - ctrl.Top <= 10 And triangle28_2.Top - ctrl.Top >= -10 And triangle28_2.Left - (ctrl.Left - 30) <= 10 And triangle28_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle, 9, 12) & "g")
                                        Me.chiffrage()
                                        ' The anchor's g value pairs with chiffre1d on the sheet.
                                        ' gauche is set to 1 only on this path.
                                        chiffre2g = chiffreg
                                        triangle28_2.Top = ctrl.Top
                                        triangle28_2.Left = ctrl.Left - 30
                                        triangle28_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle28_2.Top = triangle28_1.Top
                                        triangle28_2.Left = triangle28_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Exact match for a placed tile 30 pixels further left. Its d side must be couleur 1
            ' or 4, and it gives chiffre3d, paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = ("triangle" & c & "_" & d)
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle2, 9, 12) & "d")
                                    Me.couleur_triangle()
                                    If triangle28_2.Left - 30 = ctrl2.Left And triangle28_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12) & "d")
                                            Me.chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle28_2.Top = triangle28_1.Top
                                            triangle28_2.Left = triangle28_1.Left
                                            triangle28_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same upper-neighbour test as in the right attempt. It again writes chiffre4b, paired
            ' with chiffre1h, but sets trh2 instead of trh1.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = ("triangle" & f & "_" & g)
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle3, 9, 12) & "b")
                                    Me.couleur_triangle()
                                    If triangle28_2.Top - 53 = ctrl3.Top And triangle28_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle3, 9, 12) & "b")
                                            Me.chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle28_2.Top = triangle28_1.Top
                                            triangle28_2.Left = triangle28_1.Left
                                            triangle28_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap rejection on the even-suffix names, now for the left-side position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = ("triangle" & h & "_" & i)
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle28_2.Top = ctrl4.Top And triangle28_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle28_2" Then
                                    triangle28_2.Enabled = True
                                    Me.triangle28_2.Top = Me.triangle28_1.Top
                                    Me.triangle28_2.Left = Me.triangle28_1.Left
                                    triangle28_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Sheet for a left snap. Its rows pair chiffre2g with chiffre1d, chiffre3d with
            ' chiffre1g and chiffre4b with chiffre1h, filled under the same operation and order
            ' rules as the first sheet.
            If trg2 = 1 Then
                Dim feuilcalcul2 As New calculseul
                feuilcalcul2.Show()
                If operation = 1 Then
                    feuilcalcul2.chiffre1.Text = chiffre2g
                    feuilcalcul2.chiffre2.Text = chiffre1d
                    feuilcalcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        feuilcalcul2.chiffre1.Text = chiffre2g
                        feuilcalcul2.chiffre2.Text = chiffre1d
                    Else
                        feuilcalcul2.chiffre1.Text = chiffre1d
                        feuilcalcul2.chiffre2.Text = chiffre2g
                    End If
                    feuilcalcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        feuilcalcul2.chiffre1.Text = chiffre2g
                        feuilcalcul2.chiffre2.Text = chiffre1d
                    Else
                        feuilcalcul2.chiffre1.Text = chiffre1d
                        feuilcalcul2.chiffre2.Text = chiffre2g
                    End If
                    feuilcalcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        feuilcalcul2.chiffre1.Text = chiffre2g
                        feuilcalcul2.chiffre2.Text = chiffre1d
                    Else
                        feuilcalcul2.chiffre1.Text = chiffre1d
                        feuilcalcul2.chiffre2.Text = chiffre2g
                    End If
                    feuilcalcul2.signe1.Text = ":"
                End If

                ' The second row here depends on trd2, the tile further left, so its operands come
                ' from d and g sides, the reverse of the right attempt.
                If trd2 = 1 Then
                    If operation = 1 Then
                        feuilcalcul2.chiffre3.Text = chiffre3d
                        feuilcalcul2.chiffre4.Text = chiffre1g
                        feuilcalcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            feuilcalcul2.chiffre3.Text = chiffre3d
                            feuilcalcul2.chiffre4.Text = chiffre1g
                        Else
                            feuilcalcul2.chiffre3.Text = chiffre1g
                            feuilcalcul2.chiffre4.Text = chiffre3d
                        End If
                        feuilcalcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            feuilcalcul2.chiffre3.Text = chiffre3d
                            feuilcalcul2.chiffre4.Text = chiffre1g
                        Else
                            feuilcalcul2.chiffre3.Text = chiffre1g
                            feuilcalcul2.chiffre4.Text = chiffre3d
                        End If
                        feuilcalcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            feuilcalcul2.chiffre3.Text = chiffre3d
                            feuilcalcul2.chiffre4.Text = chiffre1g
                        Else
                            feuilcalcul2.chiffre3.Text = chiffre1g
                            feuilcalcul2.chiffre4.Text = chiffre3d
                        End If
                        feuilcalcul2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        feuilcalcul2.chiffre5.Text = chiffre4b
                        feuilcalcul2.chiffre6.Text = chiffre1h
                        feuilcalcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            feuilcalcul2.chiffre5.Text = chiffre4b
                            feuilcalcul2.chiffre6.Text = chiffre1h
                        Else
                            feuilcalcul2.chiffre5.Text = chiffre1h
                            feuilcalcul2.chiffre6.Text = chiffre4b
                        End If
                        feuilcalcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            feuilcalcul2.chiffre5.Text = chiffre4b
                            feuilcalcul2.chiffre6.Text = chiffre1h
                        Else
                            feuilcalcul2.chiffre5.Text = chiffre1h
                            feuilcalcul2.chiffre6.Text = chiffre4b
                        End If
                        feuilcalcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            feuilcalcul2.chiffre5.Text = chiffre4b
                            feuilcalcul2.chiffre6.Text = chiffre1h
                        Else
                            feuilcalcul2.chiffre5.Text = chiffre1h
                            feuilcalcul2.chiffre6.Text = chiffre4b
                        End If
                        feuilcalcul2.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked with "/" and their result boxes disabled, as in the
                ' first sheet, keyed on trd2 and trh2.
                If trd2 = 0 Then
                    feuilcalcul2.chiffre3.Text = "/"
                    feuilcalcul2.chiffre4.Text = "/"
                    feuilcalcul2.resultat2.Text = "/"
                    feuilcalcul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    feuilcalcul2.chiffre5.Text = "/"
                    feuilcalcul2.chiffre6.Text = "/"
                    feuilcalcul2.resultat3.Text = "/"
                    feuilcalcul2.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    feuilcalcul2.total.Text = "/"
                    feuilcalcul2.total.Enabled = False
                End If
                ' Prefix labels as in the first sheet, set only for the rows this sheet filled.
                If chiffremultiple = 1 Then
                    feuilcalcul2.m1.Text = nombrechiffre & " x"
                    feuilcalcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        feuilcalcul2.m3.Text = nombrechiffre & " x"
                        feuilcalcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        feuilcalcul2.m5.Text = nombrechiffre & " x"
                        feuilcalcul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Below attempt, reached only if neither side attempt snapped. The tile must sit 53 pixels
        ' under a placed anchor, within ±10 pixels, and the anchor's b side must be couleur 2 or
        ' 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = ("triangle" & a & "_" & b)
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same height limit relative to socle1 as the other two anchor scans.
                            If ctrl.Enabled = False And triangle28_2.Top < (Me.socle1.Top - Me.triangle1_1.Height) Then
                                couleur1 = ("coul" & Mid(triangle, 9, 12) & "b")
                                Me.couleur_triangle()
                                ' For example, with an anchor at Left 100, Top 200, a drop at Left
                                ' 104, Top 260 gives 260 − 200 − 53 = 7 and 4. The tile snaps to
                                ' Top 253, Left 100.
                                If triangle28_2.Top - ctrl.Top - 53 <= 10 And triangle28_2.Top - ctrl.Top - 53 >= -10 And (triangle28_2.Left - ctrl.Left <= 10 And triangle28_2.Left - ctrl.Left >= -10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = ("coul" & Mid(triangle, 9, 12) & "b")
                                        Me.chiffrage()
                                        ' The anchor's b value pairs with this tile's h value
                                        ' (chiffre1h, 7) in the first row.
                                        chiffre2b = chiffreb
                                        triangle28_2.Top = ctrl.Top + 53
                                        triangle28_2.Left = ctrl.Left
                                        triangle28_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle28_2.Top = triangle28_1.Top
                                        triangle28_2.Left = triangle28_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the tile under the anchor, a placed tile exactly 30 pixels to the left supplies
            ' its d value (chiffre3d), paired with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = ("triangle" & c & "_" & d)
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle2, 9, 12) & "d")
                                    Me.couleur_triangle()
                                    If triangle28_2.Left - 30 = ctrl2.Left And triangle28_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle2, 9, 12) & "d")
                                            Me.chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle28_2.Top = triangle28_1.Top
                                            triangle28_2.Left = triangle28_1.Left
                                            triangle28_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' A placed tile exactly 30 pixels to the right supplies its g value (chiffre4g),
            ' paired with chiffre1d. Here the third row comes from a side neighbour rather than
            ' from a tile above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = ("triangle" & f & "_" & g)
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = ("coul" & Mid(triangle3, 9, 12) & "g")
                                    Me.couleur_triangle()
                                    If triangle28_2.Left + 30 = ctrl3.Left And triangle28_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = ("coul" & Mid(triangle3, 9, 12) & "g")
                                            Me.chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle28_2.Top = triangle28_1.Top
                                            triangle28_2.Left = triangle28_1.Left
                                            triangle28_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap rejection again, this time for the position under the anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = ("triangle" & h & "_" & i)
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle28_2.Top = ctrl4.Top And triangle28_2.Left = ctrl4.Left And Not ctrl4.Name = "triangle28_2" Then
                                    triangle28_2.Enabled = True
                                    Me.triangle28_2.Top = Me.triangle28_1.Top
                                    Me.triangle28_2.Left = Me.triangle28_1.Left
                                    triangle28_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Sheet for a below snap, built like the other two. The first row pairs chiffre2b with
            ' chiffre1h, the second chiffre3d with chiffre1g, and the third chiffre4g with
            ' chiffre1d.
            If trg3 = 1 Then
                Dim feuilcalcul3 As New calculseul
                feuilcalcul3.Show()
                If operation = 1 Then
                    feuilcalcul3.chiffre1.Text = chiffre2b
                    feuilcalcul3.chiffre2.Text = chiffre1h
                    feuilcalcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        feuilcalcul3.chiffre1.Text = chiffre2b
                        feuilcalcul3.chiffre2.Text = chiffre1h
                    Else
                        feuilcalcul3.chiffre1.Text = chiffre1h
                        feuilcalcul3.chiffre2.Text = chiffre2b
                    End If
                    feuilcalcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        feuilcalcul3.chiffre1.Text = chiffre2b
                        feuilcalcul3.chiffre2.Text = chiffre1h
                    Else
                        feuilcalcul3.chiffre1.Text = chiffre1h
                        feuilcalcul3.chiffre2.Text = chiffre2b
                    End If
                    feuilcalcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        feuilcalcul3.chiffre1.Text = chiffre2b
                        feuilcalcul3.chiffre2.Text = chiffre1h
                    Else
                        feuilcalcul3.chiffre1.Text = chiffre1h
                        feuilcalcul3.chiffre2.Text = chiffre2b
                    End If
                    feuilcalcul3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        feuilcalcul3.chiffre3.Text = chiffre3d
                        feuilcalcul3.chiffre4.Text = chiffre1g
                        feuilcalcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            feuilcalcul3.chiffre3.Text = chiffre3d
                            feuilcalcul3.chiffre4.Text = chiffre1g
                        Else
                            feuilcalcul3.chiffre3.Text = chiffre1g
                            feuilcalcul3.chiffre4.Text = chiffre3d
                        End If
                        feuilcalcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If mul = 1 Then
                            feuilcalcul3.chiffre3.Text = chiffre3d
                            feuilcalcul3.chiffre4.Text = chiffre1g
                        Else
                            feuilcalcul3.chiffre3.Text = chiffre1g
                            feuilcalcul3.chiffre4.Text = chiffre3d
                        End If
                        feuilcalcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            feuilcalcul3.chiffre3.Text = chiffre3d
                            feuilcalcul3.chiffre4.Text = chiffre1g
                        Else
                            feuilcalcul3.chiffre3.Text = chiffre1g
                            feuilcalcul3.chiffre4.Text = chiffre3d
                        End If
                        feuilcalcul3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        feuilcalcul3.chiffre5.Text = chiffre4g
                        feuilcalcul3.chiffre6.Text = chiffre1d
                        feuilcalcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            feuilcalcul3.chiffre5.Text = chiffre4g
                            feuilcalcul3.chiffre6.Text = chiffre1d
                        Else
                            feuilcalcul3.chiffre5.Text = chiffre1d
                            feuilcalcul3.chiffre6.Text = chiffre4g
                        End If
                        feuilcalcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            feuilcalcul3.chiffre5.Text = chiffre4g
                            feuilcalcul3.chiffre6.Text = chiffre1d
                        Else
                            feuilcalcul3.chiffre5.Text = chiffre1d
                            feuilcalcul3.chiffre6.Text = chiffre4g
                        End If
                        feuilcalcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            feuilcalcul3.chiffre5.Text = chiffre4g
                            feuilcalcul3.chiffre6.Text = chiffre1d
                        Else
                            feuilcalcul3.chiffre5.Text = chiffre1d
                            feuilcalcul3.chiffre6.Text = chiffre4g
                        End If
                        feuilcalcul3.signe3.Text = ":"
                    End If
                End If
                ' Unused rows are blanked with "/" and disabled as before, keyed on trd3 and trh3.
                If trd3 = 0 Then
                    feuilcalcul3.chiffre3.Text = "/"
                    feuilcalcul3.chiffre4.Text = "/"
                    feuilcalcul3.resultat2.Text = "/"
                    feuilcalcul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    feuilcalcul3.chiffre5.Text = "/"
                    feuilcalcul3.chiffre6.Text = "/"
                    feuilcalcul3.resultat3.Text = "/"
                    feuilcalcul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    feuilcalcul3.total.Text = "/"
                    feuilcalcul3.total.Enabled = False

                End If
                ' Prefix labels as in the other sheets, limited to the rows this sheet filled.
                If chiffremultiple = 1 Then
                    feuilcalcul3.m1.Text = nombrechiffre & " x"
                    feuilcalcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        feuilcalcul3.m3.Text = nombrechiffre & " x"
                        feuilcalcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        feuilcalcul3.m5.Text = nombrechiffre & " x"
                        feuilcalcul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No attempt snapped, for instance because the drop was too low or not near any placed
        ' tile, so the tile returns to triangle28_1's position. A colour or overlap rejection has
        ' already returned it and left the handler earlier.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            Me.triangle28_2.Top = Me.triangle28_1.Top
            Me.triangle28_2.Left = Me.triangle28_1.Left
        End If
        ' At most one attempt can snap in a release, since trg1 blocks the other two and trg2
        ' blocks the third. So compteurtriangle grows by exactly one for each release that reaches
        ' here with a snap, and compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            Me.compteur.Text = compteurtriangle
        End If

    End Sub


#End Region

End Class
