' Snaps a piece dropped on Panel1 next to an already placed piece and checks the colour code of
' every edge it touches. It then opens a calculseul window whose three rows each pair one of this
' piece's fixed edge numbers with the number of a touching piece. Before each call to
' couleur_triangle or chiffrage the handler sets couleur1 or chiffre, and after the call it reads
' couleur, chiffred, chiffreg or chiffreb, all held outside the method. Placed pieces are
' recognised by Enabled = False, so a successful snap disables this piece, and a rejected drop
' sends it back to the spot triangle17_1 occupies. The three attempts run strictly in order and at
' most one of them can succeed on a release.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles the release of piece triangle17_4 on Panel1. A right click swaps it for
    ''' triangle17_5. Any other release then tries three ways to attach it to an already placed
    ''' piece, in this order: to the right of one, to the left of one, then below one. The first way
    ''' that succeeds opens a calculseul window with the exercises for each touching edge.
    ''' </summary>
    Private Sub triangle17_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle17_4.MouseUpEvent
        ' The right-click swap leaves the handler, so the placement checks below do not run against
        ' triangle17_4's position while it is hidden.
        If e.button = 2 Then
            triangle17_4.Visible = False
            triangle17_5.Visible = True
            triangle17_5.BringToFront()
            Exit Sub

        End If
        ' Only a left release clears _mouseDown. A release with another non-right button, such as
        ' button value 4, still falls through to the placement checks below and leaves the flag
        ' unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These nine flags are not local, so they are cleared on every release before any attempt
        ' reads them. The digit names the attempt (1 right of a piece, 2 left of one, 3 below
        ' one). The letters name the calculseul row they fill: trg for row one, trd for row two,
        ' trh for row three.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own edge numbers: 5 on its g side, 4 on its d side and 2 on its h
        ' side. Each neighbour's number is paired with the one facing it. For example, a
        ' neighbour's d value always meets chiffre1g.
        chiffre1g = 5
        chiffre1d = 4
        chiffre1h = 2
        ' Attempt 1 looks for a placed piece whose right side this piece was dropped against.
        ' Candidate names are "triangle" & a & "_" & b, with a from 1 to 61 and b in 1, 3, 5, for
        ' example "triangle12_3". Each name is looked up by scanning Panel1.Controls, so a name
        ' with no control matches nothing.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces. The drop must also lie
                        ' above socle1.Top minus one piece height, so a release on or just above
                        ' socle1 never snaps.
                        If ctrl.Enabled = False And triangle17_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle". Because
                            ' 12 exceeds what remains, it keeps the rest, so "triangle12_3" gives
                            ' "coul12_3d". The trailing letter selects which edge of the found
                            ' piece is queried.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap window is plus or minus 10 pixels around the slot 30 pixels
                            ' right of ctrl at the same Top. Example: ctrl at Left 200, Top 100
                            ' and a drop at Left 236, Top 95 give offsets 6 and -5, so the piece
                            ' is moved to Left 230, Top 100.
                            If triangle17_4.Top - ctrl.Top <= 10 And triangle17_4.Top - ctrl.Top >= -10 And triangle17_4.Left - (ctrl.Left + 30) <= 10 And triangle17_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' The join is allowed only when the found piece's d edge has code
                                ' 3 or 4.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is called with chiffre naming the same edge, and
                                    ' the number read back from chiffred is kept in chiffre2d for
                                    ' row one.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle17_4.Top = ctrl.Top
                                    triangle17_4.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed, which the later scans
                                    ' rely on. Setting the exact Left and Top is what lets those
                                    ' scans use exact equality instead of the 10 pixel window.
                                    triangle17_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong code sends the piece back to triangle17_1's position
                                    ' and ends the handler, so no window opens and the counter
                                    ' does not rise.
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
        ' With the piece snapped, this looks for a second placed piece exactly 30 pixels to its
        ' right. Example: a piece snapped at Left 230 matches a neighbour at Left 260 with the
        ' same Top.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle17_4.Left + 30 = ctrl2.Left And triangle17_4.Top = ctrl2.Top Then
                                    ' The neighbour's g edge must carry code 2 or 4. Its number
                                    ' then goes to chiffre3g for row two.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch on a second edge undoes the whole snap: the
                                        ' piece goes home, is enabled again so it can be dragged,
                                        ' and the handler ends.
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
        ' Third neighbour: a placed piece exactly 53 pixels higher at the same Left. Example: this
        ' piece at Top 100 matches one at Top 47. Its b edge must carry 1 or 4, and its number,
        ' kept in chiffre4b, fills row three.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle17_4.Top - 53 = ctrl3.Top And triangle17_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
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
        ' Rejects the drop if a disabled control whose name ends in _2, _4 or _6 sits at exactly
        ' the same Left and Top. This scan runs whether or not attempt 1 snapped; when it did not
        ' snap, the unsnapped drop position is compared.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle17_4 is excluded by name because its own suffix is 4. Once
                            ' snapped and disabled, it would otherwise always match itself and
                            ' reject every placement.
                            If triangle17_4.Top = ctrl4.Top And triangle17_4.Left = ctrl4.Left And ctrl4.Name <> "triangle17_4" Then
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
        ' Only a successful attempt 1 opens this window. Row one always gets the pair facing the
        ' found piece; rows two and three are filled only when their flags are set.
        If trg1 = 1 Then

            'demarage de la calculette
            Dim calcul As New calculseul
            calcul.Show()

            ' Timer2 is started and valide set to "1" on every successful placement in all three
            ' attempts.
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation selects the exercise: 1 addition "+", 2 subtraction "-", 3 multiplication
            ' "x", 4 division ":". Any other value leaves the row's numbers and sign untouched.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' The larger number goes first so the difference is never negative. With chiffre2d
                ' 3 and chiffre1g 5 the row reads 5 - 3. Equal values take the Else branch, which
                ' shows the same numbers either way.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1
                ' or 2. A 1 keeps the neighbour's number first; a 2 swaps the order, which does
                ' not change the product.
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
                ' Division also puts the larger number first, so 5 and 4 read 5 : 4. The order is
                ' chosen only by size.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If
                calcul.signe1.Text = ":"
            End If
            ' Row two pairs the right-hand neighbour's g number with this piece's d number (4),
            ' using the same operation rules as row one.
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
            ' Row three pairs the upper neighbour's b number with this piece's h number (2).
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
            ' A missing neighbour blanks its row with "/" and disables its result box so nothing
            ' can be typed there.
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
            ' With both extra rows missing, the total box is disabled too, leaving only row one to
            ' answer.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row's two number labels get nombrechiffre
            ' followed by " x". Row one always gets them; rows two and three get them only if
            ' their neighbour was found.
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

        ' Attempt 2 runs only when attempt 1 found nothing. It tries the slot 30 pixels to the
        ' left of a placed piece and mirrors attempt 1 with the sides swapped: the found piece's g
        ' edge must carry 2 or 4, and its number meets this piece's d number.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle17_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: ctrl at Left 200, Top 100 and a drop at Left 165, Top
                                ' 108 give offsets -5 and 8 from the slot at Left 170, so the
                                ' piece snaps to Left 170, Top 100.
                                If triangle17_4.Top - ctrl.Top <= 10 And triangle17_4.Top - ctrl.Top >= -10 And triangle17_4.Left - (ctrl.Left - 30) <= 10 And triangle17_4.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle17_4.Top = ctrl.Top
                                        triangle17_4.Left = ctrl.Left - 30
                                        triangle17_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this attempt and is not read
                                        ' anywhere in this handler.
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

            ' Row two neighbour on the far side: a placed piece exactly 30 pixels to the left
            ' whose d edge carries 3 or 4. Its number goes to chiffre3d and pairs with this
            ' piece's g number (5).
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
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
            ' The upper neighbour check is the same as attempt 1's: exactly 53 pixels above, b
            ' edge 1 or 4, result in chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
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
            ' This is the same overlap rejection as after attempt 1. When attempt 2 found nothing,
            ' it again tests the unsnapped drop position, and a match ends the handler before
            ' attempt 3.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle17_4.Top = ctrl4.Top And triangle17_4.Left = ctrl4.Left And ctrl4.Name <> "triangle17_4" Then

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
            ' Window for attempt 2: row one pairs chiffre2g with chiffre1d (4), row two chiffre3d
            ' with chiffre1g (5), and row three chiffre4b with chiffre1h (2).
            If trg2 = 1 Then

                'demarage de la calculette
                Dim calcul2 As New calculseul
                calcul2.Show()

                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' Subtraction example: chiffre2g 6 against chiffre1d 4 reads 6 - 4; with
                    ' chiffre2g 3 it reads 4 - 3.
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
                ' Row two reuses the operation rules with the left-hand neighbour's number facing
                ' this piece's g number.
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Rows without a neighbour are blanked exactly as in attempt 1.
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
        ' Attempt 3 runs only when neither side attempt succeeded and tries to hang the piece
        ' under a placed piece. The slot is 53 pixels below ctrl at the same Left with a 10 pixel
        ' window. The found piece's b edge must carry 1 or 4, and its number meets this piece's h
        ' number.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle17_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: ctrl at Left 200, Top 100 and a drop at Left 195, Top
                                ' 160 give 160 - 100 - 53 = 7 and -5, so the piece moves to Left
                                ' 200, Top 153.
                                If triangle17_4.Top - ctrl.Top - 53 <= 10 And triangle17_4.Top - ctrl.Top - 53 >= -10 And triangle17_4.Left - ctrl.Left <= 10 And triangle17_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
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

            ' Row two comes from a piece exactly 30 pixels to the left: d edge 3 or 4, number into
            ' chiffre3d, paired with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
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
            ' Row three comes from a piece exactly 30 pixels to the right: g edge 2 or 4, number
            ' into chiffre4g, paired with chiffre1d. No piece above is checked in this attempt.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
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
            ' This is the overlap rejection again, run after attempt 3's neighbour checks.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle17_4.Top = ctrl4.Top And triangle17_4.Left = ctrl4.Left And ctrl4.Name <> "triangle17_4" Then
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
            ' Window for attempt 3: row one pairs chiffre2b with chiffre1h (2), row two chiffre3d
            ' with chiffre1g (5), and row three chiffre4g with chiffre1d (4).
            If trg3 = 1 Then

                'demarage de la calculette
                Dim calcul3 As New calculseul
                calcul3.Show()

                Timer2.Enabled = True
                valide.Text = "1"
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
                    ' This is the same one-or-two random order as in the other multiplication
                    ' rows; each row draws its own value of mul.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' Blanking uses the attempt 3 flags, so a row is disabled only when its own side
                ' neighbour was not found.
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
        ' No attempt snapped, so the piece returns to where triangle17_1 sits. On this path the
        ' handler never disabled it, so it stays draggable.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle17_4.Top = triangle17_1.Top
            triangle17_4.Left = triangle17_1.Left
        End If
        ' The counter rises only on a placement that passed every check, because each rejection
        ' leaves through Exit Sub before reaching this point. compteur then shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle

        End If
    End Sub
End Class
