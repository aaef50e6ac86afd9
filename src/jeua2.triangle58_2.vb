' Handles the release of the draggable piece triangle58_2 on Panel1. It tries to snap the piece
' beside or below a disabled (already placed) piece whose colour code fits, then looks for further
' fitting neighbours, and finally opens a calculseul form whose rows pair values read from those
' pieces with the piece's own fixed values. Three placement attempts run in order: to the right of
' a host, to the left of one, then below one. Each later attempt runs only when the earlier ones
' set no trg flag. Every check goes through shared state (couleur1, then couleur_triangle(), then
' couleur; chiffre, then chiffrage(), then chiffred, chiffreg or chiffreb), so each input string
' must be set before its call. A rejected drop sends the piece back to triangle58_1's position,
' while an accepted one disables the piece, opens the form and raises compteurtriangle.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' Every rejection leaves through Exit Sub, so the calculseul form and the counter update at
    ''' the end are skipped for it. Only a path with no rejection falls through to the form and the
    ''' counter.
    ''' </summary>
    Private Sub triangle58_2_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle58_2.MouseUpEvent
        ' Like the other branches, a right release ends here. The fit checks below do not run after
        ' a right release.
        If e.button = vbRightButton Then
            ' A right release swaps this piece for triangle58_3: this one is hidden, and the other
            ' is shown and brought to the top of Panel1's z-order so it draws above its siblings.
            triangle58_2.Visible = False
            triangle58_3.Visible = True
            triangle58_3.BringToFront()
            Exit Sub
        End If

        If e.button = vbLeftButton Then
            ' Only a left release clears _mouseDown. A release with any other non-right button
            ' leaves that flag as it is but still goes through every placement check below.
            _mouseDown = False

        End If

        ' All nine flags start at 0 on each release because the attempt gating (trg1, then trg2,
        ' then trg3) and the choice of filled or blanked form rows read them later in this same
        ' call. Values left over from an earlier drop would skip an attempt or fill a row wrongly.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0





        ' These are the dragged piece's own values, one per side. In every calculseul row,
        ' chiffre1g is paired with a neighbour's d value, chiffre1d with a g value and chiffre1h
        ' with a b value.
        chiffre1g = 1
        chiffre1d = 8
        chiffre1h = 1

        ' Attempt 1 scans the 183 names triangle1_1 to triangle61_5 with odd suffixes 1, 3 and 5,
        ' and walks Panel1.Controls to find each one by name. The scan never stops at the first
        ' match, so every host in range is tested, and a later rejecting host still aborts the
        ' drop.
        For a = 1 To 61

            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b

                For Each ctrl In [Panel1].Controls
                    If ctrl.Name = triangle Then
                        ' Only a disabled control can host. The piece must also sit higher than
                        ' socle1's top minus triangle1_1's height: with socle1.Top = 400 and a
                        ' height of 53, a Top of 346 qualifies but 347 does not.
                        If ctrl.Enabled = False And triangle58_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle". For
                            ' triangle12_3 it yields "12_3", so couleur1 becomes "coul12_3d", the
                            ' host's d-side key.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The test below reads couleur right after this call with couleur1
                            ' just set. That set-then-call order is repeated at every colour check
                            ' in this handler, and reordering it would test a stale colour.
                            couleur_triangle()
                            ' This is the snap window. The piece's top-left must lie within 10
                            ' units, in each axis, of the point 30 to the right of the host at the
                            ' host's Top. For a host at Left 100, Top 200, that is a piece Left
                            ' from 120 to 140 and Top from 190 to 210.
                            If triangle58_2.Top - ctrl.Top <= 10 And triangle58_2.Top - ctrl.Top >= -10 And triangle58_2.Left - (ctrl.Left + 30) <= 10 And triangle58_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Inside the window a host d code of 2 or 4 is accepted. Any other
                                ' code rejects the whole drop at once, even if a later host in the
                                ' scan would have fitted.
                                If couleur = 2 Or couleur = 4 Then


                                    ' The same colour key is handed to chiffrage(), and its
                                    ' chiffred result becomes chiffre2d, the first operand of row
                                    ' 1.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping aligns the piece exactly, which the neighbour and
                                    ' overlap checks below depend on, since they compare positions
                                    ' with = and no tolerance.
                                    triangle58_2.Top = ctrl.Top
                                    triangle58_2.Left = ctrl.Left + 30

                                    ' Once disabled, the piece matches the Enabled = False tests
                                    ' itself. That is why the overlap check below excludes the
                                    ' name "triangle58_2".
                                    triangle58_2.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A host with a wrong code sends the piece back to
                                    ' triangle58_1's position. The trg flags stay 0, so no form
                                    ' opens and the counter is unchanged.
                                    triangle58_2.Top = triangle58_1.Top
                                    triangle58_2.Left = triangle58_1.Left

                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next

        Next
        ' The right-neighbour check runs only after a snap. It looks for a disabled odd-suffix
        ' piece whose Left is exactly 30 past the snapped piece at the same Top, keyed by that
        ' neighbour's g side.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In [Panel1].Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' After a snap to a host at Left 100, the piece sits at Left 130.
                                ' Only a piece at Left 160 with the same Top counts as its right
                                ' neighbour.
                                If triangle58_2.Left + 30 = ctrl2.Left And triangle58_2.Top = ctrl2.Top Then
                                    ' A neighbour in place with a g code outside 3 and 4 undoes
                                    ' the drop, even though the host itself fitted.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes row 2's first operand, paired later
                                        ' with chiffre1d.
                                        chiffre3g = chiffreg

                                        ' trd1 decides whether row 2 of the form is filled or
                                        ' blanked with "/".
                                        trd1 = 1

                                    Else
                                        ' The undo moves the piece back and sets Enabled to True
                                        ' again, reversing the Enabled = False set when it
                                        ' snapped. Exit Sub then skips the form and the counter
                                        ' although trg1 is already 1.
                                        triangle58_2.Top = triangle58_1.Top
                                        triangle58_2.Left = triangle58_1.Left
                                        triangle58_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next
        End If
        ' The vertical-neighbour check looks for a piece exactly 53 units above with the same
        ' Left. A snapped piece at Top 300 matches only a piece at Top 247.
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In [Panel1].Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle58_2.Top - 53 = ctrl3.Top And triangle58_2.Left = ctrl3.Left Then
                                    ' Every b code from 1 to 4 is accepted here, so only a code
                                    ' outside that range makes a neighbour in this spot reject the
                                    ' drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b becomes row 3's first operand, paired later
                                        ' with chiffre1h, and trh1 marks that row as filled.
                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else
                                        triangle58_2.Top = triangle58_1.Top
                                        triangle58_2.Left = triangle58_1.Left
                                        triangle58_2.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next


        End If

        ' The overlap check tests the even-suffix names (…_2, _4, _6) for a disabled control at
        ' exactly the piece's position. Any hit sends the piece back before the form opens or the
        ' counter moves. This block runs whether or not attempt 1 snapped, so a hit here also
        ' prevents attempts 2 and 3.
        For h = 1 To 61

            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In [Panel1].Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops the just-disabled triangle58_2 from matching its
                            ' own position.
                            If triangle58_2.Top = ctrl4.Top And triangle58_2.Left = ctrl4.Left And ctrl4.Name <> "triangle58_2" Then

                                triangle58_2.Enabled = True
                                triangle58_2.Top = triangle58_1.Top
                                triangle58_2.Left = triangle58_1.Left

                                triangle58_2.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next

            Next

        Next

        'lance calcul seul

        If trg1 = 1 Then
            ' A new calculseul form is created and shown for each accepted drop, and its labels
            ' are filled after Show. Row 1 is always filled; rows 2 and 3 depend on trd1 and trh1.
            Dim calcul As New calculseul
            calcul.Show()

            ' operation picks the sign: 1 is +, 2 is -, 3 is x and 4 is :. Any other value leaves
            ' row 1's operands and signe1 untouched.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first. With chiffre2d = 5 and chiffre1g =
                ' 1 the row reads 5 - 1. When the two are equal, the Else branch puts chiffre1g
                ' first.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If

                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Rnd returns a value from 0 up to but not including 1, so Int(2 * Rnd() + 1) is 1
                ' or 2. Rnd = 0.3 gives Int(1.6) = 1 and keeps the host's value first; Rnd = 0.7
                ' gives Int(2.4) = 2 and swaps the operands. Randomize without an argument reseeds
                ' from the system timer.
                Randomize()
                mul = (Int((2 * Rnd()) + 1))
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then

                ' Division follows the same larger-first order as subtraction, so the dividend is
                ' never the smaller of the two values.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If


                calcul.signe1.Text = ":"
            End If

            ' Row 2 pairs the right neighbour's chiffre3g with chiffre1d under the same sign and
            ' ordering rules as row 1.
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
                    mul = (Int((2 * Rnd()) + 1))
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
            ' Row 3 pairs the upper neighbour's chiffre4b with chiffre1h, again with the same
            ' rules.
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

                    mul = (Int((2 * Rnd()) + 1))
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
            ' A missing right neighbour blanks row 2 with "/" and disables resultat2, so that box
            ' takes no input.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            ' Likewise, a missing upper neighbour blanks row 3 and disables resultat3.
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If

            ' total is blanked and disabled only when both extra rows are missing, that is, when
            ' the form holds row 1 alone.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' With chiffremultiple = 1, each filled row's two m labels get nombrechiffre followed
            ' by " x"; nombrechiffre = 3 gives "3 x". Labels of blanked rows are left as they are.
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

        ' Attempt 2 runs only when attempt 1 placed nothing. It tries the piece on the left side
        ' of an odd-suffix host, keyed by the host's g side.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In [Panel1].Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle58_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target point is now 30 to the left of the host. For a host
                                ' at Left 100, the piece's Left must fall between 60 and 80, with
                                ' Top again within 10 of the host's Top.
                                If triangle58_2.Top - ctrl.Top <= 10 And triangle58_2.Top - ctrl.Top >= -10 And triangle58_2.Left - (ctrl.Left - 30) <= 10 And triangle58_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Only a g code of 3 or 4 is accepted. Any other code inside
                                    ' the window rejects the drop at once, as in attempt 1.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g is the first operand of row 1 for this
                                        ' attempt, paired with chiffre1d.
                                        chiffre2g = chiffreg

                                        triangle58_2.Top = ctrl.Top
                                        triangle58_2.Left = ctrl.Left - 30
                                        triangle58_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle58_2.Top = triangle58_1.Top
                                        triangle58_2.Left = triangle58_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' With the piece left of its host, the second side neighbour is to its left: a piece
            ' exactly 30 units before the snapped Left at the same Top, keyed by its d code 2 or
            ' 4.
            If trg2 = 1 Then

                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In [Panel1].Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle58_2.Left - 30 = ctrl2.Left And triangle58_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d fills row 2, paired with chiffre1g, and
                                            ' trd2 marks that row as filled.
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            triangle58_2.Top = triangle58_1.Top
                                            triangle58_2.Left = triangle58_1.Left
                                            triangle58_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If
            ' The vertical-neighbour check is the same 53-unit test as in attempt 1, here writing
            ' chiffre4b and trh2.
            If trg2 = 1 Then

                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In [Panel1].Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle58_2.Top - 53 = ctrl3.Top And triangle58_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else
                                            triangle58_2.Top = triangle58_1.Top
                                            triangle58_2.Left = triangle58_1.Left
                                            triangle58_2.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next


            End If


            ' The overlap check is repeated at the left-snapped position. It sits inside the trg1
            ' = 0 block, so it runs whether or not attempt 2 snapped, and a hit stops attempt 3.
            For h = 1 To 61

                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In [Panel1].Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle58_2.Top = ctrl4.Top And triangle58_2.Left = ctrl4.Left And ctrl4.Name <> "triangle58_2" Then

                                    triangle58_2.Enabled = True
                                    triangle58_2.Top = triangle58_1.Top
                                    triangle58_2.Left = triangle58_1.Left
                                    triangle58_2.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            'lance calcul seul

            If trg2 = 1 Then
                ' For this attempt, row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d
                ' with chiffre1g, and row 3 pairs chiffre4b with chiffre1h. The sign and ordering
                ' rules are the same as in attempt 1.
                Dim calcul As New calculseul
                calcul.Show()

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
                    ' The same 1-or-2 draw as in attempt 1 decides whether the host's value or
                    ' chiffre1d comes first in a product.
                    mul = (Int((2 * Rnd()) + 1))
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
                        mul = (Int((2 * Rnd()) + 1))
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
                        mul = (Int((2 * Rnd()) + 1))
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
                ' Rows with no neighbour are blanked and their result boxes disabled, exactly as
                ' in attempt 1 but driven by trd2 and trh2.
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

                ' The m-label prefixes follow trd2 and trh2 here, so only the rows actually filled
                ' for this attempt get them.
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

        ' Attempt 3 runs only when neither side snapped. It tries the piece directly below an
        ' odd-suffix host, keyed by the host's b side.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In [Panel1].Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle58_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target is the host's Left at 53 units below its Top. A host
                                ' at Top 200, Left 100 accepts a piece Top from 243 to 263 and
                                ' Left from 90 to 110.
                                If triangle58_2.Top - ctrl.Top - 53 <= 10 And triangle58_2.Top - ctrl.Top - 53 >= -10 And triangle58_2.Left - ctrl.Left <= 10 And triangle58_2.Left - ctrl.Left >= -10 Then
                                    ' Any b code from 1 to 4 is accepted, so only a code outside
                                    ' that range in the window rejects the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb

                                        ' The piece is snapped exactly one row height, 53 units,
                                        ' under the host, which the exact-position checks that
                                        ' follow rely on.
                                        triangle58_2.Top = ctrl.Top + 53
                                        triangle58_2.Left = ctrl.Left
                                        triangle58_2.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle58_2.Top = triangle58_1.Top
                                        triangle58_2.Left = triangle58_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next


            ' With the piece below its host, both side neighbours are checked. First comes a
            ' d-coded piece exactly 30 units to the left (codes 2 or 4), which fills chiffre3d and
            ' trd3.
            If trg3 = 1 Then
                For c = 1 To 61

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In [Panel1].Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle58_2.Left - 30 = ctrl2.Left And triangle58_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle58_2.Top = triangle58_1.Top
                                            triangle58_2.Left = triangle58_1.Left
                                            triangle58_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If
            ' Then comes a g-coded piece exactly 30 units to the right (codes 3 or 4), which fills
            ' chiffre4g and trh3. This attempt has no vertical neighbour check.
            If trg3 = 1 Then
                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In [Panel1].Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle58_2.Left + 30 = ctrl3.Left And triangle58_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg

                                            trh3 = 1

                                        Else
                                            triangle58_2.Top = triangle58_1.Top
                                            triangle58_2.Left = triangle58_1.Left
                                            triangle58_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If

            ' The overlap check is repeated at the below-snapped position. It runs inside the trg1
            ' = 0 And trg2 = 0 block whether or not attempt 3 snapped.
            For h = 1 To 61

                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In [Panel1].Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle58_2.Top = ctrl4.Top And triangle58_2.Left = ctrl4.Left And ctrl4.Name <> "triangle58_2" Then

                                    triangle58_2.Enabled = True
                                    triangle58_2.Top = triangle58_1.Top
                                    triangle58_2.Left = triangle58_1.Left

                                    triangle58_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' Here row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d with chiffre1g, and
            ' row 3 pairs chiffre4g with chiffre1d. Each pairing still matches a b, d or g value
            ' with the piece's h, g or d value.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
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
                    mul = (Int((2 * Rnd()) + 1))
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
                        mul = (Int((2 * Rnd()) + 1))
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
                If trh3 = 1 Then


                    ' Row 3 in this attempt comes from the right-hand neighbour, not from one
                    ' above, so its operands are chiffre4g and chiffre1d.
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
                        mul = (Int((2 * Rnd()) + 1))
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
                ' Blanking uses trd3 and trh3 with the same effect as in the two earlier attempts.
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


        ' No attempt snapped, so the piece returns to triangle58_1's position. No snap ran on this
        ' path, so nothing disabled the piece.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle58_2.Top = triangle58_1.Top
            triangle58_2.Left = triangle58_1.Left

        End If

        ' At most one trg flag can be 1 here, since each attempt is gated on the earlier flags
        ' being 0. The counter therefore rises by one per accepted drop, and compteur shows the
        ' new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
