' Handles the mouse release on piece triangle32_5: a right-button release swaps it for
' triangle32_6, and any other release tries to snap it just right of, then just left of, then just
' above a disabled even-suffixed piece. A spot is kept only when the edge colour code from
' couleur_triangle suits it; chiffrage then gives the neighbour's number, the piece is disabled to
' lock it, and pieces touching the new spot are looked up the same way. A wrong colour or an
' occupied spot sends it back to triangle32_2's position. A success opens a calculseul window and
' bumps the counter; state lives in class fields shared with both helpers.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Every rejection path ends with Exit Sub before any window is opened or the counter is
    ''' touched, so a piece sent back to triangle32_2's position never counts as a placement.
    ''' </summary>
    Private Sub triangle32_5_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle32_5.MouseUpEvent
        ' Each of the three windows belongs to one snapping branch (right, left, above); at most
        ' one branch opens a window per release, because later branches run only while the earlier
        ' flags are still 0.
        Dim calc As calculseul
        Dim calc2 As calculseul
        Dim calc3 As calculseul
        ' Button 2 is the right button. It hides this piece and shows triangle32_6 in its place, and
        ' the placement checks below do not run.
        If e.button = 2 Then
            triangle32_5.Visible = False
            triangle32_6.Visible = True
            ' BringToFront puts the swapped-in piece on top of the other controls in its
            ' container, so it is not drawn under a piece that overlaps it.
            triangle32_6.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown; a release of any other button except 2
        ' still runs all the placement checks below with the flag left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' The trg flags record which branch snapped the piece (1 = right of a piece, 2 = left, 3 =
        ' above); the trd and trh flags record whether a second and third neighbour were found for
        ' that branch. They are cleared on every release because they are class fields and would
        ' otherwise keep the last placement's values.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own numbers on its g, d and b sides are fixed at 1 here, so every row of
        ' the calculation window pairs a neighbour's number with 1.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1b = 1
        ' Builds every name from triangle1_2 to triangle61_6 with even suffixes only (61 x 3 = 183
        ' names) and, for each, walks all controls of Panel1 comparing names, so only
        ' even-suffixed pieces can serve as a snapping target.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                ' For a = 12 and b = 4 the name is "triangle12_4".
                triangle = "triangle" & CStr(a) & "_" & CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        'Verification s'il est devenu inactif 
                        If (ctrl.Enabled = False) And (ctrl.Top < socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 cuts off the "triangle" prefix, so
                            ' "triangle12_4" gives "12_4" and couleur1 becomes "coul12_4d"; the
                            ' length 12 only needs to reach past the end of the name.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" ' couleur d du triangle 
                            ' couleur1 must be filled before this call, and couleur is read right
                            ' after it, so the two lines cannot be swapped or separated by another
                            ' couleur_triangle call.
                            couleur_triangle()
                            'Verification qu il soit bien a sa place 
                            If (triangle32_5.Top - ctrl.Top <= 10) And (triangle32_5.Top - ctrl.Top >= -10) And (triangle32_5.Left - (ctrl.Left + 30) <= 10) And (triangle32_5.Left - (ctrl.Left + 30) >= -10) Then
                                'Verification qu il ne s'agisse pas de la meme couleur 
                                If (couleur = 3) Or (couleur = 4) Then
                                    ' chiffrage is called with chiffre set to the same d-side key,
                                    ' and chiffred is read straight afterwards; the helper's
                                    ' result lands in a shared field, so the assignment must
                                    ' follow the call.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d" 'je recupere le chiffre de triangle drag 
                                    chiffrage()
                                    chiffre2d = chiffred 'chiffre 3 correspond au triangle drag, marque ou triangle est place
                                    ' Snap example: a candidate at Left 100, Top 200 and a drop at
                                    ' Left 137, Top 195 gives 137 - 130 = 7 and 195 - 200 = -5,
                                    ' both within 10, so the piece moves to Left 130, Top 200.
                                    triangle32_5.Top = ctrl.Top
                                    triangle32_5.Left = ctrl.Left + 30
                                    ' Disabling the piece locks it and also makes it count as a
                                    ' placed piece in every later scan, including scans run by
                                    ' other pieces' handlers, since all of them only look at
                                    ' disabled controls.
                                    triangle32_5.Enabled = False
                                    ' The loop does not stop on a match, so a later candidate that
                                    ' also passes the tests snaps the piece again and overwrites
                                    ' chiffre2d.
                                    trg1 = 1 'd'abord
                                Else
                                    ' Colour rejected at the first snap: the piece goes back to
                                    ' triangle32_2's position; Enabled is not reset here because
                                    ' it has not yet been set to False on this path.
                                    triangle32_5.Top = triangle32_2.Top
                                    triangle32_5.Left = triangle32_2.Left
                                    Exit Sub
                                End If 'lorsque c'est bon il y a calcule et on ne peut plus bouge le triangle
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'ensuite si trg1 = 1 alors triangle drag a des resultat dans le haut droite ou bas 
        If trg1 = 1 Then
            ' Second neighbour search: the piece has already snapped, so exact equality is used
            ' instead of the 10-pixel tolerance, and the socle1 filter no longer applies.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If (ctrl2.Enabled = False) Then
                                ' A piece to the right touches this one with its g side, so the g
                                ' colour key is built for it.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" ' couleur g du triangle 
                                couleur_triangle()
                                ' With this piece at Left 130, Top 200, only a disabled piece at
                                ' exactly Left 160, Top 200 is taken as the right neighbour.
                                If (triangle32_5.Left + 30 = ctrl2.Left) And (triangle32_5.Top = ctrl2.Top) Then
                                    ' The g side accepts colour codes 1 or 4, the d side 3 or 4
                                    ' and the h side 2 or 4, so code 4 is accepted on every side.
                                    If (couleur = 1) Or (couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Rejection after snapping: Enabled goes back to True
                                        ' because the first match disabled the piece, otherwise it
                                        ' would stay locked away from the pile.
                                        triangle32_5.Top = triangle32_2.Top
                                        triangle32_5.Left = triangle32_2.Left
                                        triangle32_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third search, for a piece directly below: same Left, Top exactly 53 pixels lower.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & CStr(f) & "_" & CStr(g) 'triangle horizontal
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If (ctrl3.Enabled = False) Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" ' couleur h du triangle 
                                couleur_triangle()
                                ' With this piece at Left 130, Top 200, only a disabled piece at
                                ' Left 130, Top 253 matches.
                                If (triangle32_5.Top + 53 = ctrl3.Top) And (triangle32_5.Left = ctrl3.Left) Then
                                    If (couleur = 2) Or (couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' chiffre4h is one field reused by all three branches for
                                        ' the piece below; it is only read when the matching trh
                                        ' flag is 1.
                                        chiffre4h = chiffreh 'chiffre 5 correspond au triangle horitontal
                                        trh1 = 1
                                    Else
                                        ' Same return-and-re-enable path as for a rejected right
                                        ' neighbour.
                                        triangle32_5.Top = triangle32_2.Top
                                        triangle32_5.Left = triangle32_2.Left
                                        triangle32_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'ensuite si trg2 = 1 alors triangle drag a des resultats dans une multiplication a droite 
        For h = 1 To 61
            ' Occupied-spot check over the odd suffixes 1, 3 and 5: any disabled odd-suffixed
            ' piece at exactly the same Top and Left as this one sends it back. It runs whether or
            ' not a snap happened.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If (ctrl4.Enabled = False) Then
                            ' The name test keeps the piece from matching itself, as triangle32_5
                            ' is among the names built by this loop.
                            If (triangle32_5.Top = ctrl4.Top) And (triangle32_5.Left = ctrl4.Left) And Not (ctrl4.Name = "triangle32_5") Then
                                ' Enabled is set back to True so the returned piece can be dragged
                                ' again.
                                triangle32_5.Enabled = True
                                triangle32_5.Top = triangle32_2.Top
                                triangle32_5.Left = triangle32_2.Left
                                triangle32_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The window is filled only after every check passed, so a rejected drop never leaves a
        ' half-filled window open.
        If trg1 = 1 Then
            ' A new calculseul instance is shown on every successful placement; earlier windows
            ' are left open.
            calc = New calculseul
            calc.Show()
            ' operation selects the sign: 1 is "+", 2 is "-", 3 is "x", 4 is ":"; with any other
            ' value no operand or sign of this row is written.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then 'soustraction
                ' Example: chiffre2d = 7 and chiffre1g = 1 give "7 - 1", while chiffre2d = 0 gives
                ' "1 - 0", so the difference never goes below zero.
                If chiffre2d > chiffre1g Then 'le plus grand au premier chiffre et le plus petit au deuxieme chiffre
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    ' On a tie the Else branch runs; both operands are equal, so the order does
                    ' not matter.
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "-"
            ElseIf operation = 3 Then 'multiplication
                ' Randomize reseeds from the system timer before each draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd + 1 lies in [1, 3) and Int gives 1 or
                ' 2; for example Rnd = 0.73 gives 2.46 and then 2.
                mul = Int((2 * Rnd()) + 1) ' je genere un nombre aleatoire 1-2 pour choisir du lequel le premier chiffre commence 
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "x"
            ElseIf operation = 4 Then 'division
                ' Same larger-first ordering as subtraction: chiffre2d = 2 and chiffre1g = 1 give
                ' "2 : 1" rather than "1 : 2".
                If chiffre2d > chiffre1g Then 'le plus grand au premier chiffre et le plus petit au deuxieme chiffre
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"
            End If

            ' Row two is written only when a second neighbour passed its colour test; otherwise
            ' the placeholders below fill it.
            If trd1 = 1 Then
                If operation = 1 Then
                    ' The right neighbour's g number is paired with this piece's own d number, the
                    ' two sides that touch.
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"
                ElseIf operation = 2 Then 'soustraction
                    If chiffre3g > chiffre1d Then 'le plus grand au premier chiffre et le plus petit au deuxieme chiffre
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "-"
                ElseIf operation = 3 Then 'multiplication
                    Randomize()
                    mul = Int((2 * Rnd()) + 1) ' je genere un nombre aleatoire 1-2 pour choisir du lequel le premier chiffre commence 
                    If mul = 1 Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = "x"
                ElseIf operation = 4 Then 'division
                    If chiffre3g > chiffre1d Then 'le plus grand au premier chiffre et le plus petit au deuxieme chiffre
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = ":"
                End If

            End If
            ' Row three pairs the number of the piece below (h side) with this piece's own b
            ' number.
            If trh1 = 1 Then
                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4h
                    calc.chiffre6.Text = chiffre1b
                    calc.signe3.Text = "+"
                ElseIf operation = 2 Then 'soustraction
                    If chiffre4h > chiffre1b Then 'le plus grand au premier chiffre et le plus petit au deuxieme chiffre
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h
                    End If
                    calc.signe3.Text = "-"
                ElseIf operation = 3 Then 'multiplication
                    Randomize()
                    mul = Int((2 * Rnd()) + 1) ' je genere un nombre aleatoire 1-2 pour choisir du lequel le premier chiffre commence 
                    If mul = 1 Then
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h
                    End If
                    calc.signe3.Text = "x"
                ElseIf operation = 4 Then 'division
                    If chiffre4h > chiffre1b Then 'le plus grand au premier chiffre et le plus petit au deuxieme chiffre
                        calc.chiffre5.Text = chiffre4h
                        calc.chiffre6.Text = chiffre1b
                    Else
                        calc.chiffre5.Text = chiffre1b
                        calc.chiffre6.Text = chiffre4h
                    End If
                    calc.signe3.Text = ":"
                End If
            End If
            ' A missing neighbour turns its row into "/" marks and disables the matching result
            ' box so nothing can be typed into it.
            If trd1 = 0 Then
                calc.chiffre3.Text = "/"
                calc.chiffre4.Text = "/"
                calc.resultat2.Text = "/"
                calc.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calc.chiffre5.Text = "/"
                calc.chiffre6.Text = "/"
                calc.resultat3.Text = "/"
                calc.resultat3.Enabled = False
            End If
            ' With only the first row in use, the total box is also marked "/" and disabled.
            If (trd1 = 0) And (trh1 = 0) Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label gets the shared nombrechiffre as a
            ' multiplier prefix; nombrechiffre = 3 gives "3 x".
            If chiffremultiple = 1 Then
                calc.m1.Text = nombrechiffre & " x"
                calc.m2.Text = nombrechiffre & " x"
                ' The labels for rows two and three are set only for rows that were filled, so "/"
                ' rows carry no multiplier.
                If trd1 = 1 Then
                    calc.m3.Text = nombrechiffre & " x"
                    calc.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calc.m5.Text = nombrechiffre & " x"
                    calc.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If




        ' The left-hand attempt runs only when the right-hand one found no spot; it repeats the
        ' same scan, mirrored.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            'Verification s'il est devenu inactif 
                            If (ctrl.Enabled = False) And (ctrl.Top < socle1.Top - triangle1_1.Height) Then
                                ' Here the candidate lies to the right of the dropped piece, so
                                ' its g side is the edge that touches.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" ' couleur g du triangle 
                                couleur_triangle()
                                'Verification qu il soit bien a sa place 
                                If (triangle32_5.Top - ctrl.Top <= 10) And (triangle32_5.Top - ctrl.Top >= -10) And (triangle32_5.Left - (ctrl.Left - 30) <= 10) And (triangle32_5.Left - (ctrl.Left - 30) >= -10) Then
                                    'Verification qu il ne s'agisse pas de la meme couleur 
                                    If (couleur = 1) Or (couleur = 4) Then
                                        ' Same order as before: chiffre is set, chiffrage runs,
                                        ' then chiffreg is copied.
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g" 'je recupere le chiffre de triangle drag 
                                        chiffrage()
                                        chiffre2g = chiffreg 'chiffre 3 correspond au triangle drag, marque ou triangle est place
                                        triangle32_5.Top = ctrl.Top
                                        ' Snap example: a candidate at Left 200, Top 100 and a
                                        ' drop at Left 165, Top 104 gives 165 - 170 = -5 and 104 -
                                        ' 100 = 4, so the piece moves to Left 170, Top 100.
                                        triangle32_5.Left = ctrl.Left - 30
                                        triangle32_5.Enabled = False
                                        trg2 = 1 'd'abord
                                        ' gauche is set to 1 only on this left-hand snap; no other
                                        ' branch here writes it.
                                        gauche = 1
                                    Else
                                        ' Colour rejected before anything was disabled, so only
                                        ' the position is reset.
                                        triangle32_5.Top = triangle32_2.Top
                                        triangle32_5.Left = triangle32_2.Left
                                        Exit Sub
                                    End If 'lorsque c'est bon il y a calcule et on ne peut plus bouge le triangle
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'ensuite si trg2 = 1 alors triangle drag a des resultat dans le haut droite ou bas 
            If trg2 = 1 Then
                ' From the new spot the piece looks exactly 30 pixels to its left for a piece
                ' whose d side touches it.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If (ctrl2.Enabled = False) Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" ' couleur d du triangle 
                                    couleur_triangle()
                                    ' With this piece at Left 170, Top 100, only a disabled piece
                                    ' at exactly Left 140, Top 100 matches.
                                    If (triangle32_5.Left - 30 = ctrl2.Left) And (triangle32_5.Top = ctrl2.Top) Then
                                        If (couleur = 3) Or (couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' Rejection after the snap re-enables the piece it had
                                            ' disabled.
                                            triangle32_5.Top = triangle32_2.Top
                                            triangle32_5.Left = triangle32_2.Left
                                            triangle32_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            If trg2 = 1 Then
                ' Same below-neighbour search as in the first branch: same Left, Top exactly 53
                ' pixels lower.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g) 'triangle horizontal
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If (ctrl3.Enabled = False) Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h" ' couleur h du triangle 
                                    couleur_triangle()
                                    If (triangle32_5.Top + 53 = ctrl3.Top) And (triangle32_5.Left = ctrl3.Left) Then
                                        If (couleur = 2) Or (couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh 'chiffre 5 correspond au triangle horitontal
                                            trh2 = 1
                                        Else
                                            triangle32_5.Top = triangle32_2.Top
                                            triangle32_5.Left = triangle32_2.Left
                                            triangle32_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'ensuite si trg2 = 1 alors triangle drag a des resultats dans une multiplication a droite 
            For h = 1 To 61
                ' Same occupied-spot check, run again after the left-hand attempt.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If (ctrl4.Enabled = False) Then
                                If (triangle32_5.Top = ctrl4.Top) And (triangle32_5.Left = ctrl4.Left) And Not (ctrl4.Name = "triangle32_5") Then
                                    triangle32_5.Enabled = True
                                    triangle32_5.Top = triangle32_2.Top
                                    triangle32_5.Left = triangle32_2.Left
                                    triangle32_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Opens the second window only if the left-hand snap succeeded.
            If trg2 = 1 Then
                calc2 = New calculseul
                calc2.Show()
                If operation = 1 Then
                    ' Row one pairs the snapped-to piece's g number with this piece's own d
                    ' number.
                    calc2.chiffre1.Text = chiffre2g
                    calc2.chiffre2.Text = chiffre1d
                    calc2.signe1.Text = "+"
                ElseIf operation = 2 Then 'soustraction
                    If chiffre2g > chiffre1d Then 'le plus grand au premier chiffre et le plus petit au deuxieme chiffre
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = "-"
                ElseIf operation = 3 Then 'multiplication
                    Randomize()
                    mul = Int((2 * Rnd()) + 1) ' je genere un nombre aleatoire 1-2 pour choisir du lequel le premier chiffre commence 
                    If mul = 1 Then
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = "x"
                ElseIf operation = 4 Then 'division
                    If chiffre2g > chiffre1d Then 'le plus grand au premier chiffre et le plus petit au deuxieme chiffre
                        calc2.chiffre1.Text = chiffre2g
                        calc2.chiffre2.Text = chiffre1d
                    Else
                        calc2.chiffre1.Text = chiffre1d
                        calc2.chiffre2.Text = chiffre2g
                    End If
                    calc2.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        ' Row two pairs the left neighbour's d number with this piece's own g
                        ' number.
                        calc2.chiffre3.Text = chiffre3d
                        calc2.chiffre4.Text = chiffre1g
                        calc2.signe2.Text = "+"
                    ElseIf operation = 2 Then 'soustraction
                        If chiffre3d > chiffre1g Then 'le plus grand au premier chiffre et le plus petit au deuxieme chiffre
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = "-"
                    ElseIf operation = 3 Then 'multiplication
                        Randomize()
                        mul = Int((2 * Rnd()) + 1) ' je genere un nombre aleatoire 1-2 pour choisir du lequel le premier chiffre commence 
                        If mul = 1 Then
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = "x"
                    ElseIf operation = 4 Then 'division
                        If chiffre3d > chiffre1g Then 'le plus grand au premier chiffre et le plus petit au deuxieme chiffre
                            calc2.chiffre3.Text = chiffre3d
                            calc2.chiffre4.Text = chiffre1g
                        Else
                            calc2.chiffre3.Text = chiffre1g
                            calc2.chiffre4.Text = chiffre3d
                        End If
                        calc2.signe2.Text = ":"
                    End If

                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        ' Row three is built exactly as in the first branch, from chiffre4h and
                        ' chiffre1b.
                        calc2.chiffre5.Text = chiffre4h
                        calc2.chiffre6.Text = chiffre1b
                        calc2.signe3.Text = "+"
                    ElseIf operation = 2 Then 'soustraction
                        If chiffre4h > chiffre1b Then 'le plus grand au premier chiffre et le plus petit au deuxieme chiffre
                            calc2.chiffre5.Text = chiffre4h
                            calc2.chiffre6.Text = chiffre1b
                        Else
                            calc2.chiffre5.Text = chiffre1b
                            calc2.chiffre6.Text = chiffre4h
                        End If
                        calc2.signe3.Text = "-"
                    ElseIf operation = 3 Then 'multiplication
                        Randomize()
                        mul = Int((2 * Rnd()) + 1) ' je genere un nombre aleatoire 1-2 pour choisir du lequel le premier chiffre commence 
                        If mul = 1 Then
                            calc2.chiffre5.Text = chiffre4h
                            calc2.chiffre6.Text = chiffre1b
                        Else
                            calc2.chiffre5.Text = chiffre1b
                            calc2.chiffre6.Text = chiffre4h
                        End If
                        calc2.signe3.Text = "x"
                    ElseIf operation = 4 Then 'division
                        If chiffre4h > chiffre1b Then 'le plus grand au premier chiffre et le plus petit au deuxieme chiffre
                            calc2.chiffre5.Text = chiffre4h
                            calc2.chiffre6.Text = chiffre1b
                        Else
                            calc2.chiffre5.Text = chiffre1b
                            calc2.chiffre6.Text = chiffre4h
                        End If
                        calc2.signe3.Text = ":"
                    End If
                End If
                ' Rows without a neighbour get "/" placeholders and disabled result boxes, as in
                ' the first window.
                If trd2 = 0 Then
                    calc2.chiffre3.Text = "/"
                    calc2.chiffre4.Text = "/"
                    calc2.resultat2.Text = "/"
                    calc2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc2.chiffre5.Text = "/"
                    calc2.chiffre6.Text = "/"
                    calc2.resultat3.Text = "/"
                    calc2.resultat3.Enabled = False
                End If
                If (trd2 = 0) And (trh2 = 0) Then
                    calc2.total.Text = "/"
                    calc2.total.Enabled = False
                End If
                ' Multiplier labels follow the same rule as for the first window.
                If chiffremultiple = 1 Then
                    calc2.m1.Text = nombrechiffre & " x"
                    calc2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc2.m3.Text = nombrechiffre & " x"
                        calc2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc2.m5.Text = nombrechiffre & " x"
                        calc2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The above-the-piece attempt runs only when neither side attempt found a spot.
        If (trg1 = 0) And (trg2 = 0) Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            'Verification s'il est devenu inactif 
                            If (ctrl.Enabled = False) And (ctrl.Top < socle1.Top - triangle1_1.Height) Then
                                ' The candidate lies below the dropped piece, so its h side is the
                                ' edge that touches.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h" ' couleur h du triangle 
                                ' The test that follows keeps the piece when its Top is about 53
                                ' pixels above the candidate: a candidate at Top 300 and a drop at
                                ' Top 250 gives 250 - 300 + 53 = 3, within 10.
                                couleur_triangle()
                                'Verification qu il soit bien a sa place 
                                If (triangle32_5.Top - ctrl.Top + 53 <= 10) And (triangle32_5.Top - ctrl.Top + 53 >= -10) And (triangle32_5.Left - ctrl.Left <= 10) And (triangle32_5.Left - ctrl.Left >= -10) Then
                                    'Verification qu il ne s'agisse pas de la meme couleur 
                                    If (couleur = 2) Or (couleur = 4) Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h" 'je recupere le chiffre de triangle drag 
                                        chiffrage()
                                        ' Here the h number of the piece below becomes the first
                                        ' operand, paired with this piece's own b number in row
                                        ' one.
                                        chiffre2h = chiffreh 'chiffre 3 correspond au triangle drag, marque ou triangle est place
                                        ' Snaps 53 pixels above the candidate at the candidate's
                                        ' exact Left.
                                        triangle32_5.Top = ctrl.Top - 53
                                        triangle32_5.Left = ctrl.Left
                                        triangle32_5.Enabled = False
                                        trg3 = 1 'd'abord
                                    Else
                                        triangle32_5.Top = triangle32_2.Top
                                        triangle32_5.Left = triangle32_2.Left
                                        Exit Sub
                                    End If 'lorsque c'est bon il y a calcule et on ne peut plus bouge le triangle
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'ensuite si trg3 = 1 alors triangle drag a des resultat dans le haut droite ou bas 
            If trg3 = 1 Then
                ' After snapping above, a disabled piece exactly 30 pixels to the left is looked
                ' up by its d side.
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If (ctrl2.Enabled = False) Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" ' couleur d du triangle 
                                    couleur_triangle()
                                    ' With this piece at Left 130, Top 247, only a piece at Left
                                    ' 100, Top 247 matches.
                                    If (triangle32_5.Left - 30 = ctrl2.Left) And (triangle32_5.Top = ctrl2.Top) Then
                                        If (couleur = 3) Or (couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle32_5.Top = triangle32_2.Top
                                            triangle32_5.Left = triangle32_2.Left
                                            triangle32_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            If trg3 = 1 Then
                ' Then a piece exactly 30 pixels to the right is looked up by its g side.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g) 'triangle horizontal
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If (ctrl3.Enabled = False) Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g" ' couleur g du triangle 
                                    couleur_triangle()
                                    ' With this piece at Left 130, Top 247, only a piece at Left
                                    ' 160, Top 247 matches.
                                    If (triangle32_5.Left + 30 = ctrl3.Left) And (triangle32_5.Top = ctrl3.Top) Then
                                        If (couleur = 1) Or (couleur = 4) Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle32_5.Top = triangle32_2.Top
                                            triangle32_5.Left = triangle32_2.Left
                                            triangle32_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'ensuite si trg3 = 1 alors triangle drag a des resultats dans une multiplication a droite 
            For h = 1 To 61
                ' Occupied-spot check again, after the above-the-piece attempt.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If (ctrl4.Enabled = False) Then
                                If (triangle32_5.Top = ctrl4.Top) And (triangle32_5.Left = ctrl4.Left) And Not (ctrl4.Name = "triangle32_5") Then
                                    triangle32_5.Enabled = True
                                    triangle32_5.Top = triangle32_2.Top
                                    triangle32_5.Left = triangle32_2.Left
                                    triangle32_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Opens the third window only if the above-the-piece snap succeeded.
            If trg3 = 1 Then
                calc3 = New calculseul
                calc3.Show()
                If operation = 1 Then
                    ' Row one pairs the lower piece's h number with this piece's own b number.
                    calc3.chiffre1.Text = chiffre2h
                    calc3.chiffre2.Text = chiffre1b
                    calc3.signe1.Text = "+"
                ElseIf operation = 2 Then 'soustraction
                    If chiffre2h > chiffre1b Then 'le plus grand au premier chiffre et le plus petit au deuxieme chiffre
                        calc3.chiffre1.Text = chiffre2h
                        calc3.chiffre2.Text = chiffre1b
                    Else
                        calc3.chiffre1.Text = chiffre1b
                        calc3.chiffre2.Text = chiffre2h
                    End If
                    calc3.signe1.Text = "-"
                ElseIf operation = 3 Then 'multiplication
                    Randomize()
                    mul = Int((2 * Rnd()) + 1) ' je genere un nombre aleatoire 1-2 pour choisir du lequel le premier chiffre commence 
                    If mul = 1 Then
                        calc3.chiffre1.Text = chiffre2h
                        calc3.chiffre2.Text = chiffre1b
                    Else
                        calc3.chiffre1.Text = chiffre1b
                        calc3.chiffre2.Text = chiffre2h
                    End If
                    calc3.signe1.Text = "x"
                ElseIf operation = 4 Then 'division
                    If chiffre2h > chiffre1b Then 'le plus grand au premier chiffre et le plus petit au deuxieme chiffre
                        calc3.chiffre1.Text = chiffre2h
                        calc3.chiffre2.Text = chiffre1b
                    Else
                        calc3.chiffre1.Text = chiffre1b
                        calc3.chiffre2.Text = chiffre2h
                    End If
                    calc3.signe1.Text = ":"
                End If


                If trd3 = 1 Then
                    If operation = 1 Then
                        ' Row two pairs chiffre3d with this piece's own g number.
                        calc3.chiffre3.Text = chiffre3d
                        calc3.chiffre4.Text = chiffre1g
                        calc3.signe2.Text = "+"
                    ElseIf operation = 2 Then 'soustraction
                        If chiffre3d > chiffre1g Then 'le plus grand au premier chiffre et le plus petit au deuxieme chiffre
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = "-"
                    ElseIf operation = 3 Then 'multiplication
                        Randomize()
                        mul = Int((2 * Rnd()) + 1) ' je genere un nombre aleatoire 1-2 pour choisir du lequel le premier chiffre commence 
                        If mul = 1 Then
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = "x"
                    ElseIf operation = 4 Then 'division
                        If chiffre3d > chiffre1g Then 'le plus grand au premier chiffre et le plus petit au deuxieme chiffre
                            calc3.chiffre3.Text = chiffre3d
                            calc3.chiffre4.Text = chiffre1g
                        Else
                            calc3.chiffre3.Text = chiffre1g
                            calc3.chiffre4.Text = chiffre3d
                        End If
                        calc3.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        ' Row three uses the same operands and ordering rules as in the other two
                        ' windows.
                        calc3.chiffre5.Text = chiffre4h
                        calc3.chiffre6.Text = chiffre1b
                        calc3.signe3.Text = "+"
                    ElseIf operation = 2 Then 'soustraction
                        If chiffre4h > chiffre1b Then 'le plus grand au premier chiffre et le plus petit au deuxieme chiffre
                            calc3.chiffre5.Text = chiffre4h
                            calc3.chiffre6.Text = chiffre1b
                        Else
                            calc3.chiffre5.Text = chiffre1b
                            calc3.chiffre6.Text = chiffre4h
                        End If
                        calc3.signe3.Text = "-"
                    ElseIf operation = 3 Then 'multiplication
                        Randomize()
                        mul = Int((2 * Rnd()) + 1) ' je genere un nombre aleatoire 1-2 pour choisir du lequel le premier chiffre commence 
                        If mul = 1 Then
                            calc3.chiffre5.Text = chiffre4h
                            calc3.chiffre6.Text = chiffre1b
                        Else
                            calc3.chiffre5.Text = chiffre1b
                            calc3.chiffre6.Text = chiffre4h
                        End If
                        calc3.signe3.Text = "x"
                    ElseIf operation = 4 Then 'division
                        If chiffre4h > chiffre1b Then 'le plus grand au premier chiffre et le plus petit au deuxieme chiffre
                            calc3.chiffre5.Text = chiffre4h
                            calc3.chiffre6.Text = chiffre1b
                        Else
                            calc3.chiffre5.Text = chiffre1b
                            calc3.chiffre6.Text = chiffre4h
                        End If
                        calc3.signe3.Text = ":"
                    End If
                End If
                ' Placeholder rows and disabled boxes follow the same rule as in the other two
                ' windows.
                If trd3 = 0 Then
                    calc3.chiffre3.Text = "/"
                    calc3.chiffre4.Text = "/"
                    calc3.resultat2.Text = "/"
                    calc3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc3.chiffre5.Text = "/"
                    calc3.chiffre6.Text = "/"
                    calc3.resultat3.Text = "/"
                    calc3.resultat3.Enabled = False
                End If
                If (trd3 = 0) And (trh3 = 0) Then
                    calc3.total.Text = "/"
                    calc3.total.Enabled = False
                End If
                ' Multiplier labels follow the same rule as in the other two windows.
                If chiffremultiple = 1 Then
                    calc3.m1.Text = nombrechiffre & " x"
                    calc3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc3.m3.Text = nombrechiffre & " x"
                        calc3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc3.m5.Text = nombrechiffre & " x"
                        calc3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The counter rises once per successful placement; every rejection path has already left
        ' the handler, so this runs only for a full success or for no match at all.
        If (trg1 = 1) Or (trg2 = 1) Or (trg3 = 1) Then
            compteurtriangle = compteurtriangle + 1
            ' The integer count is converted to text implicitly when assigned to the label.
            compteur.Text = compteurtriangle
        End If
        ' No branch found a spot: the piece goes back to triangle32_2's position, and Enabled
        ' stays True because nothing disabled it.
        If (trg1 = 0) And (trg2 = 0) And (trg3 = 0) Then
            triangle32_5.Top = triangle32_2.Top
            triangle32_5.Left = triangle32_2.Left
        End If

    End Sub
End Class
