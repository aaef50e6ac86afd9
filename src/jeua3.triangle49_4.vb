' Handles the release of the draggable piece triangle49_4 on Panel1. A right-button release swaps
' it for triangle49_5; any other release tries to snap it beside a piece already fixed on the
' board, where a fixed piece is a disabled control named triangleN_M. Three anchor modes are tried
' in order: to the right of an odd-numbered piece, to its left, then below it. Each mode also
' checks the piece's two other sides for neighbours, setting couleur1 or chiffre before calling
' couleur_triangle or chiffrage and then reading couleur, chiffred, chiffreg or chiffreb. A colour
' mismatch or an exact overlap sends the piece back to triangle49_1's position; a success fills a
' new calculseul form with one operand pair per touching side and increases the shared
' compteurtriangle.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every release ends in one of three ways: a swap to triangle49_5, a rejection that moves the
    ''' piece back to triangle49_1's position and leaves through Exit Sub, or a placement that opens
    ''' a calculseul form and bumps the counter. Most of the values it uses are class-level fields
    ''' shared with couleur_triangle, chiffrage and the other handlers, so their order of assignment
    ''' matters.
    ''' </summary>
    Private Sub triangle49_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle49_4.MouseUpEvent
        ' Button value 2 is the right button. This branch returns before the flags are reset, so a
        ' swap changes no placement state and does not touch the counter.
        If e.button = 2 Then
            triangle49_4.Visible = False
            Me.triangle49_5.Visible = True
            Me.triangle49_5.BringToFront()
            Exit Sub
        End If
        ' Only a left release clears the shared _mouseDown flag. Other non-right buttons still run
        ' the whole placement logic below but leave _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = 0
        End If
        ' The nine flags record, per anchor mode 1, 2 and 3, whether an anchor was found (trg),
        ' whether a side neighbour was found (trd) and whether the other neighbour was found
        ' (trh). They are class fields read by the form-filling and counter code, so resetting
        ' them here keeps a value of 1 from an earlier release from adding rows for sides that are
        ' not touching now.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are triangle49_4's own side values, written on every release. Each is paired with
        ' the value read from the neighbour touching that side: chiffre1g for the g side,
        ' chiffre1d for the d side and chiffre1h for the h side.
        chiffre1g = 1
        chiffre1d = 2
        chiffre1h = 8

        ' Phase 1 looks for an anchor piece to the left of this one. It builds each odd-numbered
        ' name from triangle1_1 to triangle61_5 (61 × 3 = 183 names) and compares every name with
        ' every control in Panel1. Only disabled controls count as fixed pieces.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor is only considered while the piece's top lies above socle1.Top
                        ' minus one piece height. Below that line no phase finds an anchor, and
                        ' the piece ends up back at triangle49_1's position.
                        If ctrl.Enabled = False And (triangle49_4.Top < (socle1.Top - triangle1_1.Height)) Then
                            ' Mid from character 9 drops the eight-character prefix "triangle".
                            ' For example, "triangle12_3" gives "12_3", so couleur1 becomes
                            ' "coul12_3d". A length of 12 is more than any name here needs.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"

                            ' couleur_triangle is called with couleur1 already set, and couleur is
                            ' tested afterwards. The call runs for every fixed odd piece, even
                            ' those that turn out to be too far away.
                            couleur_triangle()
                            ' This is the snap window: the piece must be within 10 px, both
                            ' vertically and horizontally, of the spot 30 px right of ctrl. With
                            ' ctrl at Top 200, Left 100 and the piece at 207, 136, the differences
                            ' are 7 and 136 − 130 = 6, so the piece snaps to 200, 130.
                            If (triangle49_4.Top - ctrl.Top <= 10) And (triangle49_4.Top - ctrl.Top >= -10) And (triangle49_4.Left - (ctrl.Left + 30) <= 10) And (triangle49_4.Left - (ctrl.Left + 30) >= -10) Then
                                ' The anchor's d side accepts only colour values 3 or 4. Any other
                                ' value rejects the drop.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre is set before chiffrage is called, and chiffred is
                                    ' read straight after, so the result belongs to this anchor.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"

                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates matters because the neighbour
                                    ' and overlap tests below use exact equality. Disabling the
                                    ' piece marks it as fixed, the same test applied to every
                                    ' other piece. The loop keeps running after a match, so any
                                    ' later control in range is tested against the snapped
                                    ' position.
                                    triangle49_4.Top = ctrl.Top
                                    triangle49_4.Left = ctrl.Left + 30
                                    triangle49_4.Enabled = 0
                                    trg1 = 1
                                Else
                                    ' A rejection returns the piece to triangle49_1's position and
                                    ' ends the handler. No form is shown and the counter is
                                    ' unchanged.
                                    triangle49_4.Top = triangle49_1.Top
                                    triangle49_4.Left = triangle49_1.Left

                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next

        Next

        ' With the piece snapped, this looks for a fixed odd piece touching its far side: exactly
        ' 30 px to the right at the same Top. For example, a piece snapped at Left 130 needs a
        ' neighbour at Left 160.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Here the neighbour's g side is read, because that side faces
                                ' this piece's d side.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If (triangle49_4.Left + 30 = ctrl2.Left) And (triangle49_4.Top = ctrl2.Top) Then
                                    ' The neighbour's g side accepts any colour from 1 to 4. A
                                    ' value outside that range rejects the drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' chiffre3g keeps the neighbour's value for the second row
                                        ' of the form, where it is paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' By this point the piece has already been snapped and
                                        ' disabled. The rejection therefore also sets Enabled back
                                        ' to 1 so the piece can be dragged again.
                                        triangle49_4.Top = triangle49_1.Top
                                        triangle49_4.Left = triangle49_1.Left
                                        triangle49_4.Enabled = 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' This is the vertical neighbour check. It looks for a fixed odd piece exactly 53 px
        ' higher at the same Left and reads that piece's b side, which is paired with chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)


                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                ' For example, a piece snapped at Top 200 matches only a control
                                ' at Top 147 with the same Left.
                                If triangle49_4.Top - 53 = ctrl3.Top And triangle49_4.Left = ctrl3.Left Then
                                    ' The b side accepts only colour values 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        ' chiffre4b feeds the third row of the form.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle49_4.Top = triangle49_1.Top
                                        triangle49_4.Left = triangle49_1.Left
                                        triangle49_4.Enabled = 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The overlap check runs whether or not an anchor was found. It rejects the drop if an
        ' even-numbered fixed piece (index 2, 4 or 6) sits at exactly the same Top and Left.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)


                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle49_4 is itself in the even-numbered set and is disabled once
                            ' snapped, so without the name test it would always match itself and
                            ' be rejected.
                            If triangle49_4.Top = ctrl4.Top And triangle49_4.Left = ctrl4.Left And ctrl4.Name <> "triangle49_4" Then
                                ' Setting Enabled back to 1 undoes the snap's disabling before the
                                ' piece is moved home.
                                triangle49_4.Enabled = 1
                                triangle49_4.Top = triangle49_1.Top
                                triangle49_4.Left = triangle49_1.Left
                                triangle49_4.Enabled = 1
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next
        Next
        ' The form is built only when phase 1 anchored the piece. Each placement creates its own
        ' calculseul instance. Show is not modal, so the handler keeps filling the form's labels
        ' after it appears.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' Row 1 pairs the anchor's value chiffre2d with the piece's chiffre1g. The value of
            ' operation picks the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". For any other
            ' value, no row-1 text is written here.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For subtraction, the value that compares greater goes first. With chiffre2d 5
                ' and chiffre1g 1, the row reads 5 - 1; with chiffre2d 1, it reads 1 - 1, because
                ' equal values take the Else branch.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer. Rnd lies in [0, 1), so 2 * Rnd + 1 lies in [1,
                ' 3), and Int gives 1 or 2. Each operand order is therefore about equally likely
                ' for multiplication.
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
                ' Division uses the same larger-first rule as subtraction, so the greater value is
                ' written as the dividend.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else

                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the far-side neighbour was found. It pairs chiffre3g with
            ' chiffre1d using the same per-operation ordering rules as row 1.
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

            ' Row 3 is filled only when the piece above was found. It pairs chiffre4b with
            ' chiffre1h.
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
                    mul = Int((2 * Rnd()) + 1)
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

            ' A side with no neighbour shows "/" in its operands and its result box. That result
            ' box is disabled, so only touching sides need answers.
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
            ' The total box is disabled only when both optional rows are absent. A lone row-1 pair
            ' gets no total.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If


            ' When chiffremultiple is 1, each operand label of an active row gets nombrechiffre
            ' followed by " x". Row 1 is always active once the piece is anchored, so m1 and m2
            ' are always set.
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


        ' Phase 2 runs only when phase 1 found no anchor. Here the piece snaps to the left of a
        ' fixed odd piece, at ctrl.Left − 30. The anchor's g side is read and checked for colours
        ' 1 to 4, and its value is paired with chiffre1d.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And (triangle49_4.Top < (socle1.Top - triangle1_1.Height)) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"

                                couleur_triangle()
                                ' For example, with ctrl at Left 100 and the piece at Left 75, the
                                ' difference is 75 − 70 = 5, which is within 10, so the piece
                                ' snaps to Left 70. Top uses the same ±10 window.
                                If (triangle49_4.Top - ctrl.Top <= 10) And (triangle49_4.Top - ctrl.Top >= -10) And (triangle49_4.Left - (ctrl.Left - 30) <= 10) And (triangle49_4.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"

                                        chiffrage()
                                        chiffre2g = chiffreg
                                        ' As in phase 1, snapping to the exact spot makes the
                                        ' exact-equality neighbour tests possible, and disabling
                                        ' marks the piece as fixed.
                                        triangle49_4.Top = ctrl.Top
                                        triangle49_4.Left = ctrl.Left - 30
                                        triangle49_4.Enabled = 0
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' A colour mismatch on the anchor returns the piece home
                                        ' and ends the handler before any flag is read.
                                        triangle49_4.Top = triangle49_1.Top
                                        triangle49_4.Left = triangle49_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' The far side is now to the left: a fixed odd piece exactly 30 px left at the same
            ' Top. Its d side must show colour 3 or 4. For example, a piece snapped at Left 70
            ' needs a neighbour at Left 40.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle49_4.Left - 30 = ctrl2.Left) And (triangle49_4.Top = ctrl2.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            ' chiffre3d holds that neighbour's value for row 2,
                                            ' where it is paired with chiffre1g, the piece's side
                                            ' facing it.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' The piece is disabled by the snap at this point, so
                                            ' the rejection re-enables it.
                                            triangle49_4.Top = triangle49_1.Top
                                            triangle49_4.Left = triangle49_1.Left
                                            triangle49_4.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same vertical test as phase 1: 53 px above, same Left, b side, colours 1
            ' or 4. It writes the same chiffre4b field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle49_4.Top - 53 = ctrl3.Top And triangle49_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle49_4.Top = triangle49_1.Top
                                            triangle49_4.Left = triangle49_1.Left
                                            triangle49_4.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap rule is repeated inside the phase-2 block so it also applies to a piece
            ' snapped to the left. The name test again excludes triangle49_4 itself.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle49_4.Top = ctrl4.Top And triangle49_4.Left = ctrl4.Left And ctrl4.Name <> "triangle49_4" Then

                                    ' This re-enables the piece because the phase-2 snap may have
                                    ' disabled it.
                                    triangle49_4.Enabled = 1
                                    triangle49_4.Top = triangle49_1.Top
                                    triangle49_4.Left = triangle49_1.Left
                                    triangle49_4.Enabled = 1
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' The form is built only for a phase-2 anchor. Row 1 pairs chiffre2g with chiffre1d;
            ' the ordering rules per operation match phase 1.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' This uses the same larger-first rule for subtraction: with chiffre2g 2 and
                    ' chiffre1d 7, the row reads 7 - 2.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d

                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If

                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' The same 1-or-2 coin flip as before sets the operand order for
                    ' multiplication.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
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
                ' Row 2 pairs the left neighbour's chiffre3d with chiffre1g.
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Row 3 is identical to phase 1's third row, since the vertical neighbour check is
                ' the same.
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
                        mul = Int((2 * Rnd()) + 1)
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

                ' This blanks and disables the row-2 cells when the piece has no left neighbour.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                ' This blanks and disables the row-3 cells when there is no piece above.
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                ' Without either optional row, there is nothing to sum, so the total is blanked
                ' and disabled.
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If

                ' The same nombrechiffre label prefix as phase 1 is applied to the active phase-2
                ' rows.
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
        ' Phase 3 runs only when neither side anchor matched. Here the piece snaps directly below
        ' a fixed odd piece, 53 px lower at the same Left. The anchor's b side is read and checked
        ' for colours 1 or 4, and its value is paired with chiffre1h.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And (triangle49_4.Top < (socle1.Top - triangle1_1.Height)) Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"

                                couleur_triangle()
                                ' For example, with ctrl at Top 100, Left 200 and the piece at Top
                                ' 158, Left 195, the differences are 158 − 100 − 53 = 5 and 195 −
                                ' 200 = −5. Both are within 10, so the piece snaps to Top 153,
                                ' Left 200.
                                If (triangle49_4.Top - ctrl.Top - 53 <= 10) And (triangle49_4.Top - ctrl.Top - 53 >= -10) And (triangle49_4.Left - ctrl.Left <= 10) And (triangle49_4.Left - ctrl.Left >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"

                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The exact Top of ctrl.Top + 53 lets the later equality
                                        ' tests line up with pieces on the same row.
                                        triangle49_4.Top = ctrl.Top + 53
                                        triangle49_4.Left = ctrl.Left
                                        triangle49_4.Enabled = 0
                                        trg3 = 1
                                    Else
                                        triangle49_4.Top = triangle49_1.Top
                                        triangle49_4.Left = triangle49_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' The left neighbour must be exactly 30 px left at the same Top. Its d side must show
            ' colour 3 or 4, and it feeds row 2 through chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If (triangle49_4.Left - 30 = ctrl2.Left) And (triangle49_4.Top = ctrl2.Top) Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1


                                        Else
                                            ' The snapped and disabled piece is re-enabled as it
                                            ' is sent home.
                                            triangle49_4.Top = triangle49_1.Top
                                            triangle49_4.Left = triangle49_1.Left
                                            triangle49_4.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The right neighbour must be exactly 30 px right at the same Top. Its g side accepts
            ' colours 1 to 4, and it feeds row 3 through chiffre4g and trh3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle49_4.Left + 30 = ctrl3.Left And triangle49_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            ' chiffre4g is written only in this phase; it is
                                            ' paired with chiffre1d in row 3.
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle49_4.Top = triangle49_1.Top
                                            triangle49_4.Left = triangle49_1.Left
                                            triangle49_4.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap rejection is repeated for a piece snapped in phase 3, again excluding
            ' triangle49_4's own name.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle49_4.Top = ctrl4.Top And triangle49_4.Left = ctrl4.Left And ctrl4.Name <> "triangle49_4" Then

                                    triangle49_4.Enabled = 1
                                    triangle49_4.Top = triangle49_1.Top
                                    triangle49_4.Left = triangle49_1.Left
                                    triangle49_4.Enabled = 1
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' The form is built only for a phase-3 anchor. Row 1 pairs chiffre2b with chiffre1h,
            ' row 2 pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' Subtraction uses the larger-first rule: with chiffre2b 4 and chiffre1h 8,
                    ' the row reads 8 - 4.
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h

                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If

                    calcul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    ' This is the same random operand order for multiplication as in the other
                    ' rows.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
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

                ' This is row 2 for the left neighbour, using the same ordering rules as the
                ' matching rows of phases 1 and 2.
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' This is row 3 for the right neighbour. Its operands come from chiffre4g and
                ' chiffre1d rather than from the vertical check used in the other phases.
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
                        mul = Int((2 * Rnd()) + 1)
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

                ' Missing rows are blanked and disabled exactly as in the other phases.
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


                ' The nombrechiffre label prefix is applied to the active phase-3 rows.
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
        ' This point is reached only when no phase found an anchor, because rejections leave
        ' earlier through Exit Sub. That includes a drop below the height line, and the loose
        ' piece is moved back to triangle49_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle49_4.Top = triangle49_1.Top
            triangle49_4.Left = triangle49_1.Left

        End If
        ' The counter rises once per successful placement, whichever phase anchored the piece. Its
        ' value is assigned to compteur.Text directly.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
