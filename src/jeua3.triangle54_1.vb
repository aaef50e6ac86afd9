' Handles a mouse-button release over the draggable piece triangle54_1 on Panel1. The right button
' swaps the piece for its twin triangle54_2; any other button tries to lock it beside or above a
' piece already placed. Three attachment searches run in turn (right of a piece, left of a piece,
' above a piece), and each later search runs only when the earlier ones snapped nothing, so at
' most one calculseul form opens per drop. Each search scans controls named
' triangle<1-61>_<2,4,6>, reads a side code through couleur1/couleur_triangle/couleur and a number
' through chiffre/chiffrage, and rejects a bad fit by moving the piece to triangle54_2's position.
' A successful placement fills the form's operand and sign labels according to the shared
' operation mode and adds one to the on-screen counter.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every value this handler reads or writes besides e (the tr flags, chiffre numbers, couleur,
    ''' operation, mul, gauche, the counter) lives outside the method, so its behaviour depends on
    ''' those shared fields and they stay set after it returns.
    ''' </summary>
    Private Sub triangle54_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle54_1.MouseUpEvent
        ' Button 2 is the right button: it hides this piece and shows its twin triangle54_2 in
        ' front. The code below then runs for the left-button release but not for this one.
        If e.button = 2 Then
            triangle54_1.Visible = False
            triangle54_2.Visible = True
            triangle54_2.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown; a release of any button other than 1 or 2
        ' still runs all the snapping logic below but leaves _mouseDown as it was.
        If e.button = 1 Then _mouseDown = False


        ' trgN becomes 1 when attachment case N snaps the piece (1 right of a piece, 2 left of
        ' one, 3 above one); trdN and trhN then mark a second neighbour beside it and a third
        ' below it. These are not locals, so without this reset a previous drop's flags would
        ' reach the checks and form filling below.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' Fixed numbers on this piece's own sides, each used as the second operand of a row:
        ' chiffre1g pairs with a touching piece's d number, chiffre1d with a g number, and
        ' chiffre1b with an h number from the piece below or above.
        chiffre1g = 2
        chiffre1d = 3
        chiffre1b = 9

        ' One form variable per attachment case; because the left case runs only when trg1 is 0
        ' and the above case only when trg1 and trg2 are both 0, at most one of these is ever
        ' created and shown.
        Dim f1 As calculseul
        Dim f2 As calculseul
        Dim f3 As calculseul

        '************************************************************************************************************************************************************************************************triangle droit

        For a = 1 To 61
            ' Candidate names run from triangle1_2 to triangle61_6 with even suffixes 2, 4 and 6
            ' only; odd-suffixed names are used just by the overlap check further down. Each name
            ' is compared with every control in Panel1, so each pass does 183 name lookups over
            ' the whole panel.
            For b = 2 To 6 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString

                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as places to attach to, the same state this
                        ' handler puts triangle54_1 into when it snaps; the control's Top must
                        ' also be less than socle1.Top minus triangle1_1's height.
                        If (ctrl.Enabled = False) And (ctrl.Top < socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight-letter prefix "triangle", so the
                            ' name triangle12_4 gives couleur1 = "coul12_4d"; a length of 12
                            ' simply takes the rest of the name. couleur is tested right after
                            ' couleur_triangle runs, so this decision rests on whatever that call
                            ' leaves in couleur.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' The target spot is 30 pixels right of the control at the same Top,
                            ' with up to 10 pixels of slack each way. Example: a control at Left
                            ' 100, Top 200 and the piece at Left 127, Top 205 give differences of
                            ' -3 and 5, so the piece snaps to Left 130, Top 200.
                            If (triangle54_1.Top - ctrl.Top <= 10) And (triangle54_1.Top - ctrl.Top >= -10) And (triangle54_1.Left - (ctrl.Left + 30) <= 10) And (triangle54_1.Left - (ctrl.Left + 30) >= -10) Then
                                ' On the d side codes 1 to 4 accept the drop. Any other code
                                ' rejects it: the piece goes back to triangle54_2's position and
                                ' the handler ends at once, so no form opens and the counter is
                                ' unchanged.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' The same key is passed to chiffrage through chiffre, and
                                    ' chiffred is read afterwards as the touched piece's number
                                    ' for the form's first row.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap sets exact coordinates because the neighbour checks
                                    ' below compare positions by equality. Disabling the piece
                                    ' marks it as placed, the same state the scans use to find
                                    ' attached pieces.
                                    triangle54_1.Top = ctrl.Top
                                    triangle54_1.Left = ctrl.Left + 30
                                    triangle54_1.Enabled = False
                                    trg1 = 1
                                Else
                                    triangle54_1.Top = triangle54_2.Top
                                    triangle54_1.Left = triangle54_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' This pass runs only after a right-case snap. It looks for a second locked piece touching
        ' the new position, whose number feeds the form's second row.
        If (trg1 = 1) Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If (ctrl2.Enabled = False) Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' The match must be exact: a piece 30 pixels further right at the
                                ' same Top. Example: snapped at Left 130, Top 200, it matches a
                                ' locked piece at Left 160, Top 200, whose g side faces this
                                ' piece.
                                If (triangle54_1.Left + 30 = ctrl2.Left) And (triangle54_1.Top = ctrl2.Top) Then
                                    ' The g side accepts only codes 3 or 4. A mismatch undoes the
                                    ' whole placement, and Enabled is set back to True because the
                                    ' snap had disabled the piece.
                                    If (couleur = 3 Or couleur = 4) Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffreg, read after chiffrage, becomes the first
                                        ' operand of the second row; trd1 switches that row on.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle54_1.Top = triangle54_2.Top
                                        triangle54_1.Left = triangle54_2.Left
                                        triangle54_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If

                    Next
                Next
            Next





        End If

        ' This pass looks for a locked piece directly below: same Left and a Top exactly 53
        ' greater, read on its h side, where codes 1 or 4 accept. Example: snapped at Left 130,
        ' Top 200, it matches a piece at Left 130, Top 253.
        If (trg1 = 1) Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                couleur_triangle()
                                If (triangle54_1.Top + 53 = ctrl3.Top) And (triangle54_1.Left = ctrl3.Left) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle54_1.Top = triangle54_2.Top
                                        triangle54_1.Left = triangle54_2.Left
                                        triangle54_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' This overlap check runs even when no snap happened. If any other locked piece with an
        ' odd suffix 1, 3 or 5 sits at exactly the same Top and Left, the spot is taken and the
        ' drop is undone. triangle54_1 is excluded by name because it carries an odd suffix and,
        ' once snapped, is itself disabled at that spot, so it would always match itself.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If (triangle54_1.Top = ctrl4.Top) And (triangle54_1.Left = ctrl4.Left) And ctrl4.Name <> "triangle54_1" Then
                                triangle54_1.Enabled = True
                                triangle54_1.Top = triangle54_2.Top
                                triangle54_1.Left = triangle54_2.Left
                                triangle54_1.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The form opens only for a right-case snap that got past every rejection above, since
        ' each rejection leaves through Exit Sub.
        If (trg1 = 1) Then
            f1 = New calculseul

            ' The form is shown before its labels are set, so the Text assignments below change a
            ' form that is already on screen.
            f1.Show()

            ' operation picks the sign: 1 "+", 2 "-", 3 "x", 4 ":". The first row always pairs the
            ' touched piece's d number (chiffre2d) with this piece's chiffre1g. Any other
            ' operation value leaves the row's labels as the form was created.
            If (operation = 1) Then
                f1.chiffre1.Text = chiffre2d
                f1.chiffre2.Text = chiffre1g
                f1.signe1.Text = "+"
            ElseIf (operation = 2) Then
                ' Subtraction puts the larger number first. Example: chiffre2d 5 and chiffre1g 2
                ' show 5 - 2, while chiffre2d 1 shows 2 - 1. On a tie the Else branch puts
                ' chiffre1g first, which reads the same.
                If (chiffre2d > chiffre1g) Then
                    f1.chiffre1.Text = chiffre2d
                    f1.chiffre2.Text = chiffre1g
                Else
                    f1.chiffre1.Text = chiffre1g
                    f1.chiffre2.Text = chiffre2d
                End If

                f1.signe1.Text = "-"
            ElseIf (operation = 3) Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal chance. That value only picks which operand is shown first.
                ' Randomize reseeds from the system timer before each draw.
                mul = Int((2 * Rnd()) + 1)

                If (mul = 1) Then
                    f1.chiffre1.Text = chiffre2d
                    f1.chiffre2.Text = chiffre1g
                Else
                    f1.chiffre1.Text = chiffre1g
                    f1.chiffre2.Text = chiffre2d
                End If

                f1.signe1.Text = "x"

            ElseIf (operation = 4) Then
                ' Division orders the operands like subtraction: the larger one first, and
                ' chiffre1g first on a tie.
                If (chiffre2d > chiffre1g) Then
                    f1.chiffre1.Text = chiffre2d
                    f1.chiffre2.Text = chiffre1g
                Else
                    f1.chiffre1.Text = chiffre1g
                    f1.chiffre2.Text = chiffre2d
                End If

                f1.signe1.Text = ":"
            End If

            ' The second row is filled only when a right neighbour was found. It pairs that
            ' neighbour's g number (chiffre3g) with this piece's chiffre1d under the same
            ' operation rules as the first row.
            If (trd1 = 1) Then
                If (operation = 1) Then
                    f1.chiffre3.Text = chiffre3g
                    f1.chiffre4.Text = chiffre1d
                    f1.signe2.Text = "+"
                ElseIf (operation = 2) Then
                    If (chiffre3g > chiffre1d) Then
                        f1.chiffre3.Text = chiffre3g
                        f1.chiffre4.Text = chiffre1d
                    Else
                        f1.chiffre3.Text = chiffre1d
                        f1.chiffre4.Text = chiffre3g
                    End If

                    f1.signe2.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    ' This draw is independent of the first row's, so the two rows can show their
                    ' operands in different orders.
                    mul = Int((2 * Rnd()) + 1)

                    If (mul = 1) Then
                        f1.chiffre3.Text = chiffre3g
                        f1.chiffre4.Text = chiffre1d
                    Else
                        f1.chiffre3.Text = chiffre1d
                        f1.chiffre4.Text = chiffre3g
                    End If

                    f1.signe2.Text = "x"


                ElseIf (operation = 4) Then
                    If (chiffre3g > chiffre1d) Then
                        f1.chiffre3.Text = chiffre3g
                        f1.chiffre4.Text = chiffre1d
                    Else
                        f1.chiffre3.Text = chiffre1d
                        f1.chiffre4.Text = chiffre3g
                    End If

                    f1.signe2.Text = ":"
                End If
            End If

            ' The third row is filled only when a piece below was found, pairing its h number
            ' (chiffre4h) with chiffre1b.
            If (trh1 = 1) Then
                If (operation = 1) Then
                    f1.chiffre5.Text = chiffre4h
                    f1.chiffre6.Text = chiffre1b
                    f1.signe3.Text = "+"
                ElseIf (operation = 2) Then
                    If (chiffre4h > chiffre1b) Then
                        f1.chiffre5.Text = chiffre4h
                        f1.chiffre6.Text = chiffre1b
                    Else
                        f1.chiffre5.Text = chiffre1b
                        f1.chiffre6.Text = chiffre4h
                    End If

                    f1.signe3.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If (mul = 1) Then
                        f1.chiffre5.Text = chiffre4h
                        f1.chiffre6.Text = chiffre1b
                    Else
                        f1.chiffre5.Text = chiffre1b
                        f1.chiffre6.Text = chiffre4h
                    End If

                    f1.signe3.Text = "x"


                ElseIf (operation = 4) Then
                    If (chiffre4h > chiffre1b) Then
                        f1.chiffre5.Text = chiffre4h
                        f1.chiffre6.Text = chiffre1b
                    Else
                        f1.chiffre5.Text = chiffre1b
                        f1.chiffre6.Text = chiffre4h
                    End If

                    f1.signe3.Text = ":"
                End If

            End If

            ' A row with no neighbour shows "/" in both operands and in its result box. The result
            ' box is also disabled so nothing can be typed there.
            If (trd1 = 0) Then
                f1.chiffre3.Text = "/"
                f1.chiffre4.Text = "/"
                f1.resultat2.Text = "/"
                f1.resultat2.Enabled = False
            End If

            If (trh1 = 0) Then
                f1.chiffre5.Text = "/"
                f1.chiffre6.Text = "/"
                f1.resultat3.Text = "/"
                f1.resultat3.Enabled = False
            End If


            ' When neither extra row is in use, the total box is blanked and disabled as well.
            If (trd1 = 0 And trh1 = 0) Then
                f1.total.Text = "/"
                f1.total.Enabled = False
            End If
            ' With chiffremultiple set to 1, each active operand label gets the prefix
            ' nombrechiffre followed by " x"; for example, nombrechiffre 3 makes m1 read "3 x".
            ' The m labels of rows switched off above are not touched.
            If (chiffremultiple = 1) Then
                f1.m1.Text = nombrechiffre & " x"
                f1.m2.Text = nombrechiffre & " x"

                If (trd1 = 1) Then
                    f1.m3.Text = nombrechiffre & " x"
                    f1.m4.Text = nombrechiffre & " x"
                End If


                If (trh1 = 1) Then
                    f1.m5.Text = nombrechiffre & " x"
                    f1.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If

        '************************************************************************************************************************************************************************************************triangle gauche

        If (trg1 = 0) Then
            ' Left case, tried only when the right case snapped nothing. It uses the same scan and
            ' the same 10-pixel tolerance, but the target spot is 30 pixels left of the control.
            ' The control's g side is read, and codes 3 or 4 accept.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If (ctrl.Enabled = False) And (ctrl.Top < socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                If (triangle54_1.Top - ctrl.Top <= 10) And (triangle54_1.Top - ctrl.Top >= -10) And (triangle54_1.Left - (ctrl.Left - 30) <= 10) And (triangle54_1.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle54_1.Top = ctrl.Top
                                        triangle54_1.Left = ctrl.Left - 30
                                        triangle54_1.Enabled = False
                                        trg2 = 1
                                        ' gauche records a left-side attachment. This handler only
                                        ' ever sets it to 1 and never resets it.
                                        gauche = 1
                                    Else
                                        triangle54_1.Top = triangle54_2.Top
                                        triangle54_1.Left = triangle54_2.Left
                                        Exit Sub
                                    End If

                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' After a left snap, this pass looks for a locked piece exactly 30 pixels further left
            ' at the same Top. It is read on its d side, where codes 1 to 4 accept, and it fills
            ' chiffre3d and trd2 for the second row.
            If (trg2 = 1) Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If (ctrl2.Enabled = False) Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle54_1.Left - 30 = ctrl2.Left) And (triangle54_1.Top = ctrl2.Top) Then
                                        If (couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4) Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle54_1.Top = triangle54_2.Top
                                            triangle54_1.Left = triangle54_2.Left
                                            triangle54_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If


            ' This is the same below-check as in the right case: same Left, Top exactly 53
            ' greater, h side with codes 1 or 4. It sets trh2.
            If (trg2 = 1) Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"
                                    couleur_triangle()
                                    If (triangle54_1.Top + 53 = ctrl3.Top) And (triangle54_1.Left = ctrl3.Left) Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle54_1.Top = triangle54_2.Top
                                            triangle54_1.Left = triangle54_2.Left
                                            triangle54_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next

            End If
            ' This is the same odd-suffix overlap check as in the right case. It runs whether or
            ' not the left case snapped.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle54_1.Top = ctrl4.Top) And (triangle54_1.Left = ctrl4.Left) And ctrl4.Name <> "triangle54_1" Then
                                    triangle54_1.Enabled = True
                                    triangle54_1.Top = triangle54_2.Top
                                    triangle54_1.Left = triangle54_2.Left
                                    triangle54_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form filling mirrors the right case with the sides swapped. The first row is the
            ' touched piece's g number (chiffre2g) against chiffre1d, and the second row is the
            ' left neighbour's d number (chiffre3d) against chiffre1g.
            If (trg2 = 1) Then
                f2 = New calculseul

                f2.Show()

                If (operation = 1) Then
                    f2.chiffre1.Text = chiffre2g
                    f2.chiffre2.Text = chiffre1d
                    f2.signe1.Text = "+"
                ElseIf (operation = 2) Then
                    If (chiffre2g > chiffre1d) Then
                        f2.chiffre1.Text = chiffre2g
                        f2.chiffre2.Text = chiffre1d
                    Else
                        f2.chiffre1.Text = chiffre1d
                        f2.chiffre2.Text = chiffre2g
                    End If

                    f2.signe1.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If (mul = 1) Then
                        f2.chiffre1.Text = chiffre2g
                        f2.chiffre2.Text = chiffre1d
                    Else
                        f2.chiffre1.Text = chiffre1d
                        f2.chiffre2.Text = chiffre2g
                    End If

                    f2.signe1.Text = "x"


                ElseIf (operation = 4) Then
                    If (chiffre2g > chiffre1d) Then
                        f2.chiffre1.Text = chiffre2g
                        f2.chiffre2.Text = chiffre1d
                    Else
                        f2.chiffre1.Text = chiffre1d
                        f2.chiffre2.Text = chiffre2g
                    End If

                    f2.signe1.Text = ":"
                End If

                If (trd2 = 1) Then
                    If (operation = 1) Then
                        f2.chiffre3.Text = chiffre3d
                        f2.chiffre4.Text = chiffre1g
                        f2.signe2.Text = "+"
                    ElseIf (operation = 2) Then
                        If (chiffre3d > chiffre1g) Then
                            f2.chiffre3.Text = chiffre3d
                            f2.chiffre4.Text = chiffre1g
                        Else
                            f2.chiffre3.Text = chiffre1g
                            f2.chiffre4.Text = chiffre3d
                        End If

                        f2.signe2.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If (mul = 1) Then
                            f2.chiffre3.Text = chiffre3d
                            f2.chiffre4.Text = chiffre1g
                        Else
                            f2.chiffre3.Text = chiffre1g
                            f2.chiffre4.Text = chiffre3d
                        End If

                        f2.signe2.Text = "x"


                    ElseIf (operation = 4) Then
                        If (chiffre3d > chiffre1g) Then
                            f2.chiffre3.Text = chiffre3d
                            f2.chiffre4.Text = chiffre1g
                        Else
                            f2.chiffre3.Text = chiffre1g
                            f2.chiffre4.Text = chiffre3d
                        End If

                        f2.signe2.Text = ":"
                    End If
                End If

                If (trh2 = 1) Then
                    If (operation = 1) Then
                        f2.chiffre5.Text = chiffre4h
                        f2.chiffre6.Text = chiffre1b
                        f2.signe3.Text = "+"
                    ElseIf (operation = 2) Then
                        If (chiffre4h > chiffre1b) Then
                            f2.chiffre5.Text = chiffre4h
                            f2.chiffre6.Text = chiffre1b
                        Else
                            f2.chiffre5.Text = chiffre1b
                            f2.chiffre6.Text = chiffre4h
                        End If

                        f2.signe3.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If (mul = 1) Then
                            f2.chiffre5.Text = chiffre4h
                            f2.chiffre6.Text = chiffre1b
                        Else
                            f2.chiffre5.Text = chiffre1b
                            f2.chiffre6.Text = chiffre4h
                        End If

                        f2.signe3.Text = "x"


                    ElseIf (operation = 4) Then
                        If (chiffre4h > chiffre1b) Then
                            f2.chiffre5.Text = chiffre4h
                            f2.chiffre6.Text = chiffre1b
                        Else
                            f2.chiffre5.Text = chiffre1b
                            f2.chiffre6.Text = chiffre4h
                        End If

                        f2.signe3.Text = ":"
                    End If

                End If

                If (trd2 = 0) Then
                    f2.chiffre3.Text = "/"
                    f2.chiffre4.Text = "/"
                    f2.resultat2.Text = "/"
                    f2.resultat2.Enabled = False
                End If

                If (trh2 = 0) Then
                    f2.chiffre5.Text = "/"
                    f2.chiffre6.Text = "/"
                    f2.resultat3.Text = "/"
                    f2.resultat3.Enabled = False
                End If


                If (trd2 = 0 And trh2 = 0) Then
                    f2.total.Text = "/"
                    f2.total.Enabled = False
                End If
                ' The operand prefixes follow the same rule as in the right case, keyed on trd2
                ' and trh2.
                If (chiffremultiple = 1) Then
                    f2.m1.Text = nombrechiffre & " x"
                    f2.m2.Text = nombrechiffre & " x"

                    If (trd2 = 1) Then
                        f2.m3.Text = nombrechiffre & " x"
                        f2.m4.Text = nombrechiffre & " x"
                    End If


                    If (trh2 = 1) Then
                        f2.m5.Text = nombrechiffre & " x"
                        f2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        '**********************************************************************************************************************************************************************pieces colonnes du milieu

        If (trg1 = 0 And trg2 = 0) Then
            ' Above case, tried only when neither side case snapped. The piece must sit about 53
            ' pixels above a locked control at the same Left, within 10 pixels each way, and the
            ' control's h side is read with codes 1 or 4. Example: a control at Left 90, Top 300
            ' and the piece at Left 95, Top 250 give 250 - 300 + 53 = 3 and 5, so the piece snaps
            ' to Left 90, Top 247.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If (ctrl.Enabled = False) And (ctrl.Top < socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"
                                couleur_triangle()
                                If (triangle54_1.Top - ctrl.Top + 53 <= 10) And (triangle54_1.Top - ctrl.Top + 53 >= -10) And (triangle54_1.Left - ctrl.Left <= 10) And (triangle54_1.Left - ctrl.Left >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle54_1.Top = ctrl.Top - 53
                                        triangle54_1.Left = ctrl.Left
                                        triangle54_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle54_1.Top = triangle54_2.Top
                                        triangle54_1.Left = triangle54_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' After an above snap, a locked piece exactly 30 pixels to the left at the same Top is
            ' read on its d side with codes 1 to 4. It fills chiffre3d and sets trd3.
            If (trg3 = 1) Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If (ctrl2.Enabled = False) Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle54_1.Left - 30 = ctrl2.Left) And (triangle54_1.Top = ctrl2.Top) Then
                                        If (couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4) Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle54_1.Top = triangle54_2.Top
                                            triangle54_1.Left = triangle54_2.Left
                                            triangle54_1.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' A locked piece exactly 30 pixels to the right at the same Top is read on its g side
            ' with codes 3 or 4. A match here sets trd3, the same flag the left-neighbour check
            ' uses.
            If (trg3 = 1) Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If (ctrl3.Enabled = False) Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If (triangle54_1.Left + 30 = ctrl3.Left) And (triangle54_1.Top = ctrl3.Top) Then
                                        If (couleur = 3 Or couleur = 4) Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle54_1.Top = triangle54_2.Top
                                            triangle54_1.Left = triangle54_2.Left
                                            triangle54_1.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same odd-suffix overlap check as in the other two cases.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If (triangle54_1.Top = ctrl4.Top) And (triangle54_1.Left = ctrl4.Left) And ctrl4.Name <> "triangle54_1" Then
                                    triangle54_1.Enabled = True
                                    triangle54_1.Top = triangle54_2.Top
                                    triangle54_1.Left = triangle54_2.Left
                                    triangle54_1.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The first row pairs the touched piece's h number (chiffre2h) with this piece's
            ' chiffre1b, ordered by operation as in the other cases.
            If (trg3 = 1) Then
                f3 = New calculseul

                f3.Show()

                If (operation = 1) Then
                    f3.chiffre1.Text = chiffre2h
                    f3.chiffre2.Text = chiffre1b
                    f3.signe1.Text = "+"
                ElseIf (operation = 2) Then
                    If (chiffre2h > chiffre1b) Then
                        f3.chiffre1.Text = chiffre2h
                        f3.chiffre2.Text = chiffre1b
                    Else
                        f3.chiffre1.Text = chiffre1b
                        f3.chiffre2.Text = chiffre2h
                    End If

                    f3.signe1.Text = "-"
                ElseIf (operation = 3) Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If (mul = 1) Then
                        f3.chiffre1.Text = chiffre2h
                        f3.chiffre2.Text = chiffre1b
                    Else
                        f3.chiffre1.Text = chiffre1b
                        f3.chiffre2.Text = chiffre2h
                    End If

                    f3.signe1.Text = "x"


                ElseIf (operation = 4) Then
                    If (chiffre2h > chiffre1b) Then
                        f3.chiffre1.Text = chiffre2h
                        f3.chiffre2.Text = chiffre1b
                    Else
                        f3.chiffre1.Text = chiffre1b
                        f3.chiffre2.Text = chiffre2h
                    End If

                    f3.signe1.Text = ":"
                End If

                ' The second row shows chiffre3d against chiffre1g whenever trd3 is 1.
                If (trd3 = 1) Then
                    If (operation = 1) Then
                        f3.chiffre3.Text = chiffre3d
                        f3.chiffre4.Text = chiffre1g
                        f3.signe2.Text = "+"
                    ElseIf (operation = 2) Then
                        If (chiffre3d > chiffre1g) Then
                            f3.chiffre3.Text = chiffre3d
                            f3.chiffre4.Text = chiffre1g
                        Else
                            f3.chiffre3.Text = chiffre1g
                            f3.chiffre4.Text = chiffre3d
                        End If

                        f3.signe2.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If (mul = 1) Then
                            f3.chiffre3.Text = chiffre3d
                            f3.chiffre4.Text = chiffre1g
                        Else
                            f3.chiffre3.Text = chiffre1g
                            f3.chiffre4.Text = chiffre3d
                        End If

                        f3.signe2.Text = "x"


                    ElseIf (operation = 4) Then
                        If (chiffre3d > chiffre1g) Then
                            f3.chiffre3.Text = chiffre3d
                            f3.chiffre4.Text = chiffre1g
                        Else
                            f3.chiffre3.Text = chiffre1g
                            f3.chiffre4.Text = chiffre3d
                        End If

                        f3.signe2.Text = ":"
                    End If
                End If

                If (trh3 = 1) Then
                    If (operation = 1) Then
                        f3.chiffre5.Text = chiffre4h
                        f3.chiffre6.Text = chiffre1b
                        f3.signe3.Text = "+"
                    ElseIf (operation = 2) Then
                        If (chiffre4h > chiffre1b) Then
                            f3.chiffre5.Text = chiffre4h
                            f3.chiffre6.Text = chiffre1b
                        Else
                            f3.chiffre5.Text = chiffre1b
                            f3.chiffre6.Text = chiffre4h
                        End If

                        f3.signe3.Text = "-"
                    ElseIf (operation = 3) Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)

                        If (mul = 1) Then
                            f3.chiffre5.Text = chiffre4h
                            f3.chiffre6.Text = chiffre1b
                        Else
                            f3.chiffre5.Text = chiffre1b
                            f3.chiffre6.Text = chiffre4h
                        End If

                        f3.signe3.Text = "x"


                    ElseIf (operation = 4) Then
                        If (chiffre4h > chiffre1b) Then
                            f3.chiffre5.Text = chiffre4h
                            f3.chiffre6.Text = chiffre1b
                        Else
                            f3.chiffre5.Text = chiffre1b
                            f3.chiffre6.Text = chiffre4h
                        End If

                        f3.signe3.Text = ":"
                    End If

                End If

                ' Rows and the total box with no matching neighbour are blanked and disabled as in
                ' the other cases.
                If (trd3 = 0) Then
                    f3.chiffre3.Text = "/"
                    f3.chiffre4.Text = "/"
                    f3.resultat2.Text = "/"
                    f3.resultat2.Enabled = False
                End If

                If (trh3 = 0) Then
                    f3.chiffre5.Text = "/"
                    f3.chiffre6.Text = "/"
                    f3.resultat3.Text = "/"
                    f3.resultat3.Enabled = False
                End If


                If (trd3 = 0 And trh3 = 0) Then
                    f3.total.Text = "/"
                    f3.total.Enabled = False
                End If
                If (chiffremultiple = 1) Then
                    f3.m1.Text = nombrechiffre & " x"
                    f3.m2.Text = nombrechiffre & " x"

                    If (trd3 = 1) Then
                        f3.m3.Text = nombrechiffre & " x"
                        f3.m4.Text = nombrechiffre & " x"
                    End If

                    If (trh3 = 1) Then
                        f3.m5.Text = nombrechiffre & " x"
                        f3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Any successful snap counts as one placement, and compteur shows the running total.
        ' Rejected drops leave through Exit Sub earlier, so they never reach this point.
        If (trg1 = 1 Or trg2 = 1 Or trg3 = 1) Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


        ' When no case snapped, the piece is put back at triangle54_2's position, the same spot
        ' every rejection returns it to.
        If (trg1 = 0 And trg2 = 0 And trg3 = 0) Then
            triangle54_1.Top = triangle54_2.Top
            triangle54_1.Left = triangle54_2.Left
        End If
    End Sub
End Class
