' Snaps a dragged triangle piece on Panel1 onto the board when the mouse is released, or swaps it
' for triangle54_1 on a right release. Placed pieces are recognised by Enabled = False. Three
' placements are tried in turn: 30 px right of, 30 px left of, or 53 px below a placed
' odd-numbered triangle, and each later one is tried only when the earlier ones failed. For each
' touching edge, couleur1 is set before couleur_triangle runs and couleur is read after it.
' Likewise chiffre is set before chiffrage runs, and chiffred, chiffreg or chiffreb is read after
' it. A successful snap opens a calculseul window with one operation per matched edge and bumps
' compteurtriangle.
Partial Public Class jeua3
    Inherits Form

    Private Sub triangle54_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle54_6.MouseUpEvent
        ' The right button swaps this piece for triangle54_1 and brings that one forward. The
        ' placement checks below do not run after a right release.
        If e.button = 2 Then
            triangle54_6.Visible = False
            triangle54_1.Visible = True
            triangle54_1.BringToFront()
            Exit Sub

        End If
        If e.button = 1 Then
            ' A left release ends the drag by clearing _mouseDown. The placement checks below run
            ' for any button other than 2, not only for button 1.
            _mouseDown = False

        End If
        ' These nine flags are not declared in this handler, and they gate every later block, so
        ' they are zeroed on each release. A 1 left over from an earlier release would open a
        ' window or bump the counter wrongly. trg1, trg2 and trg3 mark which placement snapped;
        ' the others mark which extra edges matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The three numbers this piece carries. They are set on every release before any window
        ' reads them, and each is paired with the number found on the touching edge of a
        ' neighbour.
        chiffre1g = 2
        chiffre1d = 9
        chiffre1h = 3
        ' First placement: look for a placed triangle whose right side this piece can sit against.
        ' Names are built as triangle{a}_{b}, with a from 1 to 61 and b in 1, 3 and 5, so only
        ' odd-numbered pieces are targets here. Each name is matched by scanning every control in
        ' Panel1.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' A placed piece has Enabled = False. The height test lets a snap happen
                        ' only while this piece's Top is above socle1.Top by more than
                        ' triangle1_1's height. For example, with socle1.Top = 500 and a height of
                        ' 50, Top 449 passes and Top 450 does not.
                        If ctrl.Enabled = False And triangle54_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' triangle12_3 gives "12_3" and couleur1 becomes "coul12_3d". The
                            ' length of 12 simply takes the rest of the name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The target spot is the placed piece's Top and its Left plus 30, with
                            ' a tolerance of 10 px each way. Example: a piece at Left 100, Top 200
                            ' gives a target of (130, 200). A release at Left 137, Top 195 is 7
                            ' and -5 away from it, so the piece snaps.
                            If triangle54_6.Top - ctrl.Top <= 10 And triangle54_6.Top - ctrl.Top >= -10 And triangle54_6.Left - (ctrl.Left + 30) <= 10 And triangle54_6.Left - (ctrl.Left + 30) >= -10 Then

                                ' Only couleur values 1, 2, 3 or 4 accept this edge; any other
                                ' value rejects the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    chiffrage()
                                    ' chiffred is read only after chiffrage has run on the name
                                    ' just placed in chiffre.
                                    chiffre2d = chiffred

                                    ' Snapping to the exact coordinates is what lets the next two
                                    ' scans work, because they compare positions for equality with
                                    ' no tolerance.
                                    triangle54_6.Top = ctrl.Top
                                    triangle54_6.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, both for the scans
                                    ' later in this handler and for pieces dropped afterwards.
                                    triangle54_6.Enabled = False
                                    trg1 = 1

                                Else
                                    ' A rejected colour sends the piece back to where triangle54_1
                                    ' sits and stops the handler, so nothing is counted and no
                                    ' window opens.
                                    triangle54_6.Top = triangle54_1.Top
                                    triangle54_6.Left = triangle54_1.Left
                                    Exit Sub

                                End If

                            End If


                        End If
                    End If
                Next
            Next
        Next

        ' Only after a first-placement snap: look for a second placed neighbour directly to the
        ' right, 30 px further on at the same Top, and read that neighbour's edge with suffix "g".
        If trg1 = 1 Then
            For c = 1 To 61 Step 1

                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()
                                ' Exact equality works here because both positions are snapped
                                ' ones. For example, this piece at (130, 200) matches a neighbour
                                ' at Left 160, Top 200.
                                If triangle54_6.Left + 30 = ctrl2.Left And triangle54_6.Top = ctrl2.Top Then


                                    ' Only codes 1 and 4 accept this edge. A mismatch undoes the
                                    ' snap: the piece goes back to triangle54_1's place and is
                                    ' re-enabled, so it is no longer treated as placed.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' chiffre3g and trd1 feed the second line of the
                                        ' calculseul window.
                                        trd1 = 1


                                    Else
                                        triangle54_6.Top = triangle54_1.Top
                                        triangle54_6.Left = triangle54_1.Left
                                        triangle54_6.Enabled = True
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If

        ' Also only after a first-placement snap: look for a placed piece exactly 53 px above at
        ' the same Left, and read its edge with suffix "b". For example, this piece at Top 200
        ' matches one at Top 147.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"

                                couleur_triangle()

                                If triangle54_6.Top - 53 = ctrl3.Top And triangle54_6.Left = ctrl3.Left Then


                                    ' Only codes 3 and 4 accept this edge; any other code undoes
                                    ' the snap as above.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                        chiffrage()
                                        chiffre4b = chiffreb
                                        ' chiffre4b and trh1 feed the third line of the window.
                                        trh1 = 1


                                    Else
                                        triangle54_6.Top = triangle54_1.Top
                                        triangle54_6.Left = triangle54_1.Left
                                        triangle54_6.Enabled = True
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If
                    Next
                Next

            Next
        End If
        ' Overlap check over the even-numbered triangles (suffix 2, 4 or 6). If a placed one sits
        ' at exactly this piece's position, the piece is returned to triangle54_1's place and
        ' re-enabled, and the handler stops before any window opens or any count is made. This
        ' check runs whether or not the first placement snapped, so an exact overlap here also
        ' stops the other two placements from being tried.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls


                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the piece from matching itself. triangle54_6
                            ' also has an even suffix, and it may already have been disabled by
                            ' the snap above.
                            If triangle54_6.Top = ctrl4.Top And triangle54_6.Left = ctrl4.Left And ctrl4.Name <> "triangle54_6" Then
                                triangle54_6.Enabled = True
                                triangle54_6.Top = triangle54_1.Top
                                triangle54_6.Left = triangle54_1.Left
                                triangle54_6.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A first-placement snap is complete, so a new calculseul window is created and shown. Its
        ' fields are filled after Show has been called.
        If trg1 = 1 Then

            Dim calculseul1 As calculseul
            calculseul1 = New calculseul
            calculseul1.Show()
            ' The first line pairs the neighbour's number with this piece's chiffre1g. For "+" the
            ' order is fixed. For "-" and ":" the larger value, as judged by the > comparison,
            ' goes first. For example, chiffre2d = 5 with chiffre1g = 2 gives 5 - 2, and chiffre2d
            ' = 1 gives 2 - 1.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"

            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so 2 *
                ' Rnd + 1 lies in [1, 3) and Int gives 1 or 2. This picks one of the two orders
                ' for the product with equal odds.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"

            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If

                calculseul1.signe1.Text = ":"
            End If
            ' The second line appears only when the right-hand neighbour matched. It pairs
            ' chiffre3g with this piece's chiffre1d under the same order rules as the first line.
            If trd1 = 1 Then


                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"


                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If

                    calculseul1.signe2.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If

                    calculseul1.signe2.Text = ":"


                End If
            End If
            ' The third line appears only when the piece above matched. It pairs chiffre4b with
            ' chiffre1h.
            If trh1 = 1 Then


                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b

                    End If

                    calculseul1.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If

                    calculseul1.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b

                    End If
                    calculseul1.signe3.Text = ":"

                End If

            End If
            ' A line with no matched neighbour is filled with "/" and its answer box is disabled,
            ' so the window asks only for the operations that exist.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            ' With neither extra edge matched there is nothing to add up, so the total box is
            ' disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each number shown gets nombrechiffre followed by " x" as
            ' its multiplier label. m3 to m6 are set only for the lines that are in use.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If


            End If

        End If
        ' Second placement, tried only if the first did not snap: look for a placed odd-numbered
        ' triangle whose left side this piece can sit against, and read that piece's edge with
        ' suffix "g".
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle54_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target is the placed piece's Left minus 30 at the same Top,
                                ' again within 10 px. A piece at (100, 200) gives a target of (70,
                                ' 200), so a release at (62, 206) snaps.
                                If triangle54_6.Top - ctrl.Top <= 10 And triangle54_6.Top - ctrl.Top >= -10 And triangle54_6.Left - (ctrl.Left - 30) <= 10 And triangle54_6.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Only codes 1 and 4 accept this edge; a rejection resets the
                                    ' position and stops the handler.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"

                                        chiffrage()
                                        chiffre2g = chiffreg

                                        triangle54_6.Top = ctrl.Top
                                        triangle54_6.Left = ctrl.Left - 30
                                        triangle54_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not read anywhere
                                        ' in this handler.
                                        gauche = 1
                                    Else
                                        triangle54_6.Top = triangle54_1.Top
                                        triangle54_6.Left = triangle54_1.Left
                                        Exit Sub

                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next

            ' After a left-side snap, look for a placed neighbour another 30 px to the left at the
            ' same Top, and read its suffix "d" edge. Codes 1 to 4 accept it.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle54_6.Left - 30 = ctrl2.Left And triangle54_6.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred
                                            ' chiffre3d and trd2 feed the second line of the
                                            ' window opened below.
                                            trd2 = 1


                                        Else
                                            triangle54_6.Top = triangle54_1.Top
                                            triangle54_6.Left = triangle54_1.Left
                                            triangle54_6.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            ' This is the same check as in the first placement, for a placed piece exactly 53 px
            ' above. Codes 3 and 4 accept it, and chiffre4b is the same variable that path fills.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle54_6.Top - 53 = ctrl3.Top And triangle54_6.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"

                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1

                                        Else
                                            triangle54_6.Top = triangle54_1.Top
                                            triangle54_6.Left = triangle54_1.Left
                                            triangle54_6.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap check as above. It runs whenever the first placement did not snap,
            ' even if this placement did not snap either.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls


                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle54_6.Top = ctrl4.Top And triangle54_6.Left = ctrl4.Left And ctrl4.Name <> "triangle54_6" Then
                                    triangle54_6.Enabled = True
                                    triangle54_6.Top = triangle54_1.Top
                                    triangle54_6.Left = triangle54_1.Left
                                    triangle54_6.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The window for a left-side snap pairs chiffre2g with chiffre1d, chiffre3d with
            ' chiffre1g, and chiffre4b with chiffre1h. The rules for order, "/" filling and
            ' multiplier labels are the same as for the first placement.
            If trg2 = 1 Then

                Dim calculseul2 As calculseul
                calculseul2 = New calculseul
                calculseul2.Show()

                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Same random choice between the two orders as in the first placement.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g

                    End If
                    calculseul2.signe1.Text = ":"
                End If
                If trd2 = 1 Then

                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d

                        End If
                        calculseul2.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If

                        calculseul2.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If

                        calculseul2.signe2.Text = ":"


                    End If

                End If
                If trh2 = 1 Then


                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h

                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b

                        End If
                        calculseul2.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If

                        calculseul2.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b

                        End If

                        calculseul2.signe3.Text = ":"
                    End If

                End If
                ' Unused lines are filled with "/" and disabled, just as for the first placement.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                ' Same multiplier labelling as for the first placement.
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If


                End If

            End If

        End If
        ' Third placement, tried only when neither side placement snapped: look for a placed
        ' odd-numbered triangle that this piece can sit 53 px below, and read that piece's suffix
        ' "b" edge.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle54_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The tolerance is 10 px around (ctrl.Left, ctrl.Top + 53). A
                                ' piece at (100, 200) gives a target of (100, 253), so a release
                                ' at (104, 260) snaps.
                                If triangle54_6.Top - ctrl.Top - 53 <= 10 And triangle54_6.Top - ctrl.Top - 53 >= -10 And triangle54_6.Left - ctrl.Left <= 10 And triangle54_6.Left - ctrl.Left >= -10 Then

                                    ' Only codes 3 and 4 accept the edge below; any other code
                                    ' resets the piece and stops the handler.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"

                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle54_6.Top = ctrl.Top + 53
                                        triangle54_6.Left = ctrl.Left
                                        triangle54_6.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle54_6.Top = triangle54_1.Top
                                        triangle54_6.Left = triangle54_1.Left
                                        Exit Sub


                                    End If

                                End If


                            End If
                        End If
                    Next
                Next
            Next
            ' After a snap below, look for a placed neighbour 30 px to the left at the same Top,
            ' and read its suffix "d" edge; codes 1 to 4 accept it.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1

                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    If triangle54_6.Left - 30 = ctrl2.Left And triangle54_6.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred
                                            ' On this path the left neighbour fills the second
                                            ' line of the window, and the right neighbour, through
                                            ' trh3, fills the third.
                                            trd3 = 1
                                        Else
                                            triangle54_6.Top = triangle54_1.Top
                                            triangle54_6.Left = triangle54_1.Left
                                            triangle54_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            ' Then look for a placed neighbour 30 px to the right and read its suffix "g" edge,
            ' which only codes 1 and 4 accept. For example, this piece at Left 100 matches one at
            ' Left 130 with the same Top.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    If triangle54_6.Left + 30 = ctrl3.Left And triangle54_6.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"

                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle54_6.Top = triangle54_1.Top
                                            triangle54_6.Left = triangle54_1.Left
                                            triangle54_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' The same overlap check again, reached only when neither side placement snapped.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls


                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle54_6.Top = ctrl4.Top And triangle54_6.Left = ctrl4.Left And ctrl4.Name <> "triangle54_6" Then
                                    triangle54_6.Enabled = True
                                    triangle54_6.Top = triangle54_1.Top
                                    triangle54_6.Left = triangle54_1.Left
                                    triangle54_6.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' The window for a snap below pairs chiffre2b with chiffre1h, chiffre3d with
            ' chiffre1g, and chiffre4g with chiffre1d.
            If trg3 = 1 Then

                Dim calculseul3 As calculseul
                calculseul3 = New calculseul
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b

                    End If
                    calculseul3.signe1.Text = ":"
                End If
                If trd3 = 1 Then

                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d

                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If

                        calculseul3.signe2.Text = ":"

                    End If


                End If
                ' The third line here uses the right-hand neighbour's chiffre4g against this
                ' piece's chiffre1d, under the same order rules.
                If trh3 = 1 Then


                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g

                        End If

                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If

                        calculseul3.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d

                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g

                        End If
                        calculseul3.signe3.Text = ":"
                    End If

                End If
                ' Unused lines are filled with "/" and disabled, and the total box is disabled
                ' when both extra lines are unused.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        ' No placement snapped, so the piece goes back to triangle54_1's place and nothing is
        ' counted.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle54_6.Top = triangle54_1.Top
            triangle54_6.Left = triangle54_1.Left


        End If
        ' A successful snap increments compteurtriangle exactly once per release and shows the new
        ' value in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If


    End Sub

End Class
