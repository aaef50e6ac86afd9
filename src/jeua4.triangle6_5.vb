' Handles the release of the triangle piece triangle6_5 on Panel1. A right-button release swaps it
' for triangle6_6; any other release tries to fit it against pieces already placed. It tries three
' cases in turn: the piece to the right of a neighbour, to its left, then on top of it. Each case
' snaps the piece on a near match, but only if couleur_triangle, fed the neighbour's edge name
' through the shared couleur1 field, leaves an accepted value in couleur. Once snapped, the
' remaining sides are checked at exact positions, and edge numbers obtained through chiffre and
' chiffrage are paired with this piece's own numbers. A successful fit opens a new calculseul form
' with up to three operations chosen by the shared operation value and increments the placement
' counter; any failed check sends the piece back to triangle6_2's position and leaves early.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Only button value 2 takes the swap path. Value 1 also clears _mouseDown, and any other
    ''' button value still runs every placement check below.
    ''' </summary>
    Private Sub triangle6_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle6_5.MouseUpEvent
        ' Button 2 swaps this piece for triangle6_6 and brings that one to the front. The placement
        ' checks below do not run for triangle6_5.
        If e.button = 2 Then
            triangle6_5.Visible = False
            triangle6_6.Visible = True
            triangle6_6.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Each release starts with all nine fit flags at zero. trg1, trg2 and trg3 record which of
        ' the three cases snapped the piece, and the trd and trh flags record whether a second and
        ' a third side also matched. The form code and the counter update read these flags, so
        ' without this reset a value left by an earlier release would carry over.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own edge numbers, the fixed partner of every pairing below.
        ' chiffre1g pairs with a neighbour on its left, chiffre1d with one on its right, and
        ' chiffre1b with one below it.
        chiffre1g = 8
        chiffre1d = 5
        chiffre1b = 8
        '-------------------------------------------------------------Partie code Gauche----------------------------------------------
        For a = 1 To 61
            ' First case: a placed neighbour lying just left of the piece. The two loops build 61
            ' x 3 = 183 candidate names, triangle1_2 through triangle61_6, with only 2, 4 or 6 as
            ' the second number. Each name is compared against every control in Panel1, so a name
            ' with no matching control is simply passed over, and triangle6_5 itself is never a
            ' candidate here.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' This handler treats a disabled control as a placed piece, and it
                        ' disables triangle6_5 itself when it snaps. Only the first-neighbour
                        ' scans add the height test: a candidate counts only if its Top lies more
                        ' than one triangle1_1 height above socle1's Top. For example, with
                        ' socle1.Top = 400 and a height of 50, only Tops below 350 qualify.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 skips the eight letters of "triangle", so
                            ' triangle12_4 yields "12_4" and couleur1 becomes "coul12_4d". The
                            ' trailing letter names the neighbour's edge that faces the piece in
                            ' this case.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur_triangle receives its input only through the shared couleur1
                            ' field, and the following test reads couleur, so couleur1 must be
                            ' assigned before this call.
                            Call couleur_triangle()
                            ' The piece must lie within 10 pixels, in both directions, of the spot
                            ' 30 pixels right of the neighbour. Example: a neighbour at Left 100,
                            ' Top 200 and a piece dropped at Left 135, Top 195 give 135 - 130 = 5
                            ' and 195 - 200 = -5. Both fall inside -10..10, so this counts as a
                            ' near match.
                            If triangle6_5.Top - ctrl.Top <= 10 And triangle6_5.Top - ctrl.Top >= -10 And triangle6_5.Left - (ctrl.Left + 30) <= 10 And triangle6_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Across all sides, couleur 4 is accepted on any edge, while 3
                                ' matches only a d edge, 1 only a g edge and 2 only an h edge.
                                ' Here the d edge needs 3 or 4.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage is driven through the shared chiffre name, built
                                    ' the same way as couleur1. Its value is then taken from
                                    ' chiffred and kept in chiffre2d, which becomes the
                                    ' neighbour's operand in row 1 of the form.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping sets the exact coordinates that the later
                                    ' exact-equality tests (Left + 30, Top + 53) depend on.
                                    ' Disabling the piece marks it as placed.
                                    triangle6_5.Top = ctrl.Top
                                    triangle6_5.Left = ctrl.Left + 30
                                    triangle6_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A near match with an unaccepted colour sends the piece back
                                    ' to triangle6_2's position and ends the handler, so no form
                                    ' opens and the counter stays unchanged.
                                    triangle6_5.Top = triangle6_2.Top
                                    triangle6_5.Left = triangle6_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next b
        Next a
        ' Second side, checked only after the first case snapped. Because the piece now sits at
        ' exact coordinates, a neighbour on its right must sit exactly 30 pixels further right at
        ' the same Top; no tolerance is applied.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' For a right-hand neighbour the g edge faces the piece; couleur 1
                                ' or 4 accepts it, and its number is kept in chiffre3g for row 2.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                Call couleur_triangle()
                                If triangle6_5.Left + 30 = ctrl2.Left And triangle6_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatching neighbour undoes the placement. The piece
                                        ' returns to triangle6_2's position and is re-enabled, so
                                        ' it no longer counts as placed, and the handler exits
                                        ' before any form is created.
                                        triangle6_5.Top = triangle6_2.Top
                                        triangle6_5.Left = triangle6_2.Left
                                        triangle6_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next d
            Next c
        End If
        ' Third side: a neighbour whose Top is exactly 53 pixels greater than the piece's Top at
        ' the same Left. Its h edge is checked with couleur 2 or 4, and its number goes to
        ' chiffre4h for row 3.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                Call couleur_triangle()
                                If triangle6_5.Top + 53 = ctrl3.Top And triangle6_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle6_5.Top = triangle6_2.Top
                                        triangle6_5.Left = triangle6_2.Left
                                        triangle6_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next g

            Next f

        End If
        '-------------------------------------------------------------Partie code Haut------------------------------------------------
        For h = 1 To 61
            ' Overlap check, run whether or not the piece snapped. It scans the names with 1, 3 or
            ' 5 as the second number, triangle1_1 through triangle61_5, for another disabled piece
            ' at exactly the same Top and Left. A collision rejects the drop even when the edge
            ' checks passed, because this runs before the form is shown and before the counter is
            ' updated.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle6_5 itself is one of the scanned names, and once snapped it
                            ' is disabled at its own position. Without the name test it would
                            ' always collide with itself.
                            If triangle6_5.Top = ctrl4.Top And triangle6_5.Left = ctrl4.Left And ctrl4.Name <> "triangle6_5" Then

                                triangle6_5.Enabled = True
                                triangle6_5.Top = triangle6_2.Top
                                triangle6_5.Left = triangle6_2.Left
                                triangle6_5.Enabled = True
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next i
        Next h
        ' Builds the result form for the first case. A new calculseul is created and shown on each
        ' successful fit. Row 1 (chiffre1, signe1, chiffre2) comes from the left neighbour, row 2
        ' from the right neighbour if trd1 is set, and row 3 from the neighbour below if trh1 is
        ' set. If operation is outside 1 to 4, this code writes none of the operand or sign texts.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' operation selects the arithmetic: 1 addition, 2 subtraction, 3 multiplication, 4
            ' division (shown as ":"). For addition the neighbour's number is always written
            ' first.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, so the difference is never
                ' negative. For example, chiffre2d = 3 with chiffre1g = 8 shows 8 - 3. On a tie
                ' the piece's own number is written first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the order is random. Randomize reseeds Rnd from the system
                ' timer, and Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and
                ' Int truncates it to 1 or 2. A result of 1 puts the neighbour's number first; the
                ' order never changes the product.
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
                ' Division uses the same larger-first rule as subtraction, so chiffre2d = 2 and
                ' chiffre1g = 8 are shown as 8 : 2.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row 2 applies the same four rules to the right-hand neighbour's chiffre3g and this
            ' piece's chiffre1d.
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
            ' Row 3 applies them to chiffre4h from the neighbour below and this piece's chiffre1b.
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
            ' Unused rows are filled with "/" and their result box is disabled, so the form only
            ' asks for results on sides that actually touch.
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
            ' total is disabled only when neither extra side matched. With one extra row, for
            ' example trd1 = 1 and trh1 = 0, it stays enabled alongside row 1.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of each used row get nombrechiffre followed
            ' by " x"; for example, nombrechiffre = 3 gives "3 x". m1 and m2 belong to row 1 and
            ' are always set here, while m3 to m6 are set only for rows whose side matched.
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
        '-------------------------------------------------------------Partie code Droit-----------------------------------------------
        If trg1 = 0 Then
            ' Second case, tried only when the first found nothing: the piece fits just left of a
            ' placed neighbour. It must lie within 10 pixels of the spot 30 pixels left of the
            ' neighbour, and that neighbour's g edge must give couleur 1 or 4.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                Call couleur_triangle()
                                ' Example: a neighbour at Left 200, Top 100 and a piece released
                                ' at Left 178, Top 104 give 178 - 170 = 8 and 104 - 100 = 4. Both
                                ' are within 10, so the piece snaps to Left 170, Top 100.
                                If triangle6_5.Top - ctrl.Top <= 10 And triangle6_5.Top - ctrl.Top >= -10 And triangle6_5.Left - (ctrl.Left - 30) <= 10 And triangle6_5.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        Call chiffrage()
                                        ' The right-hand neighbour's number becomes row 1's
                                        ' operand and is later paired with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle6_5.Top = ctrl.Top
                                        triangle6_5.Left = ctrl.Left - 30
                                        triangle6_5.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' As in the first case, a near match with the wrong colour
                                        ' sends the piece back to triangle6_2's position and exits
                                        ' before any form or counter change.
                                        triangle6_5.Top = triangle6_2.Top
                                        triangle6_5.Left = triangle6_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next b
            Next a
            ' With the piece snapped, the other horizontal neighbour must sit exactly 30 pixels to
            ' its left. Its d edge is checked with couleur 3 or 4, and its number goes to
            ' chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()
                                    If triangle6_5.Left - 30 = ctrl2.Left And triangle6_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A mismatch here re-enables the piece after returning
                                            ' it, so it is no longer treated as placed.
                                            triangle6_5.Top = triangle6_2.Top
                                            triangle6_5.Left = triangle6_2.Left
                                            triangle6_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next d
                Next c
            End If
            ' The neighbour below is checked exactly as in the first case, reusing chiffre4h and
            ' setting trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    Call couleur_triangle()
                                    If triangle6_5.Top + 53 = ctrl3.Top And triangle6_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle6_5.Top = triangle6_2.Top
                                            triangle6_5.Left = triangle6_2.Left
                                            triangle6_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next g
                Next f
            End If
            ' Same overlap scan as in the first case. It runs here whenever the first case did not
            ' snap, even if this case found nothing either.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle6_5.Top = ctrl4.Top And triangle6_5.Left = ctrl4.Left And ctrl4.Name <> "triangle6_5" Then

                                    triangle6_5.Enabled = True
                                    triangle6_5.Top = triangle6_2.Top
                                    triangle6_5.Left = triangle6_2.Left
                                    triangle6_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h

            ' The form follows the first case's rules, but row 1 pairs the right-hand neighbour's
            ' chiffre2g with chiffre1d and row 2 pairs chiffre3d with chiffre1g. This way the
            ' piece's own number always comes from the side that touches.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 9 and chiffre1d = 5 fill row 1 as 9 - 5, while
                    ' chiffre2g = 4 gives 5 - 4.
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
                ' Row 2 comes from the left-hand neighbour found after snapping.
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
                ' Row 3 comes from the neighbour below and is identical to the first case.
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
                ' Rows whose side did not match are blanked with "/", and total is disabled when
                ' both extra rows are unused.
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
                ' The multiplier prefixes follow the trd2 and trh2 flags in the same way.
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
        '-------------------------------------------------------------Partie code Bas-------------------------------------------------
        If trg1 = 0 And trg2 = 0 Then
            ' Third case, tried only when neither horizontal case snapped: the piece sits on top
            ' of a placed neighbour. That neighbour's h edge must give couleur 2 or 4, and its
            ' number goes to chiffre2h.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                Call couleur_triangle()
                                ' Adding 53 to the vertical gap makes the test pass when the
                                ' piece's Top is within 10 of the neighbour's Top minus 53.
                                ' Example: a neighbour at Top 300 and a piece at Top 240 give 240
                                ' - 300 + 53 = -7, which is a match, so the piece snaps to Top 247
                                ' at the neighbour's Left.
                                If triangle6_5.Top - ctrl.Top + 53 <= 10 And triangle6_5.Top - ctrl.Top + 53 >= -10 And triangle6_5.Left - ctrl.Left <= 10 And triangle6_5.Left - ctrl.Left >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        Call chiffrage()
                                        chiffre2h = chiffreh
                                        triangle6_5.Top = ctrl.Top - 53
                                        triangle6_5.Left = ctrl.Left
                                        triangle6_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A near match with the wrong colour returns the piece and
                                        ' exits, as in the other cases.
                                        triangle6_5.Top = triangle6_2.Top
                                        triangle6_5.Left = triangle6_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next b
            Next a
            ' After snapping, a neighbour exactly 30 pixels to the left whose d edge gives couleur
            ' 3 or 4 supplies chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()
                                    If triangle6_5.Left - 30 = ctrl2.Left And triangle6_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            ' Any mismatch on the later sides returns and
                                            ' re-enables the piece before exiting.
                                            triangle6_5.Top = triangle6_2.Top
                                            triangle6_5.Left = triangle6_2.Left
                                            triangle6_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next d
                Next c
            End If
            ' A neighbour exactly 30 pixels to the right is tested on its g edge with couleur 1 or
            ' 4, and the value read afterwards is stored in chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    Call couleur_triangle()
                                    If triangle6_5.Left + 30 = ctrl3.Left And triangle6_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle6_5.Top = triangle6_2.Top
                                            triangle6_5.Left = triangle6_2.Left
                                            triangle6_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next g
                Next f
            End If
            ' Same overlap scan as before, reached only when neither horizontal case snapped.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle6_5.Top = ctrl4.Top And triangle6_5.Left = ctrl4.Left And ctrl4.Name <> "triangle6_5" Then

                                    triangle6_5.Enabled = True
                                    triangle6_5.Top = triangle6_2.Top
                                    triangle6_5.Left = triangle6_2.Left
                                    triangle6_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h
            ' Row 1 pairs chiffre2h from the neighbour below with chiffre1b. Row 2 uses chiffre3d
            ' and chiffre1g under trd3, and row 3 uses chiffre4h and chiffre1b under trh3.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example for subtraction: chiffre2h = 6 with chiffre1b = 8 shows 8 - 6.
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' As elsewhere, mul is 1 or 2 and decides only the order of the two factors.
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
                ' Unused rows are blanked with "/", and total is disabled when neither extra row
                ' is used.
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
                ' The multiplier prefixes follow trd3 and trh3, with m1 and m2 always set when
                ' chiffremultiple is 1.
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
        '-----------------------------------------------------------addition------------------------------------------------------------
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' Reached only when no case snapped, because every rejection exits the handler
            ' earlier. A drop near no placed piece sends the piece back to triangle6_2's position.
            triangle6_5.Top = triangle6_2.Top
            triangle6_5.Left = triangle6_2.Left
        End If
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' compteurtriangle grows by exactly one per accepted release, however many sides
            ' matched, since at most one of trg1, trg2 and trg3 can be set. compteur then shows
            ' the new value; rejected drops never reach this point.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
