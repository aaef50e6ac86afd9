Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs when the mouse is released over piece triangle56_4 after a drag. It tries three
    ''' placements in turn against locked odd-suffixed pieces in Panel1: to the right of a piece, to
    ''' the left of a piece, then under a piece. A placement is kept only when the neighbour's
    ''' colour code, read through couleur_triangle, is in the accepted set. A mismatch sends the
    ''' piece back to where triangle56_1 sits. On success the piece is locked, a calculseul window
    ''' is opened with one to three number rows, and the placed-piece counter goes up.
    ''' </summary>
    Private Sub triangle56_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle56_4.MouseUpEvent


        ' The right button swaps this piece for triangle56_5. The handler leaves here, so the
        ' placement checks below do not run against triangle56_4.
        If e.button = 2 Then
            triangle56_4.Visible = False
            triangle56_5.Visible = True
            triangle56_5.BringToFront()
            Exit Sub
        End If

        ' Only a left-button release clears _mouseDown. A release with a button other than 1 or 2
        ' leaves that flag as it was but still runs all the placement logic below.
        If e.button = 1 Then _mouseDown = False

        ' Every per-drop flag is reset before searching. The trg flags record which placement mode
        ' snapped. The trd and trh flags record extra neighbours found afterwards. The
        ' window-building blocks read all of them to decide which rows get filled, so values left
        ' from an earlier drop would create rows for neighbours that are not there.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the three numbers this piece contributes. chiffre1g (4) is always paired with
        ' a neighbour's d value, chiffre1d (3) with a neighbour's g value, and chiffre1h (2) with
        ' a neighbour's b value, in every calculation row built below.
        chiffre1g = 4
        chiffre1d = 3
        chiffre1h = 2
        ' First placement mode: names triangle1_1 to triangle61_5 with odd suffixes only are
        ' scanned, 183 names in all. Each name is compared against every control in Panel1.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' The name is rebuilt as a string on each pass, so a piece is found only if its
                ' Name matches this pattern exactly. A generated name with no matching control in
                ' Panel1 simply never matches.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate must be locked, which means Enabled = False, the state this
                        ' handler gives a placed piece. The dropped piece must also be higher than
                        ' socle1's top minus one piece height; a drop lower than that is never
                        ' snapped in this mode.
                        If ctrl.Enabled = False And triangle56_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle". For
                            ' triangle12_3, for example, the key becomes "coul12_3d". It is left
                            ' in couleur1 for couleur_triangle, and the test below reads couleur
                            ' after that call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap tolerance is 10 pixels each way around the spot 30 pixels
                            ' right of the candidate. Example: with the candidate at Left 100, Top
                            ' 200, a drop at Left 138, Top 195 gives 138-130 = 8 and 195-200 = -5.
                            ' Both are in range, so the piece is moved to Left 130, Top 200.
                            If triangle56_4.Top - ctrl.Top <= 10 And triangle56_4.Top - ctrl.Top >= -10 And triangle56_4.Left - (ctrl.Left + 30) <= 10 And triangle56_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 3 or 4 accepts this side. The number used in the
                                ' calculation is then fetched the same way: the key goes into
                                ' chiffre, chiffrage is called, and the value is taken from
                                ' chiffred.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Position is copied from the candidate, not kept from the
                                    ' drop, so the exact-equality neighbour checks that follow
                                    ' line up on the same grid.
                                    triangle56_4.Top = ctrl.Top
                                    triangle56_4.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, the same state every
                                    ' search here treats as a locked piece. The outer loops keep
                                    ' running after a match, so a later candidate also within 10
                                    ' pixels would move the piece again and overwrite chiffre2d.
                                    triangle56_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch returns the piece to triangle56_1's
                                    ' position and ends the handler. No other mode is tried, no
                                    ' window opens and the counter is unchanged.
                                    triangle56_4.Top = triangle56_1.Top
                                    triangle56_4.Left = triangle56_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the piece snapped, the code looks for a second locked piece exactly 30 pixels
        ' further right on the same row. Exact equality is enough here because the snap has just
        ' aligned the piece.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The right-hand neighbour is read on its g side, and any couleur
                                ' from 1 to 4 is accepted. Its number, chiffre3g, is later paired
                                ' with chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle56_4.Left + 30 = ctrl2.Left And triangle56_4.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A rejected right-hand neighbour undoes the snap. The
                                        ' piece goes back to triangle56_1's position and is
                                        ' enabled again so it can be dragged once more.
                                        triangle56_4.Top = triangle56_1.Top
                                        triangle56_4.Left = triangle56_1.Left
                                        triangle56_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third check for this mode: a locked piece exactly 53 pixels above with the same Left,
        ' read on its b side, which must have couleur 2 or 4.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' The 53-pixel gap matches the row offset the third placement mode
                                ' uses when it puts a piece under another.
                                If triangle56_4.Top - 53 = ctrl3.Top And triangle56_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle56_4.Top = triangle56_1.Top
                                        triangle56_4.Left = triangle56_1.Left
                                        triangle56_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The drop is rejected if a locked even-suffixed piece, triangle1_2 to triangle61_6,
        ' already sits at exactly this Top and Left. The name test excludes this piece itself,
        ' since triangle56_4 falls in that range and has just been disabled. This check also runs
        ' when nothing snapped, against the raw drop coordinates.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle56_4.Top = ctrl4.Top And triangle56_4.Left = ctrl4.Left And ctrl4.Name <> "triangle56_4" Then
                                triangle56_4.Enabled = True
                                triangle56_4.Top = triangle56_1.Top
                                triangle56_4.Left = triangle56_1.Left

                                triangle56_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' This builds the window for the first mode. Row 1 pairs chiffre2d with chiffre1g. The
        ' operation value picks the sign: 1 shows "+", 2 "-", 3 "x" and 4 ":"; any other value
        ' fills none of the row's operands.
        If trg1 = 1 Then

            Dim calcul1 As New calculseul

            ' The window is shown before its fields are set. The assignments below still reach it
            ' because they go through the same instance.
            calcul1.Show()

            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value is written first. With chiffre2d = 2 and
                ' chiffre1g = 4, the row reads 4 - 2. Equal values take the Else branch, which
                ' puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the order is random. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd() + 1) is 1 or 2, and that picks which number comes first. Randomize
                ' reseeds before each draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division follows the same larger-first rule as subtraction; for example, 3 and 4
                ' give 4 : 3.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If

            ' Row 2 exists only when a right-hand neighbour was accepted. It pairs that
            ' neighbour's chiffre3g with chiffre1d, under the same sign and ordering rules as row
            ' 1.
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
                    ' Each row draws its own order, so the rows of one window can come out in
                    ' different orders.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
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
            ' Row 3 pairs the upper neighbour's chiffre4b with chiffre1h.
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
                    mul = Int(2 * Rnd() + 1)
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
            ' A row with no neighbour shows "/" in both operands and in its result. Its answer box
            ' is disabled so nothing can be typed there.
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
            ' When only row 1 is present there is nothing to add up, so the total box is also set
            ' to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand of an existing row gets a label made of
            ' nombrechiffre followed by " x". Rows that were not filled get no label.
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

        ' Second placement mode, tried only when the first found nothing. The piece snaps 30
        ' pixels left of a locked piece, and that piece is matched on its g side.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle56_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The 10-pixel tolerance is now centred 30 pixels left of the
                                ' candidate. With the candidate at Left 100, a drop at Left 65
                                ' gives 65-70 = -5 and is accepted, so the piece moves to Left 70.
                                If triangle56_4.Top - ctrl.Top <= 10 And triangle56_4.Top - ctrl.Top >= -10 And triangle56_4.Left - (ctrl.Left - 30) <= 10 And triangle56_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The matched piece's g number becomes row 1's first value
                                        ' and is paired with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle56_4.Top = ctrl.Top
                                        triangle56_4.Left = ctrl.Left - 30
                                        triangle56_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' As in the first mode, a colour mismatch returns the
                                        ' piece to triangle56_1's position and stops. No extra
                                        ' neighbour is searched.
                                        triangle56_4.Top = triangle56_1.Top
                                        triangle56_4.Left = triangle56_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The code looks for a second locked piece exactly 30 pixels further left. Its d side
            ' must have couleur 3 or 4, and its number, chiffre3d, is later paired with chiffre1g.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle56_4.Left - 30 = ctrl2.Left And triangle56_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle56_4.Top = triangle56_1.Top
                                            triangle56_4.Left = triangle56_1.Left
                                            triangle56_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The upper-neighbour check is the same as in the first mode: 53 pixels up, same Left,
            ' b couleur 2 or 4, with the number going into chiffre4b.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle56_4.Top - 53 = ctrl3.Top And triangle56_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle56_4.Top = triangle56_1.Top
                                            triangle56_4.Left = triangle56_1.Left
                                            triangle56_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same occupancy check as after the first mode, now run against the position this
            ' mode chose.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle56_4.Top = ctrl4.Top And triangle56_4.Left = ctrl4.Left And ctrl4.Name <> "triangle56_4" Then
                                    triangle56_4.Enabled = True
                                    triangle56_4.Top = triangle56_1.Top
                                    triangle56_4.Left = triangle56_1.Left

                                    triangle56_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Here row 1 pairs chiffre2g with chiffre1d, row 2 pairs chiffre3d with chiffre1g, and
            ' row 3 pairs chiffre4b with chiffre1h. The sign, ordering and random-order rules are
            ' those of the first window.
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
                    mul = Int(2 * Rnd() + 1)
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
                        mul = Int(2 * Rnd() + 1)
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Missing rows are blanked exactly as in the first window, keyed on trd2 and trh2
                ' instead.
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

        ' Third placement mode, tried only when neither side snap happened. The piece goes under a
        ' locked piece with the same Left, and that piece is matched on its b side.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle56_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The tolerance is 10 pixels around the spot 53 pixels below the
                                ' candidate. A candidate at Top 200 accepts drops with Top from
                                ' 243 to 263 and Left within 10 of its own; the piece is then
                                ' placed at Top 253.
                                If triangle56_4.Top - ctrl.Top - 53 <= 10 And triangle56_4.Top - ctrl.Top - 53 >= -10 And triangle56_4.Left - (ctrl.Left) <= 10 And triangle56_4.Left - (ctrl.Left) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' Adding 53 puts the piece one row lower, the reverse of
                                        ' the 53-pixel upward look used by the upper-neighbour
                                        ' checks.
                                        triangle56_4.Top = ctrl.Top + 53
                                        triangle56_4.Left = ctrl.Left
                                        triangle56_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle56_4.Top = triangle56_1.Top
                                        triangle56_4.Left = triangle56_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' From the new position, a locked piece exactly 30 pixels to the left is checked on
            ' its d side, which must have couleur 3 or 4. Its number goes into chiffre3d.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle56_4.Left - 30 = ctrl2.Left And triangle56_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle56_4.Top = triangle56_1.Top
                                            triangle56_4.Left = triangle56_1.Left
                                            triangle56_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' Next comes a locked piece exactly 30 pixels to the right, checked on its g side with
            ' any couleur from 1 to 4; its number goes into chiffre4g. A mismatch on either side
            ' undoes the placement and re-enables the piece.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle56_4.Left + 30 = ctrl3.Left And triangle56_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle56_4.Top = triangle56_1.Top
                                            triangle56_4.Left = triangle56_1.Left
                                            triangle56_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same occupancy check again, now for the position below the candidate.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle56_4.Top = ctrl4.Top And triangle56_4.Left = ctrl4.Left And ctrl4.Name <> "triangle56_4" Then
                                    triangle56_4.Enabled = True
                                    triangle56_4.Top = triangle56_1.Top
                                    triangle56_4.Left = triangle56_1.Left

                                    triangle56_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Here row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d with chiffre1g, and
            ' row 3 pairs chiffre4g with chiffre1d. Each neighbour's side therefore meets the same
            ' number of this piece as in the other modes.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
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
                    mul = Int(2 * Rnd() + 1)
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
                        mul = Int(2 * Rnd() + 1)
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Missing rows and the total are blanked by the same rules, using trd3 and trh3.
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

        ' If no mode snapped, the piece is returned to triangle56_1's position. This covers a drop
        ' near no locked piece and any drop below the socle1 limit.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle56_4.Top = triangle56_1.Top
            triangle56_4.Left = triangle56_1.Left

        End If
        ' The counter rises once per successful drop, whichever mode matched. Rejected drops leave
        ' through an earlier Exit Sub and never reach here. compteur then shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If


    End Sub

End Class
