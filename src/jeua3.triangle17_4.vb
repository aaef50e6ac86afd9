' Handles the mouse release on the triangle17_4 picture in Panel1 and tries to attach it to
' triangles already placed there. A right-button release swaps it for triangle17_5. Otherwise
' three searches run in a fixed order of priority: a placed odd-numbered triangle 30 pixels to the
' left, then one 30 pixels to the right, then one 53 pixels above. Each search checks the
' neighbour's colour code through couleur_triangle and reads its number through chiffrage, then
' looks for extra neighbours around the new position. A success opens a calculseul form with up to
' three number pairs and bumps the counter; any clash sends the piece back to triangle17_1's
' position.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Shared state is read and written throughout: couleur1 feeds couleur_triangle, chiffre feeds
    ''' chiffrage, and operation, chiffremultiple and nombrechiffre shape the form that is opened.
    ''' </summary>
    Private Sub triangle17_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle17_4.MouseUpEvent
        ' This button hides triangle17_4 and brings triangle17_5 to the front. The placement tests
        ' below do not run afterwards.
        If e.button = 2 Then
            triangle17_4.Visible = False
            triangle17_5.Visible = True
            triangle17_5.BringToFront()
            Exit Sub
        End If
        ' Only a button value of 1 clears _mouseDown. Any value other than 2 still goes on to the
        ' placement searches below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The nine flags belong three to each placement phase: one flag for the first neighbour
        ' and two for the extra neighbours. They are cleared on every release so values from an
        ' earlier drop cannot open rows or skip phases now.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own three numbers, 5, 4 and 2. They are overwritten on every
        ' release, and each is paired in the form with the number of the neighbour on the matching
        ' side.
        chiffre1g = 5
        chiffre1d = 4
        chiffre1h = 2
        'triangle equerre 2 0 2à droite
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' Each built name causes a full scan of Panel1.Controls. Only a control whose Name
                ' equals it goes further.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as already placed, since this handler disables
                        ' triangle17_4 once it snaps. The drop must also sit higher than socle1's
                        ' top minus triangle1_1's height; for example, with 500 and 60, Top must
                        ' be under 440.
                        If ctrl.Enabled = False And triangle17_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle12_3" gives "12_3" and couleur1 becomes "coul12_3d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be set before this call, because the couleur tested
                            ' just after is read right after it.
                            couleur_triangle()
                            ' This allows a tolerance of 10 pixels around the spot 30 pixels right
                            ' of the neighbour. Example: with the neighbour at Left 100, Top 200,
                            ' a drop at Left 135, Top 195 gives 135-130=5 and 195-200=-5, so it
                            ' matches and snaps to Left 130, Top 200.
                            If triangle17_4.Top - ctrl.Top <= 10 And triangle17_4.Top - ctrl.Top >= -10 And triangle17_4.Left - (ctrl.Left + 30) <= 10 And triangle17_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 3 or 4 accept a piece on this side. Any other
                                ' code rejects the drop outright.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads chiffre, so chiffre is set first. The
                                    ' chiffred it leaves is kept as chiffre2d, the first number of
                                    ' the form's first row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle17_4.Top = ctrl.Top
                                    triangle17_4.Left = ctrl.Left + 30
                                    ' Disabling the piece makes it count as placed, both for this
                                    ' handler's later checks and for searches that look for
                                    ' disabled triangles.
                                    triangle17_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece goes back to triangle17_1's
                                    ' position. Exit Sub leaves trg1 at 0, opens no form and does
                                    ' not change the counter.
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
        ' une seule droite
        If trg1 = 1 Then
            ' This runs only after a snap, so exact equality is enough: the piece now sits exactly
            ' on the grid.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' This looks for a placed triangle exactly 30 pixels to the right.
                                ' The first neighbour sits 30 pixels to the left, so it cannot
                                ' match here. Example: with the piece at Left 130, a control at
                                ' Left 160 and the same Top matches.
                                If triangle17_4.Left + 30 = ctrl2.Left And triangle17_4.Top = ctrl2.Top Then
                                    ' This side accepts colour codes 2 or 4, and its number is
                                    ' kept as chiffre3g for the second row.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Even though the piece already snapped, a clash here
                                        ' re-enables it and sends it back. Exit Sub skips the form
                                        ' and the counter, although trg1 stays 1 until the next
                                        ' release resets it.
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

        '5 triangle equerre  au milieu
        If trg1 = 1 Then
            ' This looks for a placed triangle exactly 53 pixels above at the same Left. Its "b"
            ' code must be 1 or 4, and its number becomes chiffre4b for the third row.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: with the piece at Top 253, Left 130, a control at Top
                                ' 200, Left 130 matches.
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
        'triangle equerre 2 0 2 équerre  4 0 4
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps the piece from counting itself, because
                            ' triangle17_4 is even-suffixed and disabled once snapped.
                            If triangle17_4.Top = ctrl4.Top And triangle17_4.Left = ctrl4.Left And ctrl4.Name <> "triangle17_4" Then
                                ' Re-enabling before moving the piece back lets it be dragged
                                ' again. Exiting here leaves the form unopened and the counter
                                ' unchanged.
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
        'fin triangle equerre 2 0 2 à droite

        If trg1 = 1 Then
            ' A new calculseul is created for each successful placement. Show does not block, so
            ' the fields below are filled after the form is already visible.
            Dim calculeseul As New calculseul()
            calculeseul.Show()

            ' operation chooses the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any other
            ' value leaves the first row's numbers and sign unset.
            If operation = 1 Then
                calculeseul.chiffre1.Text = (chiffre2d)
                calculeseul.chiffre2.Text = (chiffre1g)
                calculeseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger number goes first, so the subtraction is never negative. On a tie
                ' chiffre1g is written first, which shows the same value either way. Example:
                ' chiffre2d 3 and chiffre1g 5 show as 5 - 3.
                If chiffre2d > chiffre1g Then

                    calculeseul.chiffre1.Text = (chiffre2d)
                    calculeseul.chiffre2.Text = (chiffre1g)
                Else
                    calculeseul.chiffre1.Text = (chiffre1g)
                    calculeseul.chiffre2.Text = (chiffre2d)
                End If
                calculeseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                'mmultiplication
                Randomize()
                ' Rnd lies in [0,1), so 2*Rnd()+1 lies in [1,3) and Int gives 1 or 2. This picks
                ' the order of the two factors at random, with about even odds.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculeseul.chiffre1.Text = (chiffre2d)
                    calculeseul.chiffre2.Text = (chiffre1g)
                Else
                    calculeseul.chiffre1.Text = (chiffre1g)
                    calculeseul.chiffre2.Text = (chiffre2d)
                End If
                calculeseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                'division
                If chiffre2d > chiffre1g Then
                    calculeseul.chiffre1.Text = (chiffre2d)
                    calculeseul.chiffre2.Text = (chiffre1g)
                Else
                    calculeseul.chiffre1.Text = (chiffre1g)
                    calculeseul.chiffre2.Text = (chiffre2d)
                End If
                calculeseul.signe1.Text = ":"
            End If
            ' The second row is filled only when a triangle 30 pixels to the right was found. It
            ' pairs that neighbour's chiffre3g with this piece's chiffre1d (4), using the same
            ' sign rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculeseul.chiffre3.Text = (chiffre3g)
                    calculeseul.chiffre4.Text = (chiffre1d)
                    calculeseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then

                        calculeseul.chiffre3.Text = (chiffre3g)
                        calculeseul.chiffre4.Text = (chiffre1d)
                    Else
                        calculeseul.chiffre3.Text = (chiffre1d)
                        calculeseul.chiffre4.Text = (chiffre3g)
                    End If
                    calculeseul.signe2.Text = "-"

                ElseIf operation = 3 Then
                    'mmultiplication
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculeseul.chiffre3.Text = (chiffre3g)
                        calculeseul.chiffre4.Text = (chiffre1d)
                    Else
                        calculeseul.chiffre3.Text = (chiffre1d)
                        calculeseul.chiffre4.Text = (chiffre3g)
                    End If
                    calculeseul.signe2.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calculeseul.chiffre3.Text = (chiffre3g)
                        calculeseul.chiffre4.Text = (chiffre1d)
                    Else
                        calculeseul.chiffre3.Text = (chiffre1d)
                        calculeseul.chiffre4.Text = (chiffre3g)
                    End If
                    calculeseul.signe2.Text = ":"
                End If

            End If
            ' The third row pairs the number of the triangle above (chiffre4b) with chiffre1h (2),
            ' under the same ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculeseul.chiffre5.Text = (chiffre4b)
                    calculeseul.chiffre6.Text = (chiffre1h)
                    calculeseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then

                        calculeseul.chiffre5.Text = (chiffre4b)
                        calculeseul.chiffre6.Text = (chiffre1h)
                    Else
                        calculeseul.chiffre5.Text = (chiffre1h)
                        calculeseul.chiffre6.Text = (chiffre4b)
                    End If
                    calculeseul.signe3.Text = "-"

                ElseIf operation = 3 Then
                    'mmultiplication
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculeseul.chiffre5.Text = (chiffre4b)
                        calculeseul.chiffre6.Text = (chiffre1h)
                    Else
                        calculeseul.chiffre5.Text = (chiffre1h)
                        calculeseul.chiffre6.Text = (chiffre4b)
                    End If
                    calculeseul.signe3.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then
                        calculeseul.chiffre5.Text = (chiffre4b)
                        calculeseul.chiffre6.Text = (chiffre1h)
                    Else
                        calculeseul.chiffre5.Text = (chiffre1h)
                        calculeseul.chiffre6.Text = (chiffre4b)
                    End If
                    calculeseul.signe3.Text = ":"
                End If
            End If
            ' Rows with no neighbour show "/" in both numbers and the result box, and the result
            ' box is disabled so nothing can be typed there.
            If trd1 = 0 Then
                calculeseul.chiffre3.Text = "/"
                calculeseul.chiffre4.Text = "/"
                calculeseul.resultat2.Text = "/"
                calculeseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculeseul.chiffre5.Text = "/"
                calculeseul.chiffre6.Text = "/"
                calculeseul.resultat3.Text = "/"
                calculeseul.resultat3.Enabled = False
            End If
            ' When only the first row exists, the total box is also filled with "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculeseul.total.Text = "/"
                calculeseul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the first row's two labels always get the nombrechiffre
            ' prefix. Rows two and three get it only when their neighbour was found.
            If chiffremultiple = 1 Then
                calculeseul.m1.Text = (nombrechiffre) & " x"
                calculeseul.m2.Text = (nombrechiffre) & " x"
                If trd1 = 1 Then
                    calculeseul.m3.Text = (nombrechiffre) & " x"
                    calculeseul.m4.Text = (nombrechiffre) & " x"

                End If
                If trh1 = 1 Then
                    calculeseul.m5.Text = (nombrechiffre) & " x"
                    calculeseul.m6.Text = (nombrechiffre) & " x"

                End If
            End If
        End If


        'triangle equerre 2 0 2 à gauche
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle17_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Here the target is 30 pixels left of the neighbour. Example:
                                ' with the neighbour at Left 100, Top 200, a drop at Left 65, Top
                                ' 204 gives 65-70=-5 and 4, so it snaps to Left 70, Top 200.
                                If triangle17_4.Top - ctrl.Top <= 10 And triangle17_4.Top - ctrl.Top >= -10 And triangle17_4.Left - (ctrl.Left - 30) <= 10 And triangle17_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' The neighbour's "g" code must be 2 or 4. Its number becomes
                                    ' chiffre2g, which is paired later with chiffre1d.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle17_4.Top = ctrl.Top
                                        triangle17_4.Left = ctrl.Left - 30
                                        triangle17_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path, and never cleared
                                        ' in this handler.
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
            ' une seule droite
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Exact match 30 pixels to the left of the snapped piece. Its
                                    ' "d" code must be 3 or 4, and its number becomes chiffre3d
                                    ' for the second row.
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

            '5 triangle equerre  au milieu

            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' This is the same 53-pixel test above as in the first phase,
                                    ' and it fills chiffre4b and trh2.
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

            'triangle equerre 2 0 2 équerre  4 0 4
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

            ' This form pairs chiffre2g with chiffre1d (4), chiffre3d with chiffre1g (5) and
            ' chiffre4b with chiffre1h (2). Rows and labels follow the same rules as the first
            ' phase's form.
            If trg2 = 1 Then
                Dim calculeseul As New calculseul()
                calculeseul.Show()
                '1 0 1 étages
                If operation = 1 Then
                    calculeseul.chiffre1.Text = (chiffre2g)
                    calculeseul.chiffre2.Text = (chiffre1d)
                    calculeseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger value comes first; on a tie chiffre1d is written first.
                    If chiffre2g > chiffre1d Then

                        calculeseul.chiffre1.Text = (chiffre2g)
                        calculeseul.chiffre2.Text = (chiffre1d)
                    Else
                        calculeseul.chiffre1.Text = (chiffre1d)
                        calculeseul.chiffre2.Text = (chiffre2g)
                    End If
                    calculeseul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    'mmultiplication
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculeseul.chiffre1.Text = (chiffre2g)
                        calculeseul.chiffre2.Text = (chiffre1d)
                    Else
                        calculeseul.chiffre1.Text = (chiffre1d)
                        calculeseul.chiffre2.Text = (chiffre2g)
                    End If
                    calculeseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    'division
                    If chiffre2g > chiffre1d Then
                        calculeseul.chiffre1.Text = (chiffre2g)
                        calculeseul.chiffre2.Text = (chiffre1d)
                    Else
                        calculeseul.chiffre1.Text = (chiffre1d)
                        calculeseul.chiffre2.Text = (chiffre2g)
                    End If
                    calculeseul.signe1.Text = ":"
                End If
                ' The second row appears only if a placed triangle lies exactly 30 pixels to the
                ' left.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculeseul.chiffre3.Text = (chiffre3d)
                        calculeseul.chiffre4.Text = (chiffre1g)
                        calculeseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculeseul.chiffre3.Text = (chiffre3d)
                            calculeseul.chiffre4.Text = (chiffre1g)
                        Else
                            calculeseul.chiffre3.Text = (chiffre1g)
                            calculeseul.chiffre4.Text = (chiffre3d)
                        End If
                        calculeseul.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        'mmultiplication
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculeseul.chiffre3.Text = (chiffre3d)
                            calculeseul.chiffre4.Text = (chiffre1g)
                        Else
                            calculeseul.chiffre3.Text = (chiffre1g)
                            calculeseul.chiffre4.Text = (chiffre3d)
                        End If
                        calculeseul.signe2.Text = "x"
                    ElseIf operation = 4 Then


                        If chiffre3d > chiffre1g Then
                            calculeseul.chiffre3.Text = (chiffre3d)
                            calculeseul.chiffre4.Text = (chiffre1g)
                        Else
                            calculeseul.chiffre3.Text = (chiffre1g)
                            calculeseul.chiffre4.Text = (chiffre3d)
                        End If
                        calculeseul.signe2.Text = ":"
                    End If

                End If
                ' The third row appears only if a placed triangle lies exactly 53 pixels above.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculeseul.chiffre5.Text = (chiffre4b)
                        calculeseul.chiffre6.Text = (chiffre1h)
                        calculeseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then

                            calculeseul.chiffre5.Text = (chiffre4b)
                            calculeseul.chiffre6.Text = (chiffre1h)
                        Else
                            calculeseul.chiffre5.Text = (chiffre1h)
                            calculeseul.chiffre6.Text = (chiffre4b)
                        End If
                        calculeseul.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        'mmultiplication
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculeseul.chiffre5.Text = (chiffre4b)
                            calculeseul.chiffre6.Text = (chiffre1h)
                        Else
                            calculeseul.chiffre5.Text = (chiffre1h)
                            calculeseul.chiffre6.Text = (chiffre4b)
                        End If
                        calculeseul.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            calculeseul.chiffre5.Text = (chiffre4b)
                            calculeseul.chiffre6.Text = (chiffre1h)
                        Else
                            calculeseul.chiffre5.Text = (chiffre1h)
                            calculeseul.chiffre6.Text = (chiffre4b)
                        End If
                        calculeseul.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are shown as "/" and their result boxes are disabled, keyed on this
                ' phase's flags.
                If trd2 = 0 Then
                    calculeseul.chiffre3.Text = "/"
                    calculeseul.chiffre4.Text = "/"
                    calculeseul.resultat2.Text = "/"
                    calculeseul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculeseul.chiffre5.Text = "/"
                    calculeseul.chiffre6.Text = "/"
                    calculeseul.resultat3.Text = "/"
                    calculeseul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculeseul.total.Text = "/"
                    calculeseul.total.Enabled = False
                End If
                ' The nombrechiffre prefix follows the same per-row rule as in the first phase.
                If chiffremultiple = 1 Then
                    calculeseul.m1.Text = (nombrechiffre) & " x"
                    calculeseul.m2.Text = (nombrechiffre) & " x"
                    If trd2 = 1 Then
                        calculeseul.m3.Text = (nombrechiffre) & " x"
                        calculeseul.m4.Text = (nombrechiffre) & " x"

                    End If
                    If trh2 = 1 Then
                        calculeseul.m5.Text = (nombrechiffre) & " x"
                        calculeseul.m6.Text = (nombrechiffre) & " x"

                    End If
                End If

            End If
        End If
        'vers la droitecases

        'AU MILIEU
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle17_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' This tests for a placed triangle 53 pixels above, with 10 pixels
                                ' of tolerance. Example: with the neighbour at Top 200, Left 100,
                                ' a drop at Top 258, Left 95 gives 258-200-53=5 and -5, so it
                                ' snaps to Top 253, Left 100.
                                If triangle17_4.Top - ctrl.Top - 53 <= 10 And triangle17_4.Top - ctrl.Top - 53 >= -10 And triangle17_4.Left - ctrl.Left <= 10 And triangle17_4.Left - ctrl.Left >= -10 Then
                                    ' The neighbour's "b" code must be 1 or 4. Its number becomes
                                    ' chiffre2b, which is paired with chiffre1h (2).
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
            '1 0 1 étages
            If trg3 = 1 Then
                ' After a vertical snap, a placed triangle exactly 30 pixels to the left, with a
                ' "d" code of 3 or 4, fills chiffre3d and trd3.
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
            'une seule droite
            If trg3 = 1 Then
                ' A placed triangle exactly 30 pixels to the right, with a "g" code of 2 or 4,
                ' fills chiffre4g and trh3. In this phase trh3 marks a right-hand neighbour, not
                ' one above.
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
            'triangle equerre 2 0 2 équerre  4 0 4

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
            ' This form pairs chiffre2b with chiffre1h (2), chiffre3d with chiffre1g (5) and
            ' chiffre4g with chiffre1d (4).
            If trg3 = 1 Then
                Dim calculeseul As New calculseul()
                calculeseul.Show()
                '  triangle equerre 4 0 4 et 2 0 2à droite
                If operation = 1 Then
                    calculeseul.chiffre1.Text = (chiffre2b)
                    calculeseul.chiffre2.Text = (chiffre1h)
                    calculeseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then

                        calculeseul.chiffre1.Text = (chiffre2b)
                        calculeseul.chiffre2.Text = (chiffre1h)
                    Else
                        calculeseul.chiffre1.Text = (chiffre1h)
                        calculeseul.chiffre2.Text = (chiffre2b)
                    End If
                    calculeseul.signe1.Text = "-"

                ElseIf operation = 3 Then
                    'mmultiplication
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculeseul.chiffre1.Text = (chiffre2b)
                        calculeseul.chiffre2.Text = (chiffre1h)
                    Else
                        calculeseul.chiffre1.Text = (chiffre1h)
                        calculeseul.chiffre2.Text = (chiffre2b)
                    End If
                    calculeseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    'division
                    If chiffre2b > chiffre1h Then
                        calculeseul.chiffre1.Text = (chiffre2b)
                        calculeseul.chiffre2.Text = (chiffre1h)
                    Else
                        calculeseul.chiffre1.Text = (chiffre1h)
                        calculeseul.chiffre2.Text = (chiffre2b)
                    End If
                    calculeseul.signe1.Text = ":"
                End If
                ' The second row is keyed on the left-hand neighbour found in this phase.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculeseul.chiffre3.Text = (chiffre3d)
                        calculeseul.chiffre4.Text = (chiffre1g)
                        calculeseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculeseul.chiffre3.Text = (chiffre3d)
                            calculeseul.chiffre4.Text = (chiffre1g)
                        Else
                            calculeseul.chiffre3.Text = (chiffre1g)
                            calculeseul.chiffre4.Text = (chiffre3d)
                        End If
                        calculeseul.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        'mmultiplication
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculeseul.chiffre3.Text = (chiffre3d)
                            calculeseul.chiffre4.Text = (chiffre1g)
                        Else
                            calculeseul.chiffre3.Text = (chiffre1g)
                            calculeseul.chiffre4.Text = (chiffre3d)
                        End If
                        calculeseul.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calculeseul.chiffre3.Text = (chiffre3d)
                            calculeseul.chiffre4.Text = (chiffre1g)
                        Else
                            calculeseul.chiffre3.Text = (chiffre1g)
                            calculeseul.chiffre4.Text = (chiffre3d)
                        End If
                        calculeseul.signe2.Text = ":"
                    End If

                End If
                ' The third row is keyed on the right-hand neighbour. On a tie in subtraction or
                ' division, chiffre1d is written first.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculeseul.chiffre5.Text = (chiffre4g)
                        calculeseul.chiffre6.Text = (chiffre1d)
                        calculeseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then

                            calculeseul.chiffre5.Text = (chiffre4g)
                            calculeseul.chiffre6.Text = (chiffre1d)
                        Else
                            calculeseul.chiffre5.Text = (chiffre1d)
                            calculeseul.chiffre6.Text = (chiffre4g)
                        End If
                        calculeseul.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        'mmultiplication
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculeseul.chiffre5.Text = (chiffre4g)
                            calculeseul.chiffre6.Text = (chiffre1d)
                        Else
                            calculeseul.chiffre5.Text = (chiffre1d)
                            calculeseul.chiffre6.Text = (chiffre4g)
                        End If
                        calculeseul.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            calculeseul.chiffre5.Text = (chiffre4g)
                            calculeseul.chiffre6.Text = (chiffre1d)
                        Else
                            calculeseul.chiffre5.Text = (chiffre1d)
                            calculeseul.chiffre6.Text = (chiffre4g)
                        End If
                        calculeseul.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour get "/" placeholders and disabled result boxes, exactly
                ' as in the other two phases.
                If trd3 = 0 Then
                    calculeseul.chiffre3.Text = "/"
                    calculeseul.chiffre4.Text = "/"
                    calculeseul.resultat2.Text = "/"
                    calculeseul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculeseul.chiffre5.Text = "/"
                    calculeseul.chiffre6.Text = "/"
                    calculeseul.resultat3.Text = "/"
                    calculeseul.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculeseul.total.Text = "/"
                    calculeseul.total.Enabled = False
                End If
                ' The prefix labels follow trd3 and trh3 for rows two and three.
                If chiffremultiple = 1 Then
                    calculeseul.m1.Text = (nombrechiffre) & " x"
                    calculeseul.m2.Text = (nombrechiffre) & " x"
                    If trd3 = 1 Then
                        calculeseul.m3.Text = (nombrechiffre) & " x"
                        calculeseul.m4.Text = (nombrechiffre) & " x"

                    End If
                    If trh3 = 1 Then
                        calculeseul.m5.Text = (nombrechiffre) & " x"
                        calculeseul.m6.Text = (nombrechiffre) & " x"

                    End If

                End If
            End If
        End If
        ' No phase snapped, so the piece returns to triangle17_1's position. Its Enabled state is
        ' left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle17_4.Top = triangle17_1.Top
            triangle17_4.Left = triangle17_1.Left
        End If
        ' The counter rises by one for each release that snapped the piece without a later clash.
        ' A clash exits before this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
