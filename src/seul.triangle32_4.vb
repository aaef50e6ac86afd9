' Handles the release of the draggable tile triangle32_4 on the board in Panel1. A right-click
' swaps it for triangle32_5; a left release tries to snap it next to a placed odd-suffixed tile.
' Three placements are tried in a fixed order: to the right of a placed tile, then to its left
' only if that failed, then below it only if both failed. Each try checks the edge entry returned
' by couleur_triangle for the touching side, then checks the other two sides against exact
' neighbours, and any mismatch sends the tile back to triangle32_1's position. The trg/trd/trh
' flags and the chiffre values set during the scans feed the step that opens a calculseul form
' with one to three operand rows, so the scans must finish before the form is filled.
Imports System.Drawing.Drawing2D
Imports System.Media

Partial Public Class seul
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Button 2 is the right mouse button. Right-click hides this tile and shows triangle32_5 in
    ''' front of everything, and the drop checks below do not run for triangle32_4.
    ''' </summary>
    Private Sub triangle32_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle32_4.MouseUpEvent
        If e.button = 2 Then
            triangle32_4.Visible = False
            triangle32_5.Visible = True
            triangle32_5.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only the left button clears _mouseDown. A release with another button, such as the
            ' middle one, still runs every drop check below but leaves _mouseDown as it was.
            _mouseDown = False
        End If
        ' Each placement try has its own trio of flags: trg for the snap, trd for the second row
        ' and trh for the third row. Try one uses suffix 1, GAUCHE uses 2 and BAS uses 3. They are
        ' cleared here so every release starts with no match recorded.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These three values are set to 1 here and never changed in this method. They end up as
        ' the partner operand in each row, so an addition row reads like "chiffre2d + 1".
        chiffre1g = 1
        chiffre1d = 1
        chiffre1h = 1

        'chercher les cases ou s'arrete la tige
        For a = 1 To 61
            ' Only odd suffixes 1, 3 and 5 are candidate partners, across triangle1_1 to
            ' triangle61_5. A built name that matches no control is simply never found by the
            ' inner loop.
            For b = 1 To 5 Step 2

                ' For example, a = 12 and b = 3 give "triangle12_3".
                triangle = "triangle" & a & "_" & b

                ' Every built name walks the whole Panel1 control collection, which is 61 × 3 full
                ' passes for this scan alone.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a placed tile; this handler itself disables
                        ' triangle32_4 once it snaps. The height test only allows snapping while
                        ' the tile's Top is above the base line. For instance, with socle1.Top at
                        ' 500 and a height of 50, Top must be less than 450.
                        If ctrl.Enabled = False And triangle32_4.Top < socle1.Top - triangle1_1.Height Then


                            ' Mid from character 9 drops the 8-letter prefix "triangle", and a
                            ' length of 12 keeps the whole remainder. So "triangle12_3" becomes
                            ' "coul12_3d". The trailing letter picks the placed tile's entry for
                            ' its right side, which is the side the dropped tile would touch.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be set before this call, and couleur is read only
                            ' after it. Changing that order would test the previous tile's value.
                            couleur_triangle()

                            ' The target spot is 30 px right of the placed tile at the same Top,
                            ' with ±10 px slack on each axis. Example: ctrl at Left 100, Top 200
                            ' and the tile dropped at Left 137, Top 195 give 137 − 130 = 7 and 195
                            ' − 200 = −5, so both tests pass.
                            If (triangle32_4.Top - ctrl.Top <= 10 And triangle32_4.Top - ctrl.Top >= -10) And (triangle32_4.Left - (ctrl.Left + 30) <= 10 And triangle32_4.Left - (ctrl.Left + 30) >= -10) Then


                                ' This side accepts 3 or 4. Value 4 is accepted on every side
                                ' tested in this method.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage is called with chiffre naming the same entry, and
                                    ' its result is taken from chiffred. That value becomes row
                                    ' one's first operand.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The snap places the tile exactly, so the neighbour scans
                                    ' below can use exact equality. In the example above the tile
                                    ' lands at Left 130, Top 200.
                                    triangle32_4.Top = ctrl.Top
                                    triangle32_4.Left = ctrl.Left + 30
                                    ' Disabling marks the tile as placed. The rejection paths
                                    ' further down undo this by re-enabling it.
                                    triangle32_4.Enabled = False
                                    ' trg1 = 1 enables the two neighbour scans and the form for
                                    ' this try. It also stops the GAUCHE and BAS tries from
                                    ' running.
                                    trg1 = 1


                                Else
                                    ' Rejected before any snap, so Enabled is left alone. Leaving
                                    ' here opens no form and leaves the counter untouched.
                                    triangle32_4.Top = triangle32_1.Top
                                    triangle32_4.Left = triangle32_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next


            Next
        Next


        ' Second side: an exact neighbour sitting 30 px to the right of the snapped tile.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then


                                ' "g" reads the neighbour's entry for its left side, the one
                                ' facing the tile.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact equality relies on the snap above. With the tile at Left
                                ' 130, the neighbour must be at Left 160 and the same Top.
                                If triangle32_4.Left + 30 = ctrl2.Left And triangle32_4.Top = ctrl2.Top Then

                                    ' The neighbour's facing side must be 2 or 4, otherwise the
                                    ' whole drop is undone.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffreg comes from chiffrage and becomes row two's
                                        ' first operand; trd1 turns that row on.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' The tile was disabled by the snap, so the rejection also
                                        ' re-enables it to let it be dragged again.
                                        triangle32_4.Top = triangle32_1.Top
                                        triangle32_4.Left = triangle32_1.Left
                                        triangle32_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next


                Next
            Next
        End If


        ' Third side: a tile exactly 53 px above at the same Left.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then


                                ' "b" reads the upper tile's entry for the edge facing this tile.
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' Example: with the tile at Top 200, Left 130, the upper tile must
                                ' be at Top 147, Left 130.
                                If triangle32_4.Top - 53 = ctrl3.Top And triangle32_4.Left = ctrl3.Left Then

                                    ' This side accepts only 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffreb becomes row three's first operand; trh1 turns
                                        ' that row on.
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        ' A mismatch on this side cancels the snap even when the
                                        ' other two sides matched.
                                        triangle32_4.Top = triangle32_1.Top
                                        triangle32_4.Left = triangle32_1.Left
                                        triangle32_4.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next


                Next
            Next
        End If


        ' Overlap check against placed even-suffixed tiles (2, 4, 6). It runs whether or not trg1
        ' is set, so a tile dropped onto a taken spot is refused.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' Without the name test, a snapped triangle32_4 would be disabled and
                            ' share its own position, so it would always match itself and every
                            ' snap would be refused.
                            If triangle32_4.Top = ctrl4.Top And triangle32_4.Left = ctrl4.Left And ctrl4.Name <> "triangle32_4" Then
                                ' The tile goes back to triangle32_1's spot and is re-enabled. It
                                ' may have been disabled by a snap above.
                                triangle32_4.Enabled = True
                                triangle32_4.Top = triangle32_1.Top
                                triangle32_4.Left = triangle32_1.Left
                                triangle32_4.Enabled = True
                                ' Leaving here stops the form and the counter for this release.
                                Exit Sub
                            End If
                        End If
                    End If
                Next


            Next
        Next

        ' Only one of the three tries can open a form, because GAUCHE needs trg1 = 0 and BAS needs
        ' trg1 = trg2 = 0.
        Dim calcul As calculseul

        If trg1 = 1 Then


            ' Each successful drop opens a new calculseul window. Its labels are filled after
            ' Show, on the already visible form.
            calcul = New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = 1

            ' operation picks the sign: 1 for +, 2 for −, 3 for x, 4 for :. Any other value leaves
            ' row one's operands and sign unset.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first by this > test. With chiffre2d = 5 and
                ' chiffre1g = 1 it shows 5 − 1. On a tie chiffre1g goes first, which reads the
                ' same.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd is in [0, 1), so 2 × Rnd + 1 lies
                ' in [1, 3) and Int gives 1 or 2. For example, Rnd 0.3 gives 1.6, which becomes 1;
                ' Rnd 0.7 gives 2.4, which becomes 2.
                Randomize()
                mul = Int(2 * Rnd() + 1)

                ' For multiplication the operand order is random, since either order gives the
                ' same product.
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"


            ElseIf operation = 4 Then

                ' Division uses the same larger-first rule as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"

            End If



            ' Row two pairs the right neighbour's value with chiffre1d and is filled only when
            ' that neighbour matched.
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
                        ' On a tie or smaller chiffre3g, chiffre1d goes first.
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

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

            ' Row three pairs the upper tile's value with chiffre1h.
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
                    mul = Int(2 * Rnd() + 1)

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
            ' An unmatched side leaves its row marked "/" and disables its result box, so only
            ' real rows take an answer.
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
            ' The total is disabled only when both extra rows are empty, leaving a single-row
            ' exercise.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each active row's operand labels get a multiplier prefix;
            ' nombrechiffre = 3 gives "3 x". m1 and m2 are always set, and m3 to m6 only for rows
            ' that were filled.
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

        '''''''''''''''''''''''''''''''''''''''''''GAUCHE

        If trg1 = 0 Then
            ' GAUCHE: reached only when the right-side try did not snap, and mirrors it with the
            ' tile placed 30 px to the left of a placed tile.
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same height limit as the first try applies before a snap is
                            ' considered.
                            If ctrl.Enabled = False And triangle32_4.Top < socle1.Top - triangle1_1.Height Then


                                ' "g" reads the placed tile's left-side entry, the side the
                                ' dropped tile now touches.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The target is ctrl.Left − 30. Example: ctrl at Left 100 and the
                                ' tile at 64 give 64 − 70 = −6, which is within the slack, so the
                                ' tile snaps to 70.
                                If (triangle32_4.Top - ctrl.Top <= 10 And triangle32_4.Top - ctrl.Top >= -10) And (triangle32_4.Left - (ctrl.Left - 30) <= 10 And triangle32_4.Left - (ctrl.Left - 30) >= -10) Then

                                    ' The placed tile's left side must be 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffreg becomes row one's first operand for this try.
                                        chiffre2g = chiffreg

                                        triangle32_4.Top = ctrl.Top
                                        triangle32_4.Left = ctrl.Left - 30
                                        triangle32_4.Enabled = False
                                        ' gauche is set to 1 only on this path and is not cleared
                                        ' anywhere in this method.
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' Rejected before snapping, so the position is reset but
                                        ' Enabled is left as it was.
                                        triangle32_4.Top = triangle32_1.Top
                                        triangle32_4.Left = triangle32_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Neighbour to the left: it must sit exactly 30 px left of the snapped tile.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' With the tile at Left 70, the neighbour must be at Left 40
                                    ' and the same Top.
                                    If triangle32_4.Left - 30 = ctrl2.Left And triangle32_4.Top = ctrl2.Top Then

                                        ' The left neighbour's right-side entry must be 3 or 4.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is shared with the BAS try, which also
                                            ' writes it.
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            ' The snap had disabled the tile, so it is re-enabled
                                            ' here along with the position reset.
                                            triangle32_4.Top = triangle32_1.Top
                                            triangle32_4.Left = triangle32_1.Left
                                            triangle32_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next


                    Next
                Next
            End If


            ' The upper neighbour test is the same as in the first try, 53 px above at the same
            ' Left, and it writes the same chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    ' Exact match is needed: Top − 53 must equal the upper tile's
                                    ' Top, and the Left values must be equal.
                                    If triangle32_4.Top - 53 = ctrl3.Top And triangle32_4.Left = ctrl3.Left Then

                                        ' The upper tile's facing entry must be 1 or 4.
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            ' A wrong upper edge cancels the whole placement and
                                            ' restores the tile.
                                            triangle32_4.Top = triangle32_1.Top
                                            triangle32_4.Left = triangle32_1.Left
                                            triangle32_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next


                    Next
                Next
            End If
            ' The overlap check repeats here and runs even when trg2 = 0. In that case the tile is
            ' still at its raw drop position.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                ' The self-exclusion is needed here too, because a snapped tile is
                                ' disabled and sits on its own position.
                                If triangle32_4.Top = ctrl4.Top And triangle32_4.Left = ctrl4.Left And ctrl4.Name <> "triangle32_4" Then
                                    triangle32_4.Enabled = True
                                    triangle32_4.Top = triangle32_1.Top
                                    triangle32_4.Left = triangle32_1.Left
                                    triangle32_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next


                Next
            Next

            ' The form for the left placement: row one pairs chiffre2g with chiffre1d.
            If trg2 = 1 Then
                calcul = New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = 1

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' The larger operand goes first; on a tie chiffre1d leads.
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
                    ' The same 1-or-2 coin flip picks the operand order for multiplication.
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"


                ElseIf operation = 4 Then

                    ' Division keeps the larger-first order.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"

                End If

                ' Row two pairs the left neighbour's chiffre3d with chiffre1g.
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
                        mul = Int(2 * Rnd() + 1)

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

                ' Row three uses the upper tile's chiffre4b with chiffre1h, just as in the first
                ' try.
                If trh2 = 1 Then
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
                        mul = Int(2 * Rnd() + 1)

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
                ' Each unmatched side blanks its row with "/" and locks its result field.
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
                ' The total field is locked only when this try filled row one alone.
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                ' Multiplier prefixes follow the same rule as the first try, gated by trd2 and
                ' trh2.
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
        '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''BAS
        If trg1 = 0 And trg2 = 0 Then
            ' BAS: reached only when neither side try snapped, and places the tile 53 px under a
            ' placed tile at the same Left.
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same height limit applies to this try.
                            If ctrl.Enabled = False And triangle32_4.Top < socle1.Top - triangle1_1.Height Then


                                ' "b" reads the upper tile's entry for the edge the dropped tile
                                ' sits against.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' Example: ctrl at Top 200, Left 100 and the tile at Top 258, Left
                                ' 104 give 258 − 200 − 53 = 5 and 104 − 100 = 4, both within ±10.
                                If (triangle32_4.Top - ctrl.Top - 53 <= 10 And triangle32_4.Top - ctrl.Top - 53 >= -10) And (triangle32_4.Left - ctrl.Left <= 10 And triangle32_4.Left - ctrl.Left >= -10) Then

                                    ' This edge accepts only 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb

                                        ' In the example above, the tile snaps to Top 253, Left
                                        ' 100.
                                        triangle32_4.Top = ctrl.Top + 53
                                        triangle32_4.Left = ctrl.Left
                                        triangle32_4.Enabled = False
                                        ' trg3 enables the two side-neighbour scans and the form
                                        ' for this try.
                                        trg3 = 1

                                    Else
                                        ' Rejected before snapping, so the position is reset
                                        ' without touching Enabled.
                                        triangle32_4.Top = triangle32_1.Top
                                        triangle32_4.Left = triangle32_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next


                Next
            Next
            ' Left neighbour: exactly 30 px left at the same Top. A tile at Left 100 needs a
            ' neighbour at Left 70.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle32_4.Left - 30 = ctrl2.Left And triangle32_4.Top = ctrl2.Top Then

                                        ' The left neighbour's right-side entry must be 3 or 4.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffred becomes row two's first operand for this
                                            ' try.
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            ' The snap had disabled the tile, so the rejection
                                            ' re-enables it.
                                            triangle32_4.Top = triangle32_1.Top
                                            triangle32_4.Left = triangle32_1.Left
                                            triangle32_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next


                    Next
                Next
            End If

            ' Right neighbour: exactly 30 px right at the same Top. A tile at Left 100 needs a
            ' neighbour at Left 130.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle32_4.Left + 30 = ctrl3.Left And triangle32_4.Top = ctrl3.Top Then

                                        ' The right neighbour's left-side entry must be 2 or 4.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' chiffreg becomes row three's first operand for this
                                            ' try.
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            ' A mismatch here cancels the snap and re-enables the
                                            ' tile.
                                            triangle32_4.Top = triangle32_1.Top
                                            triangle32_4.Left = triangle32_1.Left
                                            triangle32_4.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next


                    Next
                Next
            End If
            ' The overlap check repeats for the below placement, or for the raw drop spot if
            ' nothing snapped.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                ' The name test again stops the snapped, disabled tile from
                                ' matching itself.
                                If triangle32_4.Top = ctrl4.Top And triangle32_4.Left = ctrl4.Left And ctrl4.Name <> "triangle32_4" Then
                                    triangle32_4.Enabled = True
                                    triangle32_4.Top = triangle32_1.Top
                                    triangle32_4.Left = triangle32_1.Left
                                    triangle32_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next


                Next
            Next

            ' The form for the below placement: row one pairs chiffre2b with chiffre1h.
            If trg3 = 1 Then

                calcul = New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = 1

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' The larger value leads for subtraction; on a tie chiffre1h goes first.
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    ' A random 1 or 2 picks the multiplication order.
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "x"


                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = ":"

                End If

                ' Row two pairs the left neighbour's chiffre3d with chiffre1g.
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
                        mul = Int(2 * Rnd() + 1)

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

                ' Row three pairs the right neighbour's chiffre4g with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = ":"

                    End If
                End If
                ' Rows whose neighbour did not match are shown as "/" and cannot be answered.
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
                ' A single-row exercise has no total to enter.
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                ' Multiplier prefixes are set for row one and for each filled row of this try.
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

        ' No try snapped and no check exited early, so the tile returns to triangle32_1's
        ' position. It was never disabled on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle32_4.Top = triangle32_1.Top
            triangle32_4.Left = triangle32_1.Left

        End If


        ' This line is reached only when every side check of the successful try passed and the
        ' overlap check found nothing.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then


            ' The running count is shown in compteur; the integer is converted to text on
            ' assignment.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
