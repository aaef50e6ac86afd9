' Decides where the dragged piece triangle11_6 lands on Panel1 when the mouse is released, and
' opens a calculseul exercise form when it attaches to already placed pieces. It tries three
' attachment modes in order: to the right of a placed odd-numbered triangle, then to its left,
' then hanging below it. Each later mode runs only when the earlier ones did not snap. A side
' joins only when the colour code fits it; couleur1 is set, couleur_triangle() is called and
' couleur is then read, and number lookups follow the same order through chiffre, chiffrage() and
' chiffred, chiffreg or chiffreb. The tr* flags, the chiffre* operands, operation, chiffremultiple
' and compteurtriangle are form-level state shared by the scans, the calculator filling and the
' counter update.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

#Region "Triangle11_6"
    ''' <summary>
    ''' After a drag ends, a refused placement sends the piece back to triangle11_1's position, and
    ''' a successful one leaves it disabled at a grid spot next to its neighbours.
    ''' </summary>
    Private Sub triangle11_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle11_6.MouseUpEvent
        ' Button 2 is the right button. It hides this piece and shows triangle11_1 on top in its
        ' place. The snap logic below does not run for this release.
        If e.button = 2 Then
            triangle11_6.Visible = False
            triangle11_1.Visible = True
            triangle11_1.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears _mouseDown; a release with any button other than 1 or 2
        ' still runs the placement logic but leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags restart at 0 on each release, so an earlier drop's success cannot open a
        ' calculator now. trg1, trg2 and trg3 record which attachment mode snapped, and the
        ' matching trd and trh flags record the two extra neighbours found for that mode.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own side numbers, used as the second operand of each calculator
        ' row: chiffre1g pairs with a neighbour's d side, chiffre1d with a neighbour's g side, and
        ' chiffre1h with a neighbour's b side.
        chiffre1g = 1
        chiffre1d = 5
        chiffre1h = 8

        ' Mode one attaches the piece to the right of a placed piece. Only odd suffixes 1, 3 and 5
        ' are probed, over indices 1 to 61, and a name with no control simply matches nothing.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                ' For example, a = 3 and b = 1 build the name "triangle3_1".
                triangle = "triangle" & a & "_" & b
                ' Each candidate name walks the whole Panel1 control list, so one scan compares
                ' 183 names against every control.
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Disabled marks a piece already fixed in place. The height test allows a
                        ' snap only while this piece's top is at least one triangle1_1 height
                        ' above socle1's top; with socle1.Top at 500 and a height of 50, Top must
                        ' be under 450.
                        If ctrl.Enabled = False And triangle11_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-character "triangle" prefix, so
                            ' "triangle3_1" gives "coul3_1d". A length of 12 reaches past the end
                            ' of any suffix.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for every placed odd piece, including far-away
                            ' ones, but the couleur it leaves is read only when the distance test
                            ' below passes.
                            couleur_triangle()

                            ' The drop is accepted within ±10 px on both axes of the spot 30 px
                            ' right of ctrl. Example: ctrl at Left 100, Top 200 and a drop at Left
                            ' 125, Top 207 give -5 and 7, so the piece snaps to Left 130, Top 200.
                            If triangle11_6.Top - ctrl.Top <= 10 And triangle11_6.Top - ctrl.Top >= -10 And triangle11_6.Left - (ctrl.Left + 30) <= 10 And triangle11_6.Left - (ctrl.Left + 30) >= -10 Then

                                ' The neighbour's d side accepts only codes 1 or 4. Code 4 is
                                ' accepted by all three side checks in this handler.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is given the same coul name through chiffre. Its
                                    ' value is read back from chiffred and becomes the first
                                    ' operand of calculator row one.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snapped position is exact, not the drop point. The later
                                    ' neighbour tests use exact equality and rely on this.
                                    triangle11_6.Top = ctrl.Top
                                    triangle11_6.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed, the same state the
                                    ' scans look for on other pieces.
                                    triangle11_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch sends the piece to triangle11_1's position
                                    ' and leaves the handler at once, with no calculator and no
                                    ' count.
                                    triangle11_6.Top = triangle11_1.Top
                                    triangle11_6.Left = triangle11_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Once snapped, look for a second placed piece touching this piece's right side.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Exact equality is used here, not the ±10 px drop tolerance, so
                                ' only a piece at precisely Left + 30 on the same Top counts.
                                If triangle11_6.Left + 30 = ctrl2.Left And triangle11_6.Top = ctrl2.Top Then
                                    ' That neighbour's g side must be 2 or 4. A mismatch undoes
                                    ' the whole snap, re-enabling the piece, so the drop is
                                    ' neither counted nor given a calculator.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' Stored for calculator row two, where it pairs with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle11_6.Top = triangle11_1.Top
                                        triangle11_6.Left = triangle11_1.Left
                                        triangle11_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Then look for a placed piece exactly 53 px above with the same Left, testing its b side
        ' against codes 3 or 4. Its number goes to chiffre4b for row three, paired with chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' Example: this piece at Top 253 matches a placed piece at Top 200
                                ' with the same Left.
                                If triangle11_6.Top - 53 = ctrl3.Top And triangle11_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle11_6.Top = triangle11_1.Top
                                        triangle11_6.Left = triangle11_1.Left
                                        triangle11_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Even suffixes 2, 4 and 6 name movable pieces like this one. If a placed one already sits
        ' at exactly this position, the drop is refused. This check runs whether or not a snap
        ' happened.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle11_6 has an even suffix
                            ' itself and, once snapped, is disabled at its own position; without
                            ' it every snap would refuse itself.
                            If triangle11_6.Top = ctrl4.Top And triangle11_6.Left = ctrl4.Left And ctrl4.Name <> "triangle11_6" Then
                                triangle11_6.Enabled = True
                                triangle11_6.Top = triangle11_1.Top
                                triangle11_6.Left = triangle11_1.Left
                                triangle11_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' One calculator form opens per successful drop. Show returns at once, so the handler goes
        ' on filling its fields after it is visible.
        If trg1 = 1 Then
            Dim _calculeur1 As New calculseul()
            _calculeur1.Show()

            ' operation picks the sign used in all three rows: 1 gives "+", 2 gives "-", 3 gives
            ' "x" and 4 gives ":".
            If operation = 1 Then
                ' Row one pairs the left neighbour's d number with this piece's g number.
                _calculeur1.chiffre1.Text = chiffre2d
                _calculeur1.chiffre2.Text = chiffre1g
                _calculeur1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger operand goes first. If chiffre2d is 3, the row reads
                ' 3 - 1 against chiffre1g.
                If chiffre2d > chiffre1g Then
                    _calculeur1.chiffre1.Text = chiffre2d
                    _calculeur1.chiffre2.Text = chiffre1g
                Else
                    _calculeur1.chiffre1.Text = chiffre1g
                    _calculeur1.chiffre2.Text = chiffre2d
                End If
                _calculeur1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer. Because Rnd returns a value in [0, 1), Int(2 *
                ' Rnd() + 1) is 1 or 2, which decides the order of the two factors.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    _calculeur1.chiffre1.Text = chiffre2d
                    _calculeur1.chiffre2.Text = chiffre1g
                Else
                    _calculeur1.chiffre1.Text = chiffre1g
                    _calculeur1.chiffre2.Text = chiffre2d
                End If
                _calculeur1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division orders its operands like subtraction, larger first.
                If chiffre2d > chiffre1g Then
                    _calculeur1.chiffre1.Text = chiffre2d
                    _calculeur1.chiffre2.Text = chiffre1g
                Else
                    _calculeur1.chiffre1.Text = chiffre1g
                    _calculeur1.chiffre2.Text = chiffre2d
                End If
                _calculeur1.signe1.Text = ":"
            End If

            ' Row two is filled only when the right-hand neighbour was found.
            If trd1 = 1 Then
                If operation = 1 Then
                    _calculeur1.chiffre3.Text = chiffre3g
                    _calculeur1.chiffre4.Text = chiffre1d
                    _calculeur1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        _calculeur1.chiffre3.Text = chiffre3g
                        _calculeur1.chiffre4.Text = chiffre1d
                    Else
                        _calculeur1.chiffre3.Text = chiffre1d
                        _calculeur1.chiffre4.Text = chiffre3g
                    End If
                    _calculeur1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        _calculeur1.chiffre3.Text = chiffre3g
                        _calculeur1.chiffre4.Text = chiffre1d
                    Else
                        _calculeur1.chiffre3.Text = chiffre1d
                        _calculeur1.chiffre4.Text = chiffre3g
                    End If
                    _calculeur1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        _calculeur1.chiffre3.Text = chiffre3g
                        _calculeur1.chiffre4.Text = chiffre1d
                    Else
                        _calculeur1.chiffre3.Text = chiffre1d
                        _calculeur1.chiffre4.Text = chiffre3g
                    End If
                    _calculeur1.signe2.Text = ":"
                End If
            End If

            ' Row three is filled only when the piece above was found.
            If trh1 = 1 Then
                If operation = 1 Then
                    _calculeur1.chiffre5.Text = chiffre4b
                    _calculeur1.chiffre6.Text = chiffre1h
                    _calculeur1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        _calculeur1.chiffre5.Text = chiffre4b
                        _calculeur1.chiffre6.Text = chiffre1h
                    Else
                        _calculeur1.chiffre5.Text = chiffre1h
                        _calculeur1.chiffre6.Text = chiffre4b
                    End If
                    _calculeur1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        _calculeur1.chiffre5.Text = chiffre4b
                        _calculeur1.chiffre6.Text = chiffre1h
                    Else
                        _calculeur1.chiffre5.Text = chiffre1h
                        _calculeur1.chiffre6.Text = chiffre4b
                    End If
                    _calculeur1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        _calculeur1.chiffre5.Text = chiffre4b
                        _calculeur1.chiffre6.Text = chiffre1h
                    Else
                        _calculeur1.chiffre5.Text = chiffre1h
                        _calculeur1.chiffre6.Text = chiffre4b
                    End If
                    _calculeur1.signe3.Text = ":"
                End If
            End If

            ' A row without a neighbour shows "/" in its operands and result, and its result box
            ' is disabled, so only rows backed by a real contact can be answered.
            If trd1 = 0 Then
                _calculeur1.chiffre3.Text = "/"
                _calculeur1.chiffre4.Text = "/"
                _calculeur1.resultat2.Text = "/"
                _calculeur1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                _calculeur1.chiffre5.Text = "/"
                _calculeur1.chiffre6.Text = "/"
                _calculeur1.resultat3.Text = "/"
                _calculeur1.resultat3.Enabled = False
            End If
            ' When only row one exists, the total box also shows "/" and is disabled.
            If trd1 = 0 And trh1 = 0 Then
                _calculeur1.total.Text = "/"
                _calculeur1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the m labels of each filled row get nombrechiffre
            ' followed by " x". Rows shown as "/" keep their m labels unchanged.
            If chiffremultiple = 1 Then
                _calculeur1.m1.Text = nombrechiffre & " x"
                _calculeur1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    _calculeur1.m3.Text = nombrechiffre & " x"
                    _calculeur1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    _calculeur1.m5.Text = nombrechiffre & " x"
                    _calculeur1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Mode two runs only when mode one did not snap. It attaches the piece to the left of a
        ' placed piece: the target spot is 30 px left of it, and that piece's g side must be 2 or
        ' 4.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle11_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: ctrl at Left 100 and a drop at Left 75 give 75 - 70 =
                                ' 5, inside the tolerance, so the piece snaps to Left 70.
                                If triangle11_6.Top - ctrl.Top <= 10 And triangle11_6.Top - ctrl.Top >= -10 And triangle11_6.Left - (ctrl.Left - 30) <= 10 And triangle11_6.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle11_6.Top = ctrl.Top
                                        ' The snap sets the exact grid position that the following
                                        ' equality checks depend on.
                                        triangle11_6.Left = ctrl.Left - 30
                                        triangle11_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this mode, and nothing in
                                        ' this handler resets it.
                                        gauche = 1
                                    Else
                                        ' As in mode one, a colour mismatch returns the piece to
                                        ' triangle11_1's spot and ends the handler.
                                        triangle11_6.Top = triangle11_1.Top
                                        triangle11_6.Left = triangle11_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Next, a piece exactly 30 px further left, whose d side must be 1 or 4, supplies
            ' chiffre3d for row two.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle11_6.Left - 30 = ctrl2.Left And triangle11_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle11_6.Top = triangle11_1.Top
                                            triangle11_6.Left = triangle11_1.Left
                                            triangle11_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The check above is the same as in mode one: exactly 53 px up on the same Left, b
            ' side 3 or 4. It reuses chiffre4b and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle11_6.Top - 53 = ctrl3.Top And triangle11_6.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle11_6.Top = triangle11_1.Top
                                            triangle11_6.Left = triangle11_1.Left
                                            triangle11_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap refusal as in mode one is repeated after this mode's possible snap.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle11_6.Top = ctrl4.Top And triangle11_6.Left = ctrl4.Left And ctrl4.Name <> "triangle11_6" Then
                                    triangle11_6.Enabled = True
                                    triangle11_6.Top = triangle11_1.Top
                                    triangle11_6.Left = triangle11_1.Left
                                    triangle11_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Here row one pairs chiffre2g with chiffre1d, row two pairs chiffre3d with chiffre1g,
            ' and row three pairs chiffre4b with chiffre1h, so each row matches a neighbour's side
            ' with the side of this piece that touches it.
            If trg2 = 1 Then
                Dim _calculeur2 As New calculseul()
                _calculeur2.Show()

                If operation = 1 Then
                    _calculeur2.chiffre1.Text = chiffre2g
                    _calculeur2.chiffre2.Text = chiffre1d
                    _calculeur2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        _calculeur2.chiffre1.Text = chiffre2g
                        _calculeur2.chiffre2.Text = chiffre1d
                    Else
                        _calculeur2.chiffre1.Text = chiffre1d
                        _calculeur2.chiffre2.Text = chiffre2g
                    End If
                    _calculeur2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        _calculeur2.chiffre1.Text = chiffre2g
                        _calculeur2.chiffre2.Text = chiffre1d
                    Else
                        _calculeur2.chiffre1.Text = chiffre1d
                        _calculeur2.chiffre2.Text = chiffre2g
                    End If
                    _calculeur2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        _calculeur2.chiffre1.Text = chiffre2g
                        _calculeur2.chiffre2.Text = chiffre1d
                    Else
                        _calculeur2.chiffre1.Text = chiffre1d
                        _calculeur2.chiffre2.Text = chiffre2g
                    End If
                    _calculeur2.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        _calculeur2.chiffre3.Text = chiffre3d
                        _calculeur2.chiffre4.Text = chiffre1g
                        _calculeur2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            _calculeur2.chiffre3.Text = chiffre3d
                            _calculeur2.chiffre4.Text = chiffre1g
                        Else
                            _calculeur2.chiffre3.Text = chiffre1g
                            _calculeur2.chiffre4.Text = chiffre3d
                        End If
                        _calculeur2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            _calculeur2.chiffre3.Text = chiffre3d
                            _calculeur2.chiffre4.Text = chiffre1g
                        Else
                            _calculeur2.chiffre3.Text = chiffre1g
                            _calculeur2.chiffre4.Text = chiffre3d
                        End If
                        _calculeur2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            _calculeur2.chiffre3.Text = chiffre3d
                            _calculeur2.chiffre4.Text = chiffre1g
                        Else
                            _calculeur2.chiffre3.Text = chiffre1g
                            _calculeur2.chiffre4.Text = chiffre3d
                        End If
                        _calculeur2.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        _calculeur2.chiffre5.Text = chiffre4b
                        _calculeur2.chiffre6.Text = chiffre1h
                        _calculeur2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            _calculeur2.chiffre5.Text = chiffre4b
                            _calculeur2.chiffre6.Text = chiffre1h
                        Else
                            _calculeur2.chiffre5.Text = chiffre1h
                            _calculeur2.chiffre6.Text = chiffre4b
                        End If
                        _calculeur2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            _calculeur2.chiffre5.Text = chiffre4b
                            _calculeur2.chiffre6.Text = chiffre1h
                        Else
                            _calculeur2.chiffre5.Text = chiffre1h
                            _calculeur2.chiffre6.Text = chiffre4b
                        End If
                        _calculeur2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            _calculeur2.chiffre5.Text = chiffre4b
                            _calculeur2.chiffre6.Text = chiffre1h
                        Else
                            _calculeur2.chiffre5.Text = chiffre1h
                            _calculeur2.chiffre6.Text = chiffre4b
                        End If
                        _calculeur2.signe3.Text = ":"
                    End If
                End If

                ' Rows without a neighbour are marked "/" and disabled, exactly as in mode one.
                If trd2 = 0 Then
                    _calculeur2.chiffre3.Text = "/"
                    _calculeur2.chiffre4.Text = "/"
                    _calculeur2.resultat2.Text = "/"
                    _calculeur2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    _calculeur2.chiffre5.Text = "/"
                    _calculeur2.chiffre6.Text = "/"
                    _calculeur2.resultat3.Text = "/"
                    _calculeur2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    _calculeur2.total.Text = "/"
                    _calculeur2.total.Enabled = False
                End If

                ' The m labels are filled on the same rule as in mode one, only for rows that have
                ' operands.
                If chiffremultiple = 1 Then
                    _calculeur2.m1.Text = nombrechiffre & " x"
                    _calculeur2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        _calculeur2.m3.Text = nombrechiffre & " x"
                        _calculeur2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        _calculeur2.m5.Text = nombrechiffre & " x"
                        _calculeur2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Mode three runs only when both side snaps failed. It hangs the piece 53 px below a
        ' placed piece, whose b side must be 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle11_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: ctrl at Top 200, Left 100 and a drop at Top 260, Left
                                ' 96 give 260 - 200 - 53 = 7 and -4, so the piece snaps to Top
                                ' 253, Left 100.
                                If triangle11_6.Top - ctrl.Top - 53 <= 10 And triangle11_6.Top - ctrl.Top - 53 >= -10 And triangle11_6.Left - ctrl.Left <= 10 And triangle11_6.Left - ctrl.Left >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The piece lands exactly one 53 px step below its upper
                                        ' contact, in the same column.
                                        triangle11_6.Top = ctrl.Top + 53
                                        triangle11_6.Left = ctrl.Left
                                        triangle11_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A colour mismatch on the upper contact sends the piece
                                        ' home and ends the handler.
                                        triangle11_6.Top = triangle11_1.Top
                                        triangle11_6.Left = triangle11_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After hanging, the piece exactly 30 px to the left is checked on its d side (1 or
            ' 4), giving chiffre3d for row two.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle11_6.Left - 30 = ctrl2.Left And triangle11_6.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle11_6.Top = triangle11_1.Top
                                            triangle11_6.Left = triangle11_1.Left
                                            triangle11_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The piece exactly 30 px to the right is checked on its g side (2 or 4), giving
            ' chiffre4g for row three. There is no upward check in this mode, since the upper
            ' contact is the one just snapped.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle11_6.Left + 30 = ctrl3.Left And triangle11_6.Top = ctrl3.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle11_6.Top = triangle11_1.Top
                                            triangle11_6.Left = triangle11_1.Left
                                            triangle11_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap with another placed even-numbered piece refuses this mode's snap as well.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle11_6.Top = ctrl4.Top And triangle11_6.Left = ctrl4.Left And ctrl4.Name <> "triangle11_6" Then
                                    triangle11_6.Enabled = True
                                    triangle11_6.Top = triangle11_1.Top
                                    triangle11_6.Left = triangle11_1.Left
                                    triangle11_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Here row one pairs chiffre2b with chiffre1h, row two pairs chiffre3d with chiffre1g,
            ' and row three pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim _calculeur3 As New calculseul()
                _calculeur3.Show()

                ' The operand ordering by operation follows the same rules as in the other two
                ' modes.
                If operation = 1 Then
                    _calculeur3.chiffre1.Text = chiffre2b
                    _calculeur3.chiffre2.Text = chiffre1h
                    _calculeur3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        _calculeur3.chiffre1.Text = chiffre2b
                        _calculeur3.chiffre2.Text = chiffre1h
                    Else
                        _calculeur3.chiffre1.Text = chiffre1h
                        _calculeur3.chiffre2.Text = chiffre2b
                    End If
                    _calculeur3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        _calculeur3.chiffre1.Text = chiffre2b
                        _calculeur3.chiffre2.Text = chiffre1h
                    Else
                        _calculeur3.chiffre1.Text = chiffre1h
                        _calculeur3.chiffre2.Text = chiffre2b
                    End If
                    _calculeur3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        _calculeur3.chiffre1.Text = chiffre2b
                        _calculeur3.chiffre2.Text = chiffre1h
                    Else
                        _calculeur3.chiffre1.Text = chiffre1h
                        _calculeur3.chiffre2.Text = chiffre2b
                    End If
                    _calculeur3.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        _calculeur3.chiffre3.Text = chiffre3d
                        _calculeur3.chiffre4.Text = chiffre1g
                        _calculeur3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            _calculeur3.chiffre3.Text = chiffre3d
                            _calculeur3.chiffre4.Text = chiffre1g
                        Else
                            _calculeur3.chiffre3.Text = chiffre1g
                            _calculeur3.chiffre4.Text = chiffre3d
                        End If
                        _calculeur3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            _calculeur3.chiffre3.Text = chiffre3d
                            _calculeur3.chiffre4.Text = chiffre1g
                        Else
                            _calculeur3.chiffre3.Text = chiffre1g
                            _calculeur3.chiffre4.Text = chiffre3d
                        End If
                        _calculeur3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            _calculeur3.chiffre3.Text = chiffre3d
                            _calculeur3.chiffre4.Text = chiffre1g
                        Else
                            _calculeur3.chiffre3.Text = chiffre1g
                            _calculeur3.chiffre4.Text = chiffre3d
                        End If
                        _calculeur3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        _calculeur3.chiffre5.Text = chiffre4g
                        _calculeur3.chiffre6.Text = chiffre1d
                        _calculeur3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            _calculeur3.chiffre5.Text = chiffre4g
                            _calculeur3.chiffre6.Text = chiffre1d
                        Else
                            _calculeur3.chiffre5.Text = chiffre1d
                            _calculeur3.chiffre6.Text = chiffre4g
                        End If
                        _calculeur3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            _calculeur3.chiffre5.Text = chiffre4g
                            _calculeur3.chiffre6.Text = chiffre1d
                        Else
                            _calculeur3.chiffre5.Text = chiffre1d
                            _calculeur3.chiffre6.Text = chiffre4g
                        End If
                        _calculeur3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            _calculeur3.chiffre5.Text = chiffre4g
                            _calculeur3.chiffre6.Text = chiffre1d
                        Else
                            _calculeur3.chiffre5.Text = chiffre1d
                            _calculeur3.chiffre6.Text = chiffre4g
                        End If
                        _calculeur3.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are marked "/" and disabled in the same way as in the other modes.
                If trd3 = 0 Then
                    _calculeur3.chiffre3.Text = "/"
                    _calculeur3.chiffre4.Text = "/"
                    _calculeur3.resultat2.Text = "/"
                    _calculeur3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    _calculeur3.chiffre5.Text = "/"
                    _calculeur3.chiffre6.Text = "/"
                    _calculeur3.resultat3.Text = "/"
                    _calculeur3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    _calculeur3.total.Text = "/"
                    _calculeur3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    _calculeur3.m1.Text = nombrechiffre & " x"
                    _calculeur3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        _calculeur3.m3.Text = nombrechiffre & " x"
                        _calculeur3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        _calculeur3.m5.Text = nombrechiffre & " x"
                        _calculeur3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No mode snapped and no refusal path left early, so the piece goes back to triangle11_1's
        ' position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle11_6.Top = triangle11_1.Top
            triangle11_6.Left = triangle11_1.Left
        End If

        ' Each successful drop adds one to compteurtriangle and shows it in compteur. Refused
        ' drops have already exited, so they never reach this count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
#End Region

End Class
