' Handles the drop of the draggable piece triangle37_2 on Panel1. It tries to snap the piece
' beside a piece already placed there, checks the colour codes of the sides that touch, and opens
' a calculseul form listing the operations to solve. Placed pieces are recognised by Enabled =
' False and by names of the form triangle<n>_<m>. couleur_triangle and chiffrage take their input
' from the shared fields couleur1 and chiffre, and their results are read back from couleur and
' from chiffred, chiffreg or chiffreb. Three placements are tried in turn: right of an anchor,
' left of it, then 53 pixels below it, each followed by two neighbour checks and an overlap check;
' a rejected drop returns the piece to triangle37_1's position, while an accepted one increments
' compteurtriangle.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over the piece. Every path out of this method either leaves the
    ''' piece snapped and disabled, or puts it back at triangle37_1's Top and Left. Only a
    ''' successful snap that passes all later checks reaches the form and the counter at the end.
    ''' </summary>
    Private Sub triangle37_2_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle37_2.MouseUpEvent
        'affiche le triangle de base lorsque clic droit (retour en arrière)
        If e.button = 2 Then
            triangle37_2.Visible = False
            triangle37_3.Visible = True
            triangle37_3.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown; any other button except the right one skips this
        ' reset but still runs every placement check below.
        If e.button = 1 Then
            _mouseDown = False
            'initialisation triangle trouvé a =0

        End If
        ' All nine result flags start at 0 on each drop, because the three attempts read them to
        ' decide whether to run and which rows of the form to fill.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The numbers carried by this piece's own three sides are fixed here. Each later pairing
        ' matches one of them against the number read from the neighbouring side that touches it.
        chiffre1g = 1
        chiffre1d = 4
        chiffre1h = 7
        '*********** triangle à gauche 1
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' Every generated name triggers a full pass over Panel1.Controls, and a control
                ' only takes part when its Name matches exactly; names with no matching control
                ' are silently skipped.
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls, which are pieces already snapped into place, can
                        ' serve as anchors, and only while this piece's Top is less than
                        ' socle1.Top minus the height of triangle1_1.
                        If ctrl.Enabled = False And triangle37_2.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_3" gives "12_3" and couleur1 becomes "coul12_3d". Asking
                            ' for 12 characters simply takes the whole remainder.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is refreshed for every disabled candidate, before the
                            ' distance test, so only the value computed for the control that
                            ' passes the test below is ever used.
                            couleur_triangle()
                            ' Tolerance of 10 pixels on each axis around the spot 30 pixels right
                            ' of the anchor. With the anchor at Left 100, Top 200, the piece is
                            ' caught when its Left is 120 to 140 and its Top is 190 to 210, and it
                            ' then snaps to Left 130, Top 200.
                            If triangle37_2.Top - ctrl.Top <= 10 And triangle37_2.Top - ctrl.Top >= -10 And triangle37_2.Left - (ctrl.Left + 30) <= 10 And triangle37_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's side must report colour 2 or 4 for this piece to
                                ' attach on its right; any other value rejects the drop at once.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage turns the name placed in chiffre into a number for
                                    ' the d side, left in chiffred and kept as chiffre2d for the
                                    ' first row of the form.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle37_2.Top = ctrl.Top
                                    triangle37_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, the same state the
                                    ' scans in this method use to recognise anchors.
                                    triangle37_2.Enabled = False
                                    ' The scan carries on after the snap, so a later anchor within
                                    ' 10 pixels of the new position is also tested and can still
                                    ' hit the rejection branch.
                                    trg1 = 1
                                Else
                                    ' Wrong colour: the piece goes back to its starting spot and
                                    ' the handler ends, so no form opens and the counter is
                                    ' unchanged.
                                    triangle37_2.Top = triangle37_1.Top
                                    triangle37_2.Left = triangle37_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '*********** triangle à droite 1
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' A neighbour exactly 30 pixels to the right at the same Top; with
                                ' the piece at Left 130, Top 200 that is a control at Left 160,
                                ' Top 200.
                                If triangle37_2.Left + 30 = ctrl2.Left And triangle37_2.Top = ctrl2.Top Then
                                    ' Its g side must report colour 3 or 4; the number read from
                                    ' it becomes chiffre3g for the second row.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' A mismatch undoes the snap by moving the piece back and
                                        ' enabling it again. trg1 stays 1, but the Exit Sub skips
                                        ' the form and the counter.
                                        triangle37_2.Top = triangle37_1.Top
                                        triangle37_2.Left = triangle37_1.Left
                                        triangle37_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '*********** triangle à haut 1
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle37_2.Top - 53 = ctrl3.Top And triangle37_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b feeds the third row, paired with chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' As on the other side, a mismatch puts the piece back,
                                        ' enables it again and leaves before any form is shown.
                                        triangle37_2.Top = triangle37_1.Top
                                        triangle37_2.Left = triangle37_1.Left

                                        triangle37_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '*********************** a faire disparaitre le triangle mauve de base
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The piece itself is named triangle37_2, an even suffix, so its own
                            ' name is excluded; otherwise it would always match its own position
                            ' and be rejected.
                            If triangle37_2.Top = ctrl4.Top And triangle37_2.Left = ctrl4.Left And ctrl4.Name <> "triangle37_2" Then

                                triangle37_2.Enabled = True

                                triangle37_2.Top = triangle37_1.Top
                                triangle37_2.Left = triangle37_1.Left
                                triangle37_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Only a successful first attempt builds the form. A new calculseul window is created and
        ' shown on each accepted drop, then its labels are filled in.
        If trg1 = 1 Then
            Dim nombre As New calculseul
            nombre.Show()
            ' operation selects the sign: 1 is "+", 2 is "-", 3 is "x", 4 is ":". Any other value
            ' leaves this row as the form created it.
            If operation = 1 Then
                nombre.chiffre1.Text = chiffre2d
                nombre.chiffre2.Text = chiffre1g
                nombre.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first. With chiffre2d = 5 and chiffre1g =
                ' 1 the row reads 5 - 1; with chiffre2d = 0 it reads 1 - 0.
                If chiffre2d > chiffre1g Then
                    nombre.chiffre1.Text = chiffre2d
                    nombre.chiffre2.Text = chiffre1g
                Else
                    nombre.chiffre1.Text = chiffre1g
                    nombre.chiffre2.Text = chiffre2d
                End If
                nombre.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with equal
                ' chance. This swaps the order of the factors at random, and the product is the
                ' same either way.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    nombre.chiffre1.Text = chiffre2d
                    nombre.chiffre2.Text = chiffre1g
                Else
                    nombre.chiffre1.Text = chiffre1g
                    nombre.chiffre2.Text = chiffre2d
                End If
                nombre.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first, like subtraction. The order is
                ' chosen by comparison alone; nothing here checks whether the division comes out
                ' even.
                If chiffre2d > chiffre1g Then
                    nombre.chiffre1.Text = chiffre2d
                    nombre.chiffre2.Text = chiffre1g
                Else
                    nombre.chiffre1.Text = chiffre1g
                    nombre.chiffre2.Text = chiffre2d
                End If
                nombre.signe1.Text = ":"
            End If

            ' Second row: the right-hand neighbour found above, paired with this piece's
            ' chiffre1d, using the same ordering rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    nombre.chiffre3.Text = chiffre3g
                    nombre.chiffre4.Text = chiffre1d
                    nombre.signe2.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        nombre.chiffre3.Text = chiffre3g
                        nombre.chiffre4.Text = chiffre1d
                    Else
                        nombre.chiffre3.Text = chiffre1d
                        nombre.chiffre4.Text = chiffre3g

                    End If
                    nombre.signe2.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        nombre.chiffre3.Text = chiffre3g
                        nombre.chiffre4.Text = chiffre1d
                    Else
                        nombre.chiffre3.Text = chiffre1d
                        nombre.chiffre4.Text = chiffre3g
                    End If
                    nombre.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        nombre.chiffre3.Text = chiffre3g
                        nombre.chiffre4.Text = chiffre1d
                    Else
                        nombre.chiffre3.Text = chiffre1d
                        nombre.chiffre4.Text = chiffre3g

                    End If
                    nombre.signe2.Text = ":"
                End If
            End If

            ' Third row: the upper neighbour's chiffre4b against chiffre1h, again with the same
            ' ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    nombre.chiffre5.Text = chiffre4b
                    nombre.chiffre6.Text = chiffre1h
                    nombre.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        nombre.chiffre5.Text = chiffre4b
                        nombre.chiffre6.Text = chiffre1h
                    Else
                        nombre.chiffre5.Text = chiffre1h
                        nombre.chiffre6.Text = chiffre4b
                    End If
                    nombre.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        nombre.chiffre5.Text = chiffre4b
                        nombre.chiffre6.Text = chiffre1h
                    Else
                        nombre.chiffre5.Text = chiffre1h
                        nombre.chiffre6.Text = chiffre4b
                    End If
                    nombre.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        nombre.chiffre5.Text = chiffre4b
                        nombre.chiffre6.Text = chiffre1h
                    Else
                        nombre.chiffre5.Text = chiffre1h
                        nombre.chiffre6.Text = chiffre4b
                    End If
                    nombre.signe3.Text = ":"
                End If
            End If

            ' A missing neighbour blanks its row with "/" and disables its result box, so the
            ' player has only the operations that really touch to solve.
            If trd1 = 0 Then
                nombre.chiffre3.Text = "/"
                nombre.chiffre4.Text = "/"
                nombre.resultat2.Text = "/"
                nombre.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                nombre.chiffre5.Text = "/"
                nombre.chiffre6.Text = "/"
                nombre.resultat3.Text = "/"
                nombre.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are absent, leaving a single
            ' operation with nothing to add up.
            If trd1 = 0 And trh1 = 0 Then
                nombre.total.Text = "/"
                nombre.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled operand gets the multiplier nombrechiffre in
            ' front, such as "3 x". Operand pairs for absent rows are left without it.
            If chiffremultiple = 1 Then
                nombre.m1.Text = nombrechiffre & " x"
                nombre.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    nombre.m3.Text = nombrechiffre & " x"
                    nombre.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    nombre.m5.Text = nombrechiffre & " x"
                    nombre.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second attempt, tried only when the first found no anchor: the piece attaches to the
        ' left of an anchor, touching that anchor's g side.
        If trg1 = 0 Then
            ''''' triangle à gauche 2
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' Same height guard and same odd-suffix scan as the first attempt, but
                            ' the colour is now read from the anchor's g side.
                            If ctrl.Enabled = False And triangle37_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target spot is 30 pixels left of the anchor. With the anchor
                                ' at Left 100, Top 200, the piece is caught at Left 60 to 80, Top
                                ' 190 to 210, and snaps to Left 70, Top 200.
                                If triangle37_2.Top - ctrl.Top <= 10 And triangle37_2.Top - ctrl.Top >= -10 And triangle37_2.Left - (ctrl.Left - 30) <= 10 And triangle37_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The g side must report colour 3 or 4, the same values
                                    ' accepted for a g side in the first attempt's neighbour
                                    ' check.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle37_2.Top = ctrl.Top
                                        triangle37_2.Left = ctrl.Left - 30
                                        triangle37_2.Enabled = False

                                        trg2 = 1
                                        ' gauche is set only by this attempt; trg2 is what the
                                        ' rest of this handler tests.
                                        gauche = 1
                                    Else
                                        ' Rejection leaves the piece enabled, since the snap that
                                        ' disables it has not been done on this path.
                                        triangle37_2.Top = triangle37_1.Top
                                        triangle37_2.Left = triangle37_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '*********** triangle à droite 2
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle37_2.Left - 30 = ctrl2.Left And triangle37_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            ' A mismatch undoes the snap exactly as in the first
                                            ' attempt and leaves without showing a form.
                                            triangle37_2.Top = triangle37_1.Top
                                            triangle37_2.Left = triangle37_1.Left
                                            triangle37_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '*********** triangle à haut 2
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle37_2.Top - 53 = ctrl3.Top And triangle37_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle37_2.Top = triangle37_1.Top
                                            triangle37_2.Left = triangle37_1.Left

                                            triangle37_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '*********************** a faire disparaitre le triangle mauve de base
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle37_2.Top = ctrl4.Top And triangle37_2.Left = ctrl4.Left And ctrl4.Name <> "triangle37_2" Then
                                    triangle37_2.Enabled = True

                                    triangle37_2.Top = triangle37_1.Top
                                    triangle37_2.Left = triangle37_1.Left
                                    triangle37_2.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' Rows for the second attempt: the anchor's number chiffre2g pairs with this piece's
            ' chiffre1d, the left neighbour's chiffre3d with chiffre1g, and the upper neighbour's
            ' chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim nombre As New calculseul
                nombre.Show()
                If operation = 1 Then
                    nombre.chiffre1.Text = chiffre2g
                    nombre.chiffre2.Text = chiffre1d
                    nombre.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        nombre.chiffre1.Text = chiffre2g
                        nombre.chiffre2.Text = chiffre1d
                    Else
                        nombre.chiffre1.Text = chiffre1d
                        nombre.chiffre2.Text = chiffre2g
                    End If
                    nombre.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        nombre.chiffre1.Text = chiffre2g
                        nombre.chiffre2.Text = chiffre1d
                    Else
                        nombre.chiffre1.Text = chiffre1d
                        nombre.chiffre2.Text = chiffre2g
                    End If
                    nombre.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        nombre.chiffre1.Text = chiffre2g
                        nombre.chiffre2.Text = chiffre1d
                    Else
                        nombre.chiffre1.Text = chiffre1d
                        nombre.chiffre2.Text = chiffre2g
                    End If
                    nombre.signe1.Text = ":"
                End If
                ' Each row uses the same operation rules as before: fixed order for +, a random
                ' order for x, and the larger number first for - and :.
                If trd2 = 1 Then
                    If operation = 1 Then
                        nombre.chiffre3.Text = chiffre3d
                        nombre.chiffre4.Text = chiffre1g
                        nombre.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            nombre.chiffre3.Text = chiffre3d
                            nombre.chiffre4.Text = chiffre1g
                        Else
                            nombre.chiffre3.Text = chiffre1g
                            nombre.chiffre4.Text = chiffre3d
                        End If
                        nombre.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            nombre.chiffre3.Text = chiffre3d
                            nombre.chiffre4.Text = chiffre1g
                        Else
                            nombre.chiffre3.Text = chiffre1g
                            nombre.chiffre4.Text = chiffre3d
                        End If
                        nombre.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            nombre.chiffre3.Text = chiffre3d
                            nombre.chiffre4.Text = chiffre1g
                        Else
                            nombre.chiffre3.Text = chiffre1g
                            nombre.chiffre4.Text = chiffre3d
                        End If
                        nombre.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        nombre.chiffre5.Text = chiffre4b
                        nombre.chiffre6.Text = chiffre1h
                        nombre.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            nombre.chiffre5.Text = chiffre4b
                            nombre.chiffre6.Text = chiffre1h
                        Else
                            nombre.chiffre5.Text = chiffre1h
                            nombre.chiffre6.Text = chiffre4b
                        End If
                        nombre.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            nombre.chiffre5.Text = chiffre4b
                            nombre.chiffre6.Text = chiffre1h
                        Else
                            nombre.chiffre5.Text = chiffre1h
                            nombre.chiffre6.Text = chiffre4b
                        End If
                        nombre.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            nombre.chiffre5.Text = chiffre4b
                            nombre.chiffre6.Text = chiffre1h
                        Else
                            nombre.chiffre5.Text = chiffre1h
                            nombre.chiffre6.Text = chiffre4b
                        End If
                        nombre.signe3.Text = ":"
                    End If
                End If
                ' Rows with no neighbour are blanked and disabled exactly as for the first
                ' attempt, using this attempt's trd2 and trh2.
                If trd2 = 0 Then
                    nombre.chiffre3.Text = "/"
                    nombre.chiffre4.Text = "/"
                    nombre.resultat2.Text = "/"
                    nombre.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    nombre.chiffre5.Text = "/"
                    nombre.chiffre6.Text = "/"
                    nombre.resultat3.Text = "/"
                    nombre.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    nombre.total.Text = "/"
                    nombre.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    nombre.m1.Text = nombrechiffre & " x"
                    nombre.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        nombre.m3.Text = nombrechiffre & " x"
                        nombre.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        nombre.m5.Text = nombrechiffre & " x"
                        nombre.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third attempt, only when neither earlier attempt snapped: the piece hangs below an
        ' anchor and touches that anchor's b side.
        If trg1 = 0 And trg2 = 0 Then
            ''''' triangle à gauche 3
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The colour key now ends in "b"; for "triangle7_5" couleur1 becomes
                            ' "coul7_5b".
                            If ctrl.Enabled = False And triangle37_2.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target spot is 53 pixels below the anchor at the same Left.
                                ' With the anchor at Left 100, Top 200, the piece is caught at
                                ' Left 90 to 110, Top 243 to 263, and snaps to Left 100, Top 253.
                                If triangle37_2.Top - ctrl.Top - 53 <= 10 And triangle37_2.Top - ctrl.Top - 53 >= -10 And triangle37_2.Left - ctrl.Left <= 10 And triangle37_2.Left - ctrl.Left >= -10 Then
                                    ' The anchor's b side must report colour 1 or 4, the values
                                    ' the upper neighbour checks also require of a b side.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle37_2.Top = ctrl.Top + 53
                                        triangle37_2.Left = ctrl.Left
                                        triangle37_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle37_2.Top = triangle37_1.Top
                                        triangle37_2.Left = triangle37_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '*********** triangle à droite 3
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle37_2.Left - 30 = ctrl2.Left And triangle37_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle37_2.Top = triangle37_1.Top
                                            triangle37_2.Left = triangle37_1.Left
                                            triangle37_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '*********** triangle à gauche 3
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle37_2.Left + 30 = ctrl3.Left And triangle37_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            ' As elsewhere, a bad colour puts the piece back,
                                            ' enables it again and ends the handler before any
                                            ' form or count.
                                            triangle37_2.Top = triangle37_1.Top
                                            triangle37_2.Left = triangle37_1.Left

                                            triangle37_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '*********************** a faire disparaitre le triangle mauve de base
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle37_2.Top = ctrl4.Top And triangle37_2.Left = ctrl4.Left And ctrl4.Name <> "triangle37_2" Then
                                    triangle37_2.Enabled = True
                                    triangle37_2.Top = triangle37_1.Top
                                    triangle37_2.Left = triangle37_1.Left
                                    triangle37_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Rows for the third attempt: chiffre2b pairs with chiffre1h, chiffre3d with
            ' chiffre1g, and chiffre4g with chiffre1d, with the same sign and ordering rules as
            ' the other attempts.
            If trg3 = 1 Then
                Dim nombre As New calculseul
                nombre.Show()
                If operation = 1 Then
                    nombre.chiffre1.Text = chiffre2b
                    nombre.chiffre2.Text = chiffre1h
                    nombre.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        nombre.chiffre1.Text = chiffre2b
                        nombre.chiffre2.Text = chiffre1h
                    Else
                        nombre.chiffre1.Text = chiffre1h
                        nombre.chiffre2.Text = chiffre2b
                    End If
                    nombre.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        nombre.chiffre1.Text = chiffre2b
                        nombre.chiffre2.Text = chiffre1h
                    Else
                        nombre.chiffre1.Text = chiffre1h
                        nombre.chiffre2.Text = chiffre2b
                    End If
                    nombre.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        nombre.chiffre1.Text = chiffre2b
                        nombre.chiffre2.Text = chiffre1h
                    Else
                        nombre.chiffre1.Text = chiffre1h
                        nombre.chiffre2.Text = chiffre2b
                    End If
                    nombre.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        nombre.chiffre3.Text = chiffre3d
                        nombre.chiffre4.Text = chiffre1g
                        nombre.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            nombre.chiffre3.Text = chiffre3d
                            nombre.chiffre4.Text = chiffre1g
                        Else
                            nombre.chiffre3.Text = chiffre1g
                            nombre.chiffre4.Text = chiffre3d
                        End If
                        nombre.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            nombre.chiffre3.Text = chiffre3d
                            nombre.chiffre4.Text = chiffre1g
                        Else
                            nombre.chiffre3.Text = chiffre1g
                            nombre.chiffre4.Text = chiffre3d
                        End If
                        nombre.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            nombre.chiffre3.Text = chiffre3d
                            nombre.chiffre4.Text = chiffre1g
                        Else
                            nombre.chiffre3.Text = chiffre1g
                            nombre.chiffre4.Text = chiffre3d
                        End If
                        nombre.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        nombre.chiffre5.Text = chiffre4g
                        nombre.chiffre6.Text = chiffre1d
                        nombre.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            nombre.chiffre5.Text = chiffre4g
                            nombre.chiffre6.Text = chiffre1d
                        Else
                            nombre.chiffre5.Text = chiffre1d
                            nombre.chiffre6.Text = chiffre4g
                        End If
                        nombre.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            nombre.chiffre5.Text = chiffre4g
                            nombre.chiffre6.Text = chiffre1d
                        Else
                            nombre.chiffre5.Text = chiffre1d
                            nombre.chiffre6.Text = chiffre4g
                        End If
                        nombre.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            nombre.chiffre5.Text = chiffre4g
                            nombre.chiffre6.Text = chiffre1d
                        Else
                            nombre.chiffre5.Text = chiffre1d
                            nombre.chiffre6.Text = chiffre4g
                        End If
                        nombre.signe3.Text = ":"
                    End If
                End If
                ' Missing side neighbours blank and disable their rows, and the total when both
                ' are missing, exactly as in the first two attempts.
                If trd3 = 0 Then
                    nombre.chiffre3.Text = "/"
                    nombre.chiffre4.Text = "/"
                    nombre.resultat2.Text = "/"
                    nombre.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    nombre.chiffre5.Text = "/"
                    nombre.chiffre6.Text = "/"
                    nombre.resultat3.Text = "/"
                    nombre.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    nombre.total.Text = "/"
                    nombre.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    nombre.m1.Text = nombrechiffre & " x"
                    nombre.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        nombre.m3.Text = nombrechiffre & " x"
                        nombre.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        nombre.m5.Text = nombrechiffre & " x"
                        nombre.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No anchor was found in any attempt, so the piece returns to triangle37_1's position and
        ' stays enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle37_2.Top = triangle37_1.Top
            triangle37_2.Left = triangle37_1.Left
        End If
        ' At most one of the three flags can be 1, since each later attempt runs only when the
        ' earlier ones failed, so each accepted drop adds exactly 1 to the counter shown in
        ' compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
