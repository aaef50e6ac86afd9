' Handles releasing the mouse over the draggable triangle piece triangle24_2 on Panel1. A right
' click swaps it for triangle24_3. Otherwise the handler tries up to three placements against
' disabled odd-suffixed triangles: to their right, then to their left, then below them. When the
' piece attaches, it checks the exactly adjacent disabled neighbours for matching colour codes,
' rejects overlaps with disabled even-suffixed triangles, and opens a calculseul window filled
' with number pairs. It reads and writes many class-level fields shared with couleur_triangle and
' chiffrage: couleur1/couleur, chiffre and chiffred/chiffreg/chiffreb, operation, chiffremultiple,
' nombrechiffre and compteurtriangle.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Control flow is first-match: the right-of attachment wins, the left-of attempt runs only if
    ''' it failed (trg1 = 0), and the below attempt runs only if both failed. Any colour mismatch or
    ''' overlap sends the piece back to triangle24_1's position and leaves through Exit Sub, so no
    ''' calculation window opens and the counter is not incremented.
    ''' </summary>
    Private Sub triangle24_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle24_2.MouseUpEvent

        ' Button 2 hands over to the alternative piece triangle24_3 and ends the handler before
        ' any placement logic runs, so a right click never snaps or counts a piece.
        If e.button = 2 Then
            Me.triangle24_2.Visible = False
            Me.triangle24_3.Visible = True
            Me.triangle24_3.BringToFront()
            Exit Sub

        End If

        ' Only button 1 clears the drag flag, but the placement logic below still runs for any
        ' button other than 2.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The tr* flags record, per attachment attempt (suffix 1 = right of, 2 = left of, 3 =
        ' below), whether the main contact (g) and the two side contacts (d, h) were found. They
        ' must start at zero on every release because the later blocks branch on them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These three fixed values are this piece's own numbers for its g, d and h sides. Each one
        ' is paired with a neighbour's number in the calculation window, e.g. chiffre1g = 6 is
        ' paired with chiffre2d in the right-of case.
        chiffre1g = 6
        chiffre1d = 9
        chiffre1h = 4

        ' Scans every name "triangle<1..61>_<1,3,5>" and looks each one up in Panel1.Controls by
        ' name. Names that have no control are simply never matched.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' Only disabled triangles are candidates, because in this handler Enabled
                        ' = False is what marks a piece as placed. The piece must also be dropped
                        ' more than one triangle height above socle1's top, otherwise no
                        ' attachment is tried here.
                        If ctrl.Enabled = False And Me.triangle24_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the 8-character "triangle" prefix, so
                            ' "triangle7_3" gives "coul7_3d". The trailing letter selects which
                            ' side of that placed triangle is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 has to be assigned before couleur_triangle is called,
                            ' because couleur is tested right after the call.
                            couleur_triangle()
                            ' This is the snap tolerance. The piece's Top must be within ±10 px of
                            ' the target's Top, and its Left within ±10 px of target.Left + 30.
                            ' For example, a target at (Left 200, Top 100) accepts a drop at Left
                            ' 235 (235 − 230 = 5) but not at Left 245.
                            If Me.triangle24_2.Top - ctrl.Top <= 10 And Me.triangle24_2.Top - ctrl.Top >= -10 And Me.triangle24_2.Left - (ctrl.Left + 30) <= 10 And Me.triangle24_2.Left - (ctrl.Left + 30) >= -10 Then

                                ' The target's d side accepts couleur 1 or 4 only. Any other value
                                ' rejects the drop outright.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffre is set before chiffrage is called, and chiffred is
                                    ' read straight after, so the call order must stay as it is.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is moved to the exact offset (same Top, Left +
                                    ' 30). The neighbour searches below depend on this, because
                                    ' they compare coordinates with = rather than a tolerance.
                                    Me.triangle24_2.Top = ctrl.Top
                                    Me.triangle24_2.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed for later scans of
                                    ' Panel1, including the overlap check further down, which is
                                    ' why that check has to exclude triangle24_2 by name.
                                    Me.triangle24_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Colour mismatch: the piece returns to triangle24_1's
                                    ' position. Enabled was not changed on this path, so it does
                                    ' not need restoring.
                                    Me.triangle24_2.Top = Me.triangle24_1.Top
                                    Me.triangle24_2.Left = Me.triangle24_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' After a right-of snap, this looks for a placed triangle exactly 30 px further right at
        ' the same Top. Its g side must then match the piece.
        If trg1 = 1 Then

            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality only works because the snap above set the piece's
                                ' coordinates precisely. A neighbour that is off by even one pixel
                                ' is ignored, and trd1 stays 0.
                                If Me.triangle24_2.Left + 30 = ctrl2.Left And Me.triangle24_2.Top = ctrl2.Top Then

                                    ' The neighbour's g side accepts couleur 3 or 4. Its number is
                                    ' stored in chiffre3g to be paired with this piece's
                                    ' chiffre1d.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The rejection happens after the snap disabled the piece,
                                        ' so Enabled is set back to True before the piece is
                                        ' returned.
                                        Me.triangle24_2.Top = Me.triangle24_1.Top
                                        Me.triangle24_2.Left = Me.triangle24_1.Left
                                        Me.triangle24_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' This looks for a placed triangle whose Top is exactly 53 px above the piece at the same
        ' Left. Its b side must have couleur 2 or 4, and its number becomes chiffre4b, paired with
        ' chiffre1h.
        If trg1 = 1 Then

            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If Me.triangle24_2.Top - 53 = ctrl3.Top And Me.triangle24_2.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        Me.triangle24_2.Top = Me.triangle24_1.Top
                                        Me.triangle24_2.Left = Me.triangle24_1.Left
                                        Me.triangle24_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next

        End If

        ' Overlap check against the even-suffixed triangles (_2, _4, _6). A disabled one sitting
        ' at exactly the piece's coordinates means the spot is taken, so the drop is undone.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle24_2 is itself in the
                            ' scanned range (h = 24, i = 2). After a snap it is disabled and at
                            ' its own coordinates, so without the exclusion every snap would be
                            ' rejected.
                            If Me.triangle24_2.Top = ctrl4.Top And Me.triangle24_2.Left = ctrl4.Left And Not (ctrl4.Name = "triangle24_2") Then

                                Me.triangle24_2.Enabled = True
                                Me.triangle24_2.Top = Me.triangle24_1.Top
                                Me.triangle24_2.Left = Me.triangle24_1.Left
                                Me.triangle24_2.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Each successful right-of drop creates and shows a new calculseul window. Row 1 is always
        ' filled, while rows 2 and 3 depend on trd1 and trh1.
        If trg1 = 1 Then
            Dim calcul1 As New calculseul
            calcul1.Show()
            ' Operation 1 keeps the neighbour's number first and the piece's number second.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For subtraction the larger value goes first. For example, chiffre2d = 3 and
                ' chiffre1g = 6 give chiffre1 = 6, chiffre2 = 3.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the order is random. Int(2 * Rnd() + 1) yields 1 or 2, since
                ' Rnd returns values in [0, 1), so each order is equally likely.
                Randomize()
                mul = Int((2 * Rnd()) + (1))
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division uses the same larger-first ordering as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"

            End If

            ' The second row is filled only when the right-hand neighbour matched. It pairs
            ' chiffre3g with the piece's d number.
            If trd1 = 1 Then

                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + (1))
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"

                End If
            End If

            ' The third row pairs the number from the triangle above (chiffre4b) with the piece's
            ' h number.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4b
                    calcul1.chiffre6.Text = chiffre1h
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + (1))
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                    Else
                        calcul1.chiffre5.Text = chiffre1h
                        calcul1.chiffre6.Text = chiffre4b
                    End If
                    calcul1.signe3.Text = ":"

                End If
            End If

            ' Rows with no neighbour are shown as "/" and their result box is disabled, so the
            ' window shows only the pairs that exist.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If


            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If

            ' The total box is disabled only when both optional rows are missing. With one
            ' optional row present it stays usable.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled operand gets a prefix label of nombrechiffre
            ' followed by " x". Labels for missing rows are left untouched.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"

                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' This is the fallback when the right-of attachment did not happen: try to place the piece
        ' to the left of a placed triangle.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And Me.triangle24_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same ±10 px tolerance applies, now around target.Left − 30.
                                ' For example, a target at Left 200 accepts a drop whose Left lies
                                ' between 160 and 180.
                                If Me.triangle24_2.Top - ctrl.Top <= 10 And Me.triangle24_2.Top - ctrl.Top >= -10 And Me.triangle24_2.Left - (ctrl.Left - 30) <= 10 And Me.triangle24_2.Left - (ctrl.Left - 30) >= -10 Then

                                    ' The target's g side must have couleur 3 or 4. Its number
                                    ' becomes chiffre2g, paired with this piece's chiffre1d.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        Me.triangle24_2.Top = ctrl.Top
                                        Me.triangle24_2.Left = ctrl.Left - 30
                                        Me.triangle24_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this left-of path. The flag is not
                                        ' read anywhere in this handler.
                                        gauche = 1
                                    Else
                                        Me.triangle24_2.Top = Me.triangle24_1.Top
                                        Me.triangle24_2.Left = Me.triangle24_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After a left-of snap, this looks for a placed triangle exactly 30 px further left at
            ' the same Top. Its d side must have couleur 1 or 4, and its number becomes chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If Me.triangle24_2.Left - 30 = ctrl2.Left And Me.triangle24_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            Me.triangle24_2.Top = Me.triangle24_1.Top
                                            Me.triangle24_2.Left = Me.triangle24_1.Left
                                            Me.triangle24_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same check as for the right-of case: a placed triangle exactly 53 px above at the
            ' same Left, with its b side coloured 2 or 4.
            If trg2 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If Me.triangle24_2.Top - 53 = ctrl3.Top And Me.triangle24_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else
                                            Me.triangle24_2.Top = Me.triangle24_1.Top
                                            Me.triangle24_2.Left = Me.triangle24_1.Left
                                            Me.triangle24_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next

            End If

            ' This overlap check runs whenever trg1 = 0, even if no left-of snap happened. In that
            ' case the piece is still enabled, so it matches nothing.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If Me.triangle24_2.Top = ctrl4.Top And Me.triangle24_2.Left = ctrl4.Left And Not (ctrl4.Name = "triangle24_2") Then

                                    Me.triangle24_2.Enabled = True
                                    Me.triangle24_2.Top = Me.triangle24_1.Top
                                    Me.triangle24_2.Left = Me.triangle24_1.Left
                                    Me.triangle24_2.Enabled = True
                                    Exit Sub

                                End If

                            End If
                        End If
                    Next
                Next
            Next


            ' The window layout for the left-of case: row 1 pairs chiffre2g with chiffre1d, row 2
            ' pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Larger first for subtraction. For example, chiffre2g = 8 and chiffre1d = 9
                    ' give chiffre1 = 9, chiffre2 = 8.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Again the order is a 50/50 random choice for multiplication.
                    Randomize()
                    mul = Int((2 * Rnd()) + (1))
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

                ' Row 2 exists only when the left-hand neighbour matched (trd2).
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
                        mul = Int((2 * Rnd()) + (1))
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

                ' Row 3 exists only when the triangle above matched (trh2).
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + (1))
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = ":"

                    End If
                End If


                ' The same "/" placeholders and disabled result boxes are used for missing rows as
                ' in the right-of case.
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

                ' The total box is disabled only if neither optional row was filled.
                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If

                ' Multiplier labels are set for row 1 always, and for rows 2 and 3 only when those
                ' rows exist.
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
        ' This is reached only when neither sideways attachment happened: try to place the piece
        ' directly below a placed triangle.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And Me.triangle24_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The vertical offset is 53 px with ±10 px tolerance, and the
                                ' horizontal offset is 0 ± 10. For example, a target at Top 100
                                ' accepts a drop whose Top lies between 143 and 163 at nearly the
                                ' same Left.
                                If Me.triangle24_2.Top - ctrl.Top - 53 <= 10 And Me.triangle24_2.Top - ctrl.Top - 53 >= -10 And Me.triangle24_2.Left - ctrl.Left <= 10 And Me.triangle24_2.Left - ctrl.Left >= -10 Then

                                    ' The target's b side must have couleur 2 or 4. Its number
                                    ' becomes chiffre2b, paired with this piece's chiffre1h.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The piece is snapped exactly 53 px below the target, so
                                        ' the exact-match neighbour searches that follow can find
                                        ' side triangles.
                                        Me.triangle24_2.Top = ctrl.Top + 53
                                        Me.triangle24_2.Left = ctrl.Left
                                        Me.triangle24_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        Me.triangle24_2.Top = Me.triangle24_1.Top
                                        Me.triangle24_2.Left = Me.triangle24_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This looks for a placed triangle exactly 30 px to the left at the same Top. Its d
            ' side must have couleur 1 or 4, and its number becomes chiffre3d, paired with
            ' chiffre1g.
            If trg3 = 1 Then

                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If Me.triangle24_2.Left - 30 = ctrl2.Left And Me.triangle24_2.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()


                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else
                                            Me.triangle24_2.Top = Me.triangle24_1.Top
                                            Me.triangle24_2.Left = Me.triangle24_1.Left
                                            Me.triangle24_2.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This looks for a placed triangle exactly 30 px to the right at the same Top. Its g
            ' side must have couleur 3 or 4, and its number becomes chiffre4g, paired with
            ' chiffre1d.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If Me.triangle24_2.Left + 30 = ctrl3.Left And Me.triangle24_2.Top = ctrl3.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            Me.triangle24_2.Top = Me.triangle24_1.Top
                                            Me.triangle24_2.Left = Me.triangle24_1.Left
                                            Me.triangle24_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The final overlap check also runs when no below snap occurred. The piece is then
            ' still enabled and cannot be rejected here.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If Me.triangle24_2.Top = ctrl4.Top And Me.triangle24_2.Left = ctrl4.Left And Not (ctrl4.Name = "triangle24_2") Then

                                    Me.triangle24_2.Enabled = True
                                    Me.triangle24_2.Top = Me.triangle24_1.Top
                                    Me.triangle24_2.Left = Me.triangle24_1.Left
                                    Me.triangle24_2.Enabled = True
                                    Exit Sub

                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' The window layout for the below case: row 1 pairs chiffre2b with chiffre1h, row 2
            ' pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Larger first for subtraction. For example, chiffre2b = 2 and chiffre1h = 4
                    ' give chiffre1 = 4, chiffre2 = 2.
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + (1))
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = ":"

                End If

                ' Row 2 is filled only when the left-hand neighbour matched (trd3).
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
                        mul = Int((2 * Rnd()) + (1))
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

                ' Row 3 is filled only when the right-hand neighbour matched (trh3).
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + (1))
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = ":"

                    End If
                End If

                ' Missing rows are shown as "/" with their result boxes disabled.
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

                ' The total box is disabled only if both optional rows are missing.
                If trd3 = 0 And trh3 = 0 Then

                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If

                ' Multiplier labels follow the same rule as in the other two cases.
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
        ' No attachment was found in any direction, so the piece goes back to triangle24_1's
        ' position. It was never disabled on this path, so Enabled needs no reset.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            Me.triangle24_2.Top = Me.triangle24_1.Top
            Me.triangle24_2.Left = Me.triangle24_1.Left

        End If
        ' The counter moves by one per successful placement. The rejection paths have already
        ' exited, so only drops that passed every colour and overlap check reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
