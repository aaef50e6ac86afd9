' Handles the mouse release on triangle17_5 inside Panel1. A right-button release swaps it for
' triangle17_6; any other release tries to snap it beside a tile that is already placed
' (disabled). Three placements are tried in turn: to the right of an anchor, to the left of one,
' and above one, and each later search runs only if the earlier ones matched nothing. Colour and
' number lookups go through the argument-free helpers couleur_triangle and chiffrage: they are fed
' through couleur1 and chiffre, and their results are read back through couleur and through
' chiffred, chiffreg or chiffreh. After a snap, further touching neighbours are checked, overlaps
' with placed tiles are refused, a calculseul form is filled with one to three operand pairs, and
' the tile counter goes up; any rejection sends the tile to triangle17_2's position.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Outcomes of a non-right release: either the tile goes back to triangle17_2's position with
    ''' no form, or it stays disabled at its snapped spot, a calculseul form lists its operand
    ''' pairs, and compteurtriangle grows by one. None of the flags, operands or loop names used
    ''' below are declared in this method.
    ''' </summary>
    Private Sub triangle17_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle17_5.MouseUpEvent
        ' Button 2 is the right button, and it swaps this tile for triangle17_6. The handler leaves
        ' afterwards, so the placement checks below do not apply to triangle17_5.
        If e.button = 2 Then
            triangle17_5.Visible = False
            triangle17_6.Visible = True
            ' BringToFront puts the swapped-in tile above its sibling controls so the tiles it
            ' overlaps do not hide it.
            triangle17_6.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only the left button clears _mouseDown; a release with any other non-right button
            ' leaves it as it was but still runs the placement checks.
            _mouseDown = False
        End If
        ' The later tests compare these flags against 1 and 0, so all nine start at 0. trg1, trg2
        ' and trg3 mark a snap in the first, second and third search; trdN and trhN mark an extra
        ' neighbour found after snap N.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the numbers for triangle17_5's own sides. chiffre1g is paired with a
        ' neighbour's d-side number, chiffre1d with a g-side number, and chiffre1b with an h-side
        ' number.
        chiffre1g = 5
        chiffre1d = 2
        chiffre1b = 4


        ' First search: build the names triangle1_2 through triangle61_6 with the even suffixes 2,
        ' 4 and 6, and look for each one among Panel1's controls. A name with no matching control
        ' is skipped. The goal is to place triangle17_5 30 pixels to the right of such a tile.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                ' Every name scans the whole panel, so each search costs 61 × 3 full passes over
                ' Panel1.Controls.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled tiles whose Top is above socle1's Top by more than one
                        ' triangle1_1 height can serve as anchors; tiles sitting lower are
                        ' ignored.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-letter prefix "triangle" and
                            ' keeps the row_column part. For triangle12_4 this gives "12_4", so
                            ' couleur1 becomes "coul12_4d". couleur is tested after the call, so
                            ' couleur1 has to be set before couleur_triangle runs.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window: the tile's top-left corner must lie within 10 pixels,
                            ' inclusive, in both directions of the point 30 pixels right of the
                            ' candidate. Example: a candidate at Left 100, Top 200 and a drop at
                            ' Left 137, Top 195 give 137 − 130 = 7 and 195 − 200 = −5. Both are
                            ' inside the window, so the tile snaps to Left 130, Top 200.
                            If triangle17_5.Top - ctrl.Top <= 10 And triangle17_5.Top - ctrl.Top >= -10 And triangle17_5.Left - (ctrl.Left + 30) <= 10 And triangle17_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour codes 3 or 4 accept this side. Any other code rejects the
                                ' drop at once.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage also takes no arguments. chiffre names the side,
                                    ' and chiffred is read back as the neighbour's number and
                                    ' becomes the first operand pair's partner for chiffre1g.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap copies the anchor's Top and its Left + 30 exactly.
                                    ' The neighbour tests below rely on this, because they use
                                    ' exact equality and no tolerance.
                                    triangle17_5.Top = ctrl.Top
                                    triangle17_5.Left = ctrl.Left + 30
                                    ' The neighbour and overlap searches test Enabled = False, so
                                    ' from here on this tile counts as placed for them too. That
                                    ' is why the overlap check has to exclude it by name.
                                    triangle17_5.Enabled = False
                                    ' The loops keep running after a snap. A later candidate that
                                    ' also falls inside the window, measured from the new
                                    ' position, can move the tile again.
                                    trg1 = 1
                                Else
                                    ' Wrong colour: the tile goes back to where triangle17_2 sits,
                                    ' and the handler ends without opening a form or touching the
                                    ' counter.
                                    triangle17_5.Top = triangle17_2.Top
                                    triangle17_5.Left = triangle17_2.Left

                                    Exit Sub
                                End If
                            End If
                        End If


                    End If

                Next

            Next

        Next
        ' Second step after a right-side snap: look for a placed even-suffixed tile exactly 30
        ' pixels further right at the same Top, which touches the tile's other side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Here the neighbour's g side is tested, so couleur1 ends in "g";
                                ' codes 1 or 4 accept it.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle17_5.Left + 30 = ctrl2.Left And triangle17_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre3g feeds the second operand pair, and trd1
                                        ' switches on the second row of the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A colour clash on this side undoes the snap. The
                                        ' position is reset to triangle17_2's, and Enabled is set
                                        ' back to True because the first search disabled the tile.
                                        triangle17_5.Top = triangle17_2.Top
                                        triangle17_5.Left = triangle17_2.Left
                                        triangle17_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If


                    Next

                Next

            Next
        End If

        ' Third step: a placed even-suffixed tile exactly 53 pixels below with the same Left. Its
        ' h side must have code 2 or 4, and its number goes into chiffre4h for the third row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle17_5.Top + 53 = ctrl3.Top And triangle17_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle17_5.Top = triangle17_2.Top
                                        triangle17_5.Left = triangle17_2.Left
                                        triangle17_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If


                    Next

                Next

            Next
        End If
        ' The overlap check runs whether or not a snap happened. It scans the odd suffixes 1, 3
        ' and 5, and a placed tile other than triangle17_5 at exactly the same Top and Left
        ' rejects the drop. Without the name test, a snapped triangle17_5 (odd suffix, disabled,
        ' same position) would match itself.
        For h = 1 To 61

            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle17_5.Top = ctrl4.Top And triangle17_5.Left = ctrl4.Left And ctrl4.Name <> "triangle17_5" Then
                                triangle17_5.Enabled = True
                                triangle17_5.Top = triangle17_2.Top
                                triangle17_5.Left = triangle17_2.Left
                                triangle17_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If


                Next

            Next

        Next
        ' After a right-side snap, a new calculseul form is created and shown, and its labels are
        ' filled from the operand pairs. operation selects the sign: 1 gives "+", 2 gives "-", 3
        ' gives "x" and 4 gives ":". For any other value this code writes nothing to the row.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()

            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g

                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" the larger number goes first. Example: when chiffre2d is 3 and chiffre1g
                ' is 5, the form shows 5 then 3. Equal values take the Else branch, which shows
                ' the same pair.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For "x" the order is random. Randomize reseeds from the system timer, and Rnd
                ' returns a value from 0 up to, but not including, 1. Int(2 * Rnd() + 1) is
                ' therefore 1 or 2, each about half the time.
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
                ' Division also puts the larger number first, so the first label never holds the
                ' smaller operand.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' The second row pairs the right-hand neighbour's chiffre3g with chiffre1d, under the
            ' same per-operation ordering as the first row.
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
            ' The third row pairs the lower neighbour's chiffre4h with chiffre1b, under the same
            ' rules.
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
                    mul = Int((2 * Rnd()) + 1)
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
            ' A row with no matched neighbour gets "/" in its operand and result labels, and its
            ' result box is disabled.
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
            ' The total box is disabled only when neither extra row exists, that is, when the form
            ' holds a single pair.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the operand labels of each filled row get nombrechiffre
            ' followed by " x" as a prefix. Rows left at "/" get no prefix.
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


        ' Second search, run only when the first matched nothing: place triangle17_5 30 pixels to
        ' the left of a placed tile whose g side has code 1 or 4. The window is the same ±10
        ' pixels, centred on ctrl.Left − 30 and ctrl.Top. Example: a candidate at Left 100, Top
        ' 200 accepts a drop at Left 75, Top 208 (offsets 5 and 8) and snaps it to Left 70, Top
        ' 200.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle17_5.Top - ctrl.Top <= 10 And triangle17_5.Top - ctrl.Top >= -10 And triangle17_5.Left - (ctrl.Left - 30) <= 10 And triangle17_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        chiffre2g = chiffreg
                                        ' The exact offset is copied again, so the exact-equality
                                        ' neighbour tests below can line up.
                                        triangle17_5.Top = ctrl.Top
                                        triangle17_5.Left = ctrl.Left - 30
                                        triangle17_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this branch and is not read in
                                        ' this method.
                                        gauche = 1
                                    Else
                                        ' A wrong g-side colour on the anchor rejects the drop, as
                                        ' in the first search.
                                        triangle17_5.Top = triangle17_2.Top
                                        triangle17_5.Left = triangle17_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If


                        End If

                    Next

                Next

            Next
            ' With the tile now left of its anchor, its other side is checked for a placed tile
            ' exactly 30 pixels further left. That tile's d side must have code 3 or 4, and it
            ' supplies chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle17_5.Left - 30 = ctrl2.Left And triangle17_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle17_5.Top = triangle17_2.Top
                                            triangle17_5.Left = triangle17_2.Left
                                            triangle17_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If


                        Next

                    Next

                Next
            End If

            ' This is the same below-neighbour test as after the first search: 53 pixels down,
            ' same Left, h code 2 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle17_5.Top + 53 = ctrl3.Top And triangle17_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle17_5.Top = triangle17_2.Top
                                            triangle17_5.Left = triangle17_2.Left
                                            triangle17_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If


                        Next

                    Next

                Next
            End If
            ' The overlap check is repeated for the position the second search produced, with the
            ' same rules and the same self-exclusion by name.
            For h = 1 To 61

                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle17_5.Top = ctrl4.Top And triangle17_5.Left = ctrl4.Left And ctrl4.Name <> "triangle17_5" Then
                                    triangle17_5.Enabled = True
                                    triangle17_5.Top = triangle17_2.Top
                                    triangle17_5.Left = triangle17_2.Left
                                    triangle17_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If


                    Next

                Next

            Next
            ' Form for the second search: chiffre2g pairs with chiffre1d in the first row,
            ' chiffre3d with chiffre1g in the second, and chiffre4h with chiffre1b in the third.
            ' The sign and ordering rules are the same as in the first form.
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
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If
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
        ' Third search, run only when neither side placement matched: put triangle17_5 53 pixels
        ' above a placed tile whose h side has code 2 or 4. Example: a candidate at Left 100, Top
        ' 300 and a drop at Left 96, Top 250 give 250 − 300 + 53 = 3 and 96 − 100 = −4. Both are
        ' within 10, so the tile moves to Left 100, Top 247.
        If trg1 = 0 And trg2 = 0 Then


            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle17_5.Top - ctrl.Top + 53 <= 10 And triangle17_5.Top - ctrl.Top + 53 >= -10 And triangle17_5.Left - ctrl.Left <= 10 And triangle17_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        ' Subtracting 53 seats the tile directly above its anchor
                                        ' with the same Left.
                                        triangle17_5.Top = ctrl.Top - 53
                                        triangle17_5.Left = ctrl.Left
                                        triangle17_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A wrong h-side colour rejects the drop the same way as
                                        ' in the other searches.
                                        triangle17_5.Top = triangle17_2.Top
                                        triangle17_5.Left = triangle17_2.Left

                                        Exit Sub
                                    End If
                                End If
                            End If


                        End If

                    Next

                Next

            Next
            ' After the third search, a placed tile exactly 30 pixels to the left at the same Top
            ' is tested on its d side (code 3 or 4), which gives chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle17_5.Left - 30 = ctrl2.Left And triangle17_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle17_5.Top = triangle17_2.Top
                                            triangle17_5.Left = triangle17_2.Left
                                            triangle17_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If


                        Next

                    Next

                Next
            End If

            ' Next, a placed tile exactly 30 pixels to the right at the same Top is tested on its
            ' g side (code 1 or 4); a match here also sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle17_5.Left + 30 = ctrl3.Left And triangle17_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle17_5.Top = triangle17_2.Top
                                            triangle17_5.Left = triangle17_2.Left
                                            triangle17_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If


                        Next

                    Next

                Next
            End If
            ' The overlap check runs once more for the third search's position.
            For h = 1 To 61

                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle17_5.Top = ctrl4.Top And triangle17_5.Left = ctrl4.Left And ctrl4.Name <> "triangle17_5" Then
                                    triangle17_5.Enabled = True
                                    triangle17_5.Top = triangle17_2.Top
                                    triangle17_5.Left = triangle17_2.Left
                                    triangle17_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If


                    Next

                Next

            Next
            ' Form for the third search: chiffre2h pairs with chiffre1b in the first row and
            ' chiffre3d with chiffre1g in the second. The operation rules are the same as in the
            ' other two forms.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b

                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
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
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If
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

        ' Each later search runs only while the earlier flags are 0, so at most one of trg1, trg2
        ' and trg3 is 1. A successful drop therefore opens one form and adds exactly one to
        ' compteurtriangle, which compteur then displays.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' When no search found an anchor, the tile returns to triangle17_2's position. Enabled is
        ' left as it is, because no search in this call disabled the tile.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle17_5.Top = triangle17_2.Top
            triangle17_5.Left = triangle17_2.Left
        End If
    End Sub

End Class
