' Handles a mouse release on the triangle17_4 piece: a right release swaps it for triangle17_5,
' and any other release tries to fit it next to a piece already placed in Panel1. A placed piece
' is recognised by being disabled. A candidate side is accepted only when the couleur value for
' that side fits it, and chiffrage then supplies the neighbour's number for that side. Up to three
' attempts run in order (right of a piece, left of it, then under it), each later one only when
' the earlier ones placed nothing, and a success also checks the piece's other two edges. A
' successful drop opens a calculseul form with one to three number pairs and the sign for the
' current operation, and raises the piece counter; other drops send the piece back to
' triangle17_1's position.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every release over the piece. Apart from the controls, the state it reads and writes
    ''' (the tr flags, the chiffre values, couleur, operation, compteurtriangle) is not declared in
    ''' this method, so it is shared with the rest of the form. Every Exit Sub below leaves the
    ''' counter untouched and comes before any calculseul form is opened.
    ''' </summary>
    Private Sub triangle17_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle17_4.MouseUpEvent


        ' Button 2 is the right button. The piece is swapped for triangle17_5, which is brought to
        ' the front so other controls do not cover it. The snapping code below does not run after a
        ' right release.
        If e.button = 2 Then
            triangle17_4.Visible = False
            triangle17_5.Visible = True
            triangle17_5.BringToFront()
            Exit Sub
        End If

        ' A left release ends the drag by clearing _mouseDown. The placement code below runs for
        ' every button except the right one, so a middle release also tries to place the piece.
        If e.button = 1 Then
            _mouseDown = False

        End If
        ' These flags keep their values between releases, so they are cleared first; otherwise one
        ' drop's matches would steer the next. trg1, trg2 and trg3 record which of the three
        ' placements worked, and the trd and trh flags record whether the second and third edges
        ' also found a fitting neighbour.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The piece's own three numbers, fixed for triangle17_4. Each is paired in calculseul with
        ' the number a neighbour shows on the touching side; for example, chiffre1g pairs with the
        ' neighbour's d value when the piece sits to that neighbour's right.
        chiffre1g = 5
        chiffre1d = 4
        chiffre1h = 2
        ' First attempt: place the piece to the right of a placed piece. Candidate names run from
        ' triangle1_1 to triangle61_5 with odd suffixes only (1, 3, 5), so triangle17_4 and the
        ' other even-suffix pieces are never taken as neighbours here. For each of the 183 names,
        ' the whole Panel1.Controls collection is scanned.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                ' The name is built from the number and the suffix, and only a control with
                ' exactly that name is examined. A name that belongs to no control is never
                ' matched.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls


                    If (ctrl.Name = triangle) Then

                        ' A control counts as placed only while it is disabled, since a successful
                        ' snap disables the piece. The drop must also lie higher than socle1.Top
                        ' minus triangle1_1.Height. With socle1.Top at 500 and a height of 50, the
                        ' piece's Top must be less than 450, or no neighbour is considered in this
                        ' pass.
                        If (ctrl.Enabled = False And triangle17_4.Top < socle1.Top - triangle1_1.Height) Then
                            ' Mid from character 9 drops the eight letters of "triangle" and keeps
                            ' the suffix; the 12 is only an upper bound. For example,
                            ' "triangle3_5" gives "3_5", so couleur1 becomes "coul3_5d", naming
                            ' the neighbour's d side. couleur_triangle is called right after this,
                            ' and couleur is read right after the call, so couleur1 has to be set
                            ' first.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' The drop is accepted within 10 pixels either way of the slot 30
                            ' pixels right of the neighbour. For a neighbour at Left 100 and Top
                            ' 200, any drop with Left 120 to 140 and Top 190 to 210 qualifies.
                            If (Math.Abs(triangle17_4.Top - ctrl.Top) <= 10 And Math.Abs(triangle17_4.Left - (ctrl.Left + 30)) <= 10) Then
                                ' Only couleur 3 or 4 fits a d side. The value 4 is accepted on
                                ' every side tested in this method, while 1, 2 and 3 each pass for
                                ' just one of b, g and d. A misfit sends the piece back at once.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre names the same side as couleur1, and chiffred is
                                    ' read straight after chiffrage. That call is therefore what
                                    ' supplies the neighbour's number kept in chiffre2d.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap sets exact coordinates, which the later checks
                                    ' depend on, because they compare with = rather than with a
                                    ' tolerance. Disabling the piece marks it as placed, in the
                                    ' same way this method recognises placed neighbours.
                                    triangle17_4.Top = ctrl.Top
                                    triangle17_4.Left = ctrl.Left + 30
                                    triangle17_4.Enabled = False

                                    trg1 = 1
                                Else
                                    ' Enabled is not touched here. The rejections in the later
                                    ' checks come after a snap, so they set Enabled back to True
                                    ' to undo it.
                                    triangle17_4.Top = triangle17_1.Top
                                    triangle17_4.Left = triangle17_1.Left
                                    Exit Sub
                                End If

                            End If


                        End If
                    End If
                Next
            Next
        Next

        ' Second edge of the right-hand placement: a placed piece exactly 30 pixels further right,
        ' at the same Top, must show a g side that fits (couleur 2 or 4). If no piece is there,
        ' trd1 simply stays 0; if a piece is there but does not fit, the snap is undone.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If (ctrl2.Name = triangle2) Then

                            If (ctrl2.Enabled = False) Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact equality works because the piece was snapped to ctrl.Left
                                ' + 30. A first neighbour at Left 100 puts the piece at 130, so
                                ' this looks for a placed piece at 160.
                                If triangle17_4.Left + 30 = ctrl2.Left And triangle17_4.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' Kept for the second row of calculseul, paired with the
                                        ' piece's own chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Undoes the snap: the piece goes back to triangle17_1's
                                        ' position and is enabled again. trg1 stays 1, but Exit
                                        ' Sub means no form opens and the counter is not raised.
                                        triangle17_4.Top = triangle17_1.Top
                                        triangle17_4.Left = triangle17_1.Left
                                        triangle17_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

        End If

        ' Third edge: a placed piece exactly 53 pixels higher, at the same Left, must show a b
        ' side that fits (couleur 1 or 4). Its number is paired with the piece's own chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If (ctrl3.Name = triangle3) Then
                            If (ctrl3.Enabled = False) Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' 53 is the vertical step between rows, just as 30 is the
                                ' horizontal step between neighbours on a row.
                                If triangle17_4.Top - 53 = ctrl3.Top And triangle17_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()

                                        chiffre4b = chiffreb
                                        ' trh1 only adds row 3 to the form; having no piece above
                                        ' is not an error.
                                        trh1 = 1
                                    Else
                                        triangle17_4.Top = triangle17_1.Top
                                        triangle17_4.Left = triangle17_1.Left
                                        triangle17_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If

        ' Overlap check over the even-suffix pieces (2, 4, 6): if a placed one already sits at
        ' exactly the piece's Top and Left, the drop is undone. The name test leaves out
        ' triangle17_4 itself, which is disabled after a snap and would otherwise always match its
        ' own position. This check runs even when trg1 is 0, and then compares the position where
        ' the piece was dropped.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If (ctrl4.Name = triangle4) Then

                        If (ctrl4.Enabled = False) Then

                            If triangle17_4.Top = ctrl4.Top And triangle17_4.Left = ctrl4.Left And Not (ctrl4.Name = "triangle17_4") Then
                                ' Sending the piece back also clears the disabled mark set by the
                                ' snap. Exit Sub then stops before any form or counter update.
                                triangle17_4.Enabled = True
                                triangle17_4.Top = triangle17_1.Top
                                triangle17_4.Left = triangle17_1.Left
                                triangle17_4.Enabled = True
                                Exit Sub
                            End If

                        End If

                    End If

                Next
            Next
        Next
        ' The right-hand placement worked and passed the overlap check, so the form is filled. Row
        ' 1 pairs the neighbour's d number with chiffre1g. The sign follows operation 1 to 4 (+,
        ' -, x, :); any other value fills nothing in this row.
        If trg1 = 1 Then
            ' calculez is local, so each successful drop opens a new calculseul window, and
            ' nothing here closes it.
            Dim calculez As New calculseul
            calculez.Show()
            If operation = 1 Then
                calculez.chiffre1.Text = chiffre2d
                calculez.chiffre2.Text = chiffre1g
                calculez.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the value that compares greater goes first. For example,
                ' chiffre2d 3 against chiffre1g 5 shows 5 - 3. Equal values take the Else branch,
                ' which shows the same numbers.
                If chiffre2d > chiffre1g Then
                    calculez.chiffre1.Text = chiffre2d
                    calculez.chiffre2.Text = chiffre1g
                Else
                    calculez.chiffre1.Text = chiffre1g
                    calculez.chiffre2.Text = chiffre2d
                End If
                calculez.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd lies in [0, 1), so 2 * Rnd + 1 lies
                ' in [1, 3), and Int gives 1 or 2 with equal odds. For example, Rnd 0.6 gives 2.2
                ' and mul 2, so the piece's own number goes first.
                Randomize()
                mul = CInt(Int(2 * Rnd() + 1))
                If mul = 1 Then
                    calculez.chiffre1.Text = chiffre2d
                    calculez.chiffre2.Text = chiffre1g
                Else
                    calculez.chiffre1.Text = chiffre1g
                    calculez.chiffre2.Text = chiffre2d
                End If


                calculez.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same greater-first rule as subtraction: 8 and 4 show as 8 : 4
                ' whichever side holds the 8.
                If chiffre2d > chiffre1g Then
                    calculez.chiffre1.Text = chiffre2d
                    calculez.chiffre2.Text = chiffre1g
                Else
                    calculez.chiffre1.Text = chiffre1g
                    calculez.chiffre2.Text = chiffre2d
                End If
                calculez.signe1.Text = ":"
            End If

            ' Row 2 appears only when the neighbour on the far side was found. It pairs that
            ' neighbour's g number with chiffre1d under the same sign and ordering rules.
            If trd1 = 1 Then
                If operation = 1 Then
                    ' Addition keeps the neighbour's number first, with no reordering.
                    calculez.chiffre3.Text = chiffre3g
                    calculez.chiffre4.Text = chiffre1d
                    calculez.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculez.chiffre3.Text = chiffre3g
                        calculez.chiffre4.Text = chiffre1d
                    Else
                        calculez.chiffre3.Text = chiffre1d
                        calculez.chiffre4.Text = chiffre3g
                    End If
                    calculez.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' A fresh coin toss, so the order in each row is chosen independently of row
                    ' 1.
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calculez.chiffre3.Text = chiffre3g
                        calculez.chiffre4.Text = chiffre1d
                    Else
                        calculez.chiffre3.Text = chiffre1d
                        calculez.chiffre4.Text = chiffre3g
                    End If

                    calculez.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculez.chiffre3.Text = chiffre3g
                        calculez.chiffre4.Text = chiffre1d
                    Else
                        calculez.chiffre3.Text = chiffre1d
                        calculez.chiffre4.Text = chiffre3g
                    End If
                    calculez.signe2.Text = ":"
                End If
            End If

            ' Row 3 pairs the b number of the piece above with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculez.chiffre5.Text = chiffre4b
                    calculez.chiffre6.Text = chiffre1h
                    calculez.signe3.Text = "+"
                ElseIf operation = 2 Then


                    If chiffre4b > chiffre1h Then
                        calculez.chiffre5.Text = chiffre4b
                        calculez.chiffre6.Text = chiffre1h
                    Else
                        calculez.chiffre5.Text = chiffre1h
                        calculez.chiffre6.Text = chiffre4b
                    End If

                    calculez.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calculez.chiffre5.Text = chiffre4b
                        calculez.chiffre6.Text = chiffre1h
                    Else
                        calculez.chiffre5.Text = chiffre1h
                        calculez.chiffre6.Text = chiffre4b
                    End If
                    calculez.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculez.chiffre5.Text = chiffre4b
                        calculez.chiffre6.Text = chiffre1h
                    Else
                        calculez.chiffre5.Text = chiffre1h
                        calculez.chiffre6.Text = chiffre4b
                    End If
                    calculez.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour is filled with "/" and its result box is disabled, so only
            ' rows that have a real pair stay editable.
            If trd1 = 0 Then
                calculez.chiffre3.Text = "/"
                calculez.chiffre4.Text = "/"
                calculez.resultat2.Text = "/"
                calculez.resultat2.Enabled = False

            End If
            ' A missing piece above blanks row 3 in the same way.
            If trh1 = 0 Then
                calculez.chiffre5.Text = "/"
                calculez.chiffre6.Text = "/"
                calculez.resultat3.Text = "/"
                calculez.resultat3.Enabled = False

            End If
            ' When only row 1 is filled, the total box is also set to "/" and disabled. If a
            ' second or third row is present, the total box stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calculez.total.Text = "/"
                calculez.total.Enabled = False

            End If
            ' When chiffremultiple is 1, each filled row gets nombrechiffre followed by " x" in
            ' its two m labels; for example, nombrechiffre 3 shows "3 x". Labels of empty rows are
            ' left as they are.
            If chiffremultiple = 1 Then
                calculez.m1.Text = nombrechiffre & " x"
                calculez.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculez.m3.Text = nombrechiffre & " x"
                    calculez.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculez.m5.Text = nombrechiffre & " x"
                    calculez.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second attempt, made only when no right-hand placement happened. It is the mirror image:
        ' the piece goes 30 pixels left of a placed piece whose g side must fit (couleur 2 or 4).
        ' That number goes to chiffre2g and is paired with chiffre1d.
        If trg1 = 0 Then
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If (ctrl.Name = triangle) Then

                            If (ctrl.Enabled = False And triangle17_4.Top < socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target slot is ctrl.Left - 30, within 10 pixels. A neighbour
                                ' at Left 100 accepts drops with Left 60 to 80.
                                If (Math.Abs(triangle17_4.Top - ctrl.Top) <= 10 And Math.Abs(triangle17_4.Left - (ctrl.Left - 30)) <= 10) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle17_4.Top = ctrl.Top
                                        triangle17_4.Left = ctrl.Left - 30
                                        triangle17_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not read in this
                                        ' method.
                                        gauche = 1

                                    Else
                                        triangle17_4.Top = triangle17_1.Top
                                        triangle17_4.Left = triangle17_1.Left
                                        Exit Sub
                                    End If
                                End If


                            End If
                        End If
                    Next
                Next
            Next
            ' Far-side check: a placed piece a further 30 pixels left must show a d side that fits
            ' (couleur 3 or 4). Its number is kept in chiffre3d and paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If (ctrl2.Name = triangle2) Then
                                If (ctrl2.Enabled = False) Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' The piece was snapped to ctrl.Left - 30, so with a first
                                    ' neighbour at Left 100 the piece is at 70, and this looks for
                                    ' a placed piece at 40.
                                    If triangle17_4.Left - 30 = ctrl2.Left And triangle17_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle17_4.Top = triangle17_1.Top
                                            triangle17_4.Left = triangle17_1.Left
                                            triangle17_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same check for a piece above as in the first attempt, again storing into chiffre4b
            ' for pairing with chiffre1h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If (ctrl3.Name = triangle3) Then
                                If (ctrl3.Enabled = False) Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    ' This test is the same whichever side the piece was snapped
                                    ' to, because only Top differs by a row.
                                    If triangle17_4.Top - 53 = ctrl3.Top And triangle17_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle17_4.Top = triangle17_1.Top
                                            triangle17_4.Left = triangle17_1.Left
                                            triangle17_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' Same overlap check as before, now against the position set by the left-hand snap, or
            ' against the drop position when nothing snapped.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If (ctrl4.Name = triangle4) Then

                            If (ctrl4.Enabled = False) Then

                                If triangle17_4.Top = ctrl4.Top And triangle17_4.Left = ctrl4.Left And Not (ctrl4.Name = "triangle17_4") Then
                                    triangle17_4.Enabled = True
                                    triangle17_4.Top = triangle17_1.Top
                                    triangle17_4.Left = triangle17_1.Left
                                    triangle17_4.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If

                    Next
                Next
            Next
            ' Form for the left-hand placement: row 1 is chiffre2g with chiffre1d, row 2 is the
            ' far neighbour's chiffre3d with chiffre1g, and row 3 is chiffre4b with chiffre1h. All
            ' rows use the same sign, ordering and coin-toss rules as the first form.
            If trg2 = 1 Then
                Dim calculez As New calculseul
                calculez.Show()
                If operation = 1 Then
                    calculez.chiffre1.Text = chiffre2g
                    calculez.chiffre2.Text = chiffre1d
                    calculez.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction shows the greater of chiffre2g and chiffre1d first, as in the
                    ' first form.
                    If chiffre2g > chiffre1d Then
                        calculez.chiffre1.Text = chiffre2g
                        calculez.chiffre2.Text = chiffre1d
                    Else
                        calculez.chiffre1.Text = chiffre1d
                        calculez.chiffre2.Text = chiffre2g
                    End If
                    calculez.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calculez.chiffre1.Text = chiffre2g
                        calculez.chiffre2.Text = chiffre1d
                    Else
                        calculez.chiffre1.Text = chiffre1d
                        calculez.chiffre2.Text = chiffre2g
                    End If

                    calculez.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculez.chiffre1.Text = chiffre2g
                        calculez.chiffre2.Text = chiffre1d
                    Else
                        calculez.chiffre1.Text = chiffre1d
                        calculez.chiffre2.Text = chiffre2g
                    End If
                    calculez.signe1.Text = ":"
                End If


                If trd2 = 1 Then
                    If operation = 1 Then
                        calculez.chiffre3.Text = chiffre3d
                        calculez.chiffre4.Text = chiffre1g
                        calculez.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculez.chiffre3.Text = chiffre3d
                            calculez.chiffre4.Text = chiffre1g
                        Else
                            calculez.chiffre3.Text = chiffre1g
                            calculez.chiffre4.Text = chiffre3d
                        End If
                        calculez.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calculez.chiffre3.Text = chiffre3d
                            calculez.chiffre4.Text = chiffre1g
                        Else
                            calculez.chiffre3.Text = chiffre1g
                            calculez.chiffre4.Text = chiffre3d
                        End If

                        calculez.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculez.chiffre3.Text = chiffre3d
                            calculez.chiffre4.Text = chiffre1g
                        Else
                            calculez.chiffre3.Text = chiffre1g
                            calculez.chiffre4.Text = chiffre3d
                        End If
                        calculez.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        calculez.chiffre5.Text = chiffre4b
                        calculez.chiffre6.Text = chiffre1h
                        calculez.signe3.Text = "+"
                    ElseIf operation = 2 Then


                        If chiffre4b > chiffre1h Then
                            calculez.chiffre5.Text = chiffre4b
                            calculez.chiffre6.Text = chiffre1h
                        Else
                            calculez.chiffre5.Text = chiffre1h
                            calculez.chiffre6.Text = chiffre4b
                        End If

                        calculez.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calculez.chiffre5.Text = chiffre4b
                            calculez.chiffre6.Text = chiffre1h
                        Else
                            calculez.chiffre5.Text = chiffre1h
                            calculez.chiffre6.Text = chiffre4b
                        End If
                        calculez.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculez.chiffre5.Text = chiffre4b
                            calculez.chiffre6.Text = chiffre1h
                        Else
                            calculez.chiffre5.Text = chiffre1h
                            calculez.chiffre6.Text = chiffre4b
                        End If
                        calculez.signe3.Text = ":"
                    End If
                End If
                ' The "/" and disabling rules mirror the first form, keyed on trd2 and trh2.
                If trd2 = 0 Then
                    calculez.chiffre3.Text = "/"
                    calculez.chiffre4.Text = "/"
                    calculez.resultat2.Text = "/"
                    calculez.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    calculez.chiffre5.Text = "/"
                    calculez.chiffre6.Text = "/"
                    calculez.resultat3.Text = "/"
                    calculez.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculez.total.Text = "/"
                    calculez.total.Enabled = False

                End If
                If chiffremultiple = 1 Then
                    calculez.m1.Text = nombrechiffre & " x"
                    calculez.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculez.m3.Text = nombrechiffre & " x"
                        calculez.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculez.m5.Text = nombrechiffre & " x"
                        calculez.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' Third attempt, made only when neither side placement happened: the piece goes 53 pixels
        ' under a placed piece whose b side must fit (couleur 1 or 4). That number is paired with
        ' chiffre1h.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If (ctrl.Name = triangle) Then

                            If (ctrl.Enabled = False And triangle17_4.Top < socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' Top - ctrl.Top - 53 is the distance from the slot under the
                                ' neighbour. A neighbour at Top 200 accepts drops with Top 243 to
                                ' 263, and a Left within 10 pixels of its own.
                                If (Math.Abs(triangle17_4.Top - ctrl.Top - 53) <= 10 And Math.Abs(triangle17_4.Left - ctrl.Left) <= 10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Snaps to exactly 53 pixels below, at the neighbour's
                                        ' Left, then disables the piece to mark it as placed.
                                        triangle17_4.Top = ctrl.Top + 53
                                        triangle17_4.Left = ctrl.Left
                                        triangle17_4.Enabled = False

                                        trg3 = 1
                                    Else
                                        triangle17_4.Top = triangle17_1.Top
                                        triangle17_4.Left = triangle17_1.Left
                                        Exit Sub
                                    End If

                                End If


                            End If
                        End If
                    Next
                Next
            Next
            ' Left edge after dropping under a piece: a placed piece 30 pixels to the left must
            ' show a d side that fits. Its number pairs with chiffre1g in row 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If (ctrl2.Name = triangle2) Then
                                If (ctrl2.Enabled = False) Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Snapped under a neighbour at Left 100, the piece is also at
                                    ' 100, so this looks for a placed piece at Left 70 on the same
                                    ' row.
                                    If triangle17_4.Left - 30 = ctrl2.Left And triangle17_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle17_4.Top = triangle17_1.Top
                                            triangle17_4.Left = triangle17_1.Left
                                            triangle17_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Right edge: a placed piece 30 pixels to the right must show a g side that fits. Its
            ' flag is trh3, so in this form row 3 holds a side neighbour (chiffre4g with
            ' chiffre1d) rather than a piece above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If (ctrl3.Name = triangle3) Then
                                If (ctrl3.Enabled = False) Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    ' Here it looks for a placed piece at Left 130 on the same
                                    ' row.
                                    If triangle17_4.Left + 30 = ctrl3.Left And triangle17_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle17_4.Top = triangle17_1.Top
                                            triangle17_4.Left = triangle17_1.Left
                                            triangle17_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If


            ' Overlap check once more, for the position under the neighbour.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If (ctrl4.Name = triangle4) Then

                            If (ctrl4.Enabled = False) Then

                                If triangle17_4.Top = ctrl4.Top And triangle17_4.Left = ctrl4.Left And Not (ctrl4.Name = "triangle17_4") Then
                                    triangle17_4.Enabled = True
                                    triangle17_4.Top = triangle17_1.Top
                                    triangle17_4.Left = triangle17_1.Left
                                    triangle17_4.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If

                    Next
                Next
            Next
            ' Form for the placement under a piece: row 1 is chiffre2b with chiffre1h, and rows 2
            ' and 3 come from the left and right neighbours.
            If trg3 = 1 Then
                Dim calculez As New calculseul
                calculez.Show()
                If operation = 1 Then
                    calculez.chiffre1.Text = chiffre2b
                    calculez.chiffre2.Text = chiffre1h
                    calculez.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculez.chiffre1.Text = chiffre2b
                        calculez.chiffre2.Text = chiffre1h
                    Else
                        calculez.chiffre1.Text = chiffre1h
                        calculez.chiffre2.Text = chiffre2b
                    End If
                    calculez.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Coin toss as in the other forms; mul is shared and overwritten on each draw.
                    Randomize()
                    mul = CInt(Int(2 * Rnd() + 1))
                    If mul = 1 Then
                        calculez.chiffre1.Text = chiffre2b
                        calculez.chiffre2.Text = chiffre1h
                    Else
                        calculez.chiffre1.Text = chiffre1h
                        calculez.chiffre2.Text = chiffre2b
                    End If


                    calculez.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculez.chiffre1.Text = chiffre2b
                        calculez.chiffre2.Text = chiffre1h
                    Else
                        calculez.chiffre1.Text = chiffre1h
                        calculez.chiffre2.Text = chiffre2b
                    End If
                    calculez.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calculez.chiffre3.Text = chiffre3d
                        calculez.chiffre4.Text = chiffre1g
                        calculez.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculez.chiffre3.Text = chiffre3d
                            calculez.chiffre4.Text = chiffre1g
                        Else
                            calculez.chiffre3.Text = chiffre1g
                            calculez.chiffre4.Text = chiffre3d
                        End If
                        calculez.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calculez.chiffre3.Text = chiffre3d
                            calculez.chiffre4.Text = chiffre1g
                        Else
                            calculez.chiffre3.Text = chiffre1g
                            calculez.chiffre4.Text = chiffre3d
                        End If

                        calculez.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculez.chiffre3.Text = chiffre3d
                            calculez.chiffre4.Text = chiffre1g
                        Else
                            calculez.chiffre3.Text = chiffre1g
                            calculez.chiffre4.Text = chiffre3d
                        End If
                        calculez.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculez.chiffre5.Text = chiffre4g
                        calculez.chiffre6.Text = chiffre1d
                        calculez.signe3.Text = "+"
                    ElseIf operation = 2 Then


                        If chiffre4g > chiffre1d Then
                            calculez.chiffre5.Text = chiffre4g
                            calculez.chiffre6.Text = chiffre1d
                        Else
                            calculez.chiffre5.Text = chiffre1d
                            calculez.chiffre6.Text = chiffre4g
                        End If

                        calculez.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = CInt(Int(2 * Rnd() + 1))
                        If mul = 1 Then
                            calculez.chiffre5.Text = chiffre4g
                            calculez.chiffre6.Text = chiffre1d
                        Else
                            calculez.chiffre5.Text = chiffre1d
                            calculez.chiffre6.Text = chiffre4g
                        End If
                        calculez.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculez.chiffre5.Text = chiffre4g
                            calculez.chiffre6.Text = chiffre1d
                        Else
                            calculez.chiffre5.Text = chiffre1d
                            calculez.chiffre6.Text = chiffre4g
                        End If
                        calculez.signe3.Text = ":"
                    End If
                End If
                ' A row without its side neighbour is blanked and its result box disabled, as in
                ' the other forms.
                If trd3 = 0 Then
                    calculez.chiffre3.Text = "/"
                    calculez.chiffre4.Text = "/"
                    calculez.resultat2.Text = "/"
                    calculez.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    calculez.chiffre5.Text = "/"
                    calculez.chiffre6.Text = "/"
                    calculez.resultat3.Text = "/"
                    calculez.resultat3.Enabled = False

                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculez.total.Text = "/"
                    calculez.total.Enabled = False

                End If
                ' The multiplier labels follow the same rule, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    calculez.m1.Text = nombrechiffre & " x"
                    calculez.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculez.m3.Text = nombrechiffre & " x"
                        calculez.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculez.m5.Text = nombrechiffre & " x"
                        calculez.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If
        ' Nothing matched in any attempt, which also covers drops below the socle limit, so the
        ' piece returns to triangle17_1's position. Enabled needs no reset, because every snap
        ' also sets one of these flags.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle17_4.Top = triangle17_1.Top
            triangle17_4.Left = triangle17_1.Left
        End If
        ' Each successful placement adds one to compteurtriangle and shows it in compteur. Drops
        ' undone by Exit Sub never reach this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
