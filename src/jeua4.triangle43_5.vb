' Handles the mouse release over the draggable piece triangle43_5 on Panel1. It tries to snap the
' piece against a piece already placed, checks the colour codes of the sides that touch, and on
' success opens a calculseul form holding one arithmetic exercise for each touching side. Three
' attach attempts run in a fixed order: the piece to the right of a placed piece, then to its
' left, then above it. Each later attempt runs only when the earlier ones attached nothing. Placed
' pieces are recognised by Enabled = False, and shared form fields such as trg*, trd*, trh*,
' chiffre*, couleur and operation carry state between the loops, couleur_triangle and chiffrage. A
' rejected match sends the piece back to triangle43_2's position and leaves the handler early.
Partial Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once per mouse-up on triangle43_5. For each attach direction it runs an attach search,
    ''' then the neighbour searches, then an overlap guard, then fills a form. The counter at the
    ''' end moves only when trg1, trg2 or trg3 ends at 1.
    ''' </summary>
    Private Sub triangle43_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle43_5.MouseUpEvent
        ' Button 2 is the right button. This piece is hidden and triangle43_6 is shown in front, and
        ' the rest of the handler does not run for triangle43_5.
        If e.button = 2 Then
            triangle43_5.Visible = False
            triangle43_6.Visible = True
            triangle43_6.BringToFront()
            Exit Sub
        End If
        ' Button 1 clears the drag flag. Every button other than 2, button 1 included, then goes
        ' on to the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags are form fields, so they are zeroed before each release is judged. trg
        ' marks that an attach was found, trd a neighbour beside the piece and trh a neighbour
        ' below it. The suffix 1, 2 or 3 names the attach attempt that set them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are fixed values for triangle43_5's left, right and bottom sides. Each exercise
        ' below pairs one of them with the value read from the touching side of a neighbour. For
        ' example, the right side of a piece lying to the left is paired with chiffre1g = 4.
        chiffre1g = 4
        chiffre1d = 3
        chiffre1b = 3
        ' First attempt: put the piece to the right of a placed piece. Only names ending in _2, _4
        ' or _6 are tried, for groups 1 to 61. Each name is found by walking all of
        ' Panel1.Controls, so a name with no control matches nothing.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False marks a piece already fixed on the board. The Top test
                        ' keeps only pieces lying at least one piece height (triangle1_1.Height)
                        ' above socle1's top.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest, so triangle12_4 gives coul12_4d, and the d suffix selects
                            ' that piece's right side. couleur is read right after the call, so
                            ' couleur_triangle is expected to set it from couleur1.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window: the piece's top may differ from the target's top by up
                            ' to 10 pixels either way, and its left from the target's left plus 30
                            ' by the same amount. With ctrl.Left = 100 the aim is 130, so a
                            ' release at Left 137 (difference 7) matches and one at 141 does not.
                            If triangle43_5.Top - ctrl.Top <= 10 And triangle43_5.Top - ctrl.Top >= -10 And triangle43_5.Left - (ctrl.Left + 30) <= 10 And triangle43_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' A right side is accepted only with colour code 2 or 4. Any other
                                ' code rejects the drop.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage gets the same side key, and its result is read
                                    ' from chiffred and kept as chiffre2d for the first exercise
                                    ' row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The exact coordinates matter because the neighbour and
                                    ' overlap searches that follow compare positions with =, not
                                    ' with the 10-pixel window. Disabling the piece marks it as
                                    ' placed for later drops.
                                    triangle43_5.Top = ctrl.Top
                                    triangle43_5.Left = ctrl.Left + 30
                                    triangle43_5.Enabled = False
                                    ' trg1 = 1 lets the two neighbour searches below run and makes
                                    ' the second and third attempts skip.
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the piece goes back to triangle43_2's
                                    ' position and the handler stops. No form opens and the
                                    ' counter does not change.
                                    triangle43_5.Top = triangle43_2.Top
                                    triangle43_5.Left = triangle43_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Second neighbour: a placed piece exactly 30 pixels to the right at the same height. Its
        ' left (g) side must have code 1 or 4, and its value goes to chiffre3g for the second row.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The g suffix makes couleur_triangle and chiffrage look at this
                                ' neighbour's left side.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle43_5.Left + 30 = ctrl2.Left And triangle43_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Failing the second side undoes the attach. The piece
                                        ' returns to triangle43_2's position and is enabled again
                                        ' so it can be dragged once more.
                                        triangle43_5.Top = triangle43_2.Top
                                        triangle43_5.Left = triangle43_2.Left
                                        triangle43_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third neighbour: a placed piece exactly 53 pixels lower in the same column. Any code
        ' from 1 to 4 on its h side is accepted, and its value becomes chiffre4h for the third
        ' row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' The match must be exact. The snap above gives aligned
                                ' coordinates, so a lower piece exactly 53 pixels down in the same
                                ' column is found and a slightly offset one is not.
                                If triangle43_5.Top + 53 = ctrl3.Top And triangle43_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle43_5.Top = triangle43_2.Top
                                        triangle43_5.Left = triangle43_2.Left
                                        triangle43_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard, run whether or not the first attempt attached. If a placed piece named
        ' _1, _3 or _5 sits at exactly the same top and left, the piece is sent back and enabled
        ' again. Names ending in _2, _4 or _6 are not checked here.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle43_5 has the suffix _5 itself. Once attached it is disabled
                            ' and sits at its own position, so without the name check it would
                            ' collide with itself and be sent back.
                            If triangle43_5.Top = ctrl4.Top And triangle43_5.Left = ctrl4.Left And ctrl4.Name <> "triangle43_5" Then
                                triangle43_5.Enabled = True
                                triangle43_5.Top = triangle43_2.Top
                                triangle43_5.Left = triangle43_2.Left
                                triangle43_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul window is created and shown for each accepted drop. It is held only in
        ' a local variable, so every drop opens a fresh one.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()
            ' operation picks the exercise type: 1 is addition, 2 subtraction, 3 multiplication
            ' and 4 division written with ':'. For any other value, none of the first-row boxes is
            ' written here.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' Subtraction and division put the larger value first. With chiffre2d = 6 the
                    ' row reads 6 - 4, and with chiffre2d = 3 it reads 4 - 3. Equal values put
                    ' chiffre1g first.
                    If chiffre2d > chiffre1g Then
                        calculseul1.chiffre1.Text = chiffre2d
                        calculseul1.chiffre2.Text = chiffre1g
                    Else
                        calculseul1.chiffre1.Text = chiffre1g
                        calculseul1.chiffre2.Text = chiffre2d
                    End If
                    calculseul1.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Randomize reseeds from the system timer and Rnd returns a value in [0,
                        ' 1). So Int(2 * Rnd() + 1) is 1 or 2 with equal chance, and it decides
                        ' which factor is written first.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul1.chiffre1.Text = chiffre2d
                            calculseul1.chiffre2.Text = chiffre1g
                        Else
                            calculseul1.chiffre1.Text = chiffre1g
                            calculseul1.chiffre2.Text = chiffre2d
                        End If
                        calculseul1.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            If chiffre2d > chiffre1g Then
                                calculseul1.chiffre1.Text = chiffre2d
                                calculseul1.chiffre2.Text = chiffre1g
                            Else
                                calculseul1.chiffre1.Text = chiffre1g
                                calculseul1.chiffre2.Text = chiffre2d
                            End If
                            calculseul1.signe1.Text = ":"
                        End If
                    End If
                End If
            End If
            ' The second row pairs the right neighbour's value chiffre3g with the piece's own
            ' chiffre1d = 3, using the same ordering rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            calculseul1.chiffre3.Text = chiffre3g
                            calculseul1.chiffre4.Text = chiffre1d
                        Else
                            calculseul1.chiffre3.Text = chiffre1d
                            calculseul1.chiffre4.Text = chiffre3g
                        End If
                        calculseul1.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul1.chiffre3.Text = chiffre3g
                                calculseul1.chiffre4.Text = chiffre1d
                            Else
                                calculseul1.chiffre3.Text = chiffre1d
                                calculseul1.chiffre4.Text = chiffre3g
                            End If
                            calculseul1.signe2.Text = "x"
                        Else
                            If operation = 4 Then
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
                    End If
                End If
            End If
            ' The third row pairs the lower neighbour's value chiffre4h with chiffre1b = 3, with
            ' the same ordering and random choice.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4h
                    calculseul1.chiffre6.Text = chiffre1b
                    calculseul1.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calculseul1.chiffre5.Text = chiffre4h
                            calculseul1.chiffre6.Text = chiffre1b
                        Else
                            calculseul1.chiffre5.Text = chiffre1b
                            calculseul1.chiffre6.Text = chiffre4h
                        End If
                        calculseul1.signe3.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul1.chiffre5.Text = chiffre4h
                                calculseul1.chiffre6.Text = chiffre1b
                            Else
                                calculseul1.chiffre5.Text = chiffre1b
                                calculseul1.chiffre6.Text = chiffre4h
                            End If
                            calculseul1.signe3.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre4h > chiffre1b Then
                                    calculseul1.chiffre5.Text = chiffre4h
                                    calculseul1.chiffre6.Text = chiffre1b
                                Else
                                    calculseul1.chiffre5.Text = chiffre1b
                                    calculseul1.chiffre6.Text = chiffre4h
                                End If
                                calculseul1.signe3.Text = ":"
                            End If
                        End If
                    End If
                End If
            End If
            ' Rows with no neighbour are filled with '/' and their answer box is disabled, so only
            ' rows that stand for a real contact can be answered.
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
            ' With neither extra row, the total box is also shown as '/' and disabled. One extra
            ' row is enough to leave it enabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled operand gets a label showing nombrechiffre
            ' followed by ' x'. Rows 2 and 3 get theirs only when their neighbour exists.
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
        ' Second attempt, tried only when the first attached nothing: the piece goes to the left
        ' of a placed piece, so its target Left is ctrl.Left - 30. The placed piece's left (g)
        ' side must have code 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' With ctrl.Left = 100 the target left is 70. A release with Left
                                ' from 60 to 80 and Top within 10 pixels of ctrl.Top snaps there.
                                If triangle43_5.Top - ctrl.Top <= 10 And triangle43_5.Top - ctrl.Top >= -10 And triangle43_5.Left - (ctrl.Left - 30) <= 10 And triangle43_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle43_5.Top = ctrl.Top
                                        triangle43_5.Left = ctrl.Left - 30
                                        triangle43_5.Enabled = False
                                        ' trg2 lets the neighbour searches and the form for this
                                        ' attempt run. gauche is a shared field and is not read in
                                        ' this handler.
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle43_5.Top = triangle43_2.Top
                                        triangle43_5.Left = triangle43_2.Left
                                        ' The rejection here does not touch Enabled and leaves the
                                        ' handler before the overlap guard and the counter.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This mirrors the first attempt's neighbour search. A piece 30 pixels further left
            ' must show code 2 or 4 on its right (d) side, and its value becomes chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle43_5.Left - 30 = ctrl2.Left And triangle43_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle43_5.Top = triangle43_2.Top
                                            triangle43_5.Left = triangle43_2.Left
                                            triangle43_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The lower neighbour is searched as in the first attempt and again fills chiffre4h
            ' for row three.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle43_5.Top + 53 = ctrl3.Top And triangle43_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle43_5.Top = triangle43_2.Top
                                            triangle43_5.Left = triangle43_2.Left
                                            triangle43_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap guard runs again, because this attempt may have moved the piece to
            ' a new position.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle43_5.Top = ctrl4.Top And triangle43_5.Left = ctrl4.Left And ctrl4.Name <> "triangle43_5" Then
                                    triangle43_5.Enabled = True
                                    triangle43_5.Top = triangle43_2.Top
                                    triangle43_5.Left = triangle43_2.Left
                                    triangle43_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one pairs chiffre2g with the piece's right value chiffre1d = 3, and row two
            ' pairs chiffre3d with chiffre1g = 4. Row three uses chiffre4h and chiffre1b. Ordering
            ' and the random factor order follow the rules above.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2g > chiffre1d Then
                            calculseul2.chiffre1.Text = chiffre2g
                            calculseul2.chiffre2.Text = chiffre1d
                        Else
                            calculseul2.chiffre1.Text = chiffre1d
                            calculseul2.chiffre2.Text = chiffre2g
                        End If
                        calculseul2.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul2.chiffre1.Text = chiffre2g
                                calculseul2.chiffre2.Text = chiffre1d
                            Else
                                calculseul2.chiffre1.Text = chiffre1d
                                calculseul2.chiffre2.Text = chiffre2g
                            End If
                            calculseul2.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calculseul2.chiffre1.Text = chiffre2g
                                    calculseul2.chiffre2.Text = chiffre1d
                                Else
                                    calculseul2.chiffre1.Text = chiffre1d
                                    calculseul2.chiffre2.Text = chiffre2g
                                End If
                                calculseul2.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculseul2.chiffre3.Text = chiffre3d
                                calculseul2.chiffre4.Text = chiffre1g
                            Else
                                calculseul2.chiffre3.Text = chiffre1g
                                calculseul2.chiffre4.Text = chiffre3d
                            End If
                            calculseul2.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul2.chiffre3.Text = chiffre3d
                                    calculseul2.chiffre4.Text = chiffre1g
                                Else
                                    calculseul2.chiffre3.Text = chiffre1g
                                    calculseul2.chiffre4.Text = chiffre3d
                                End If
                                calculseul2.signe2.Text = "x"
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                        calculseul2.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calculseul2.chiffre5.Text = chiffre4h
                                calculseul2.chiffre6.Text = chiffre1b
                            Else
                                calculseul2.chiffre5.Text = chiffre1b
                                calculseul2.chiffre6.Text = chiffre4h
                            End If
                            calculseul2.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul2.chiffre5.Text = chiffre4h
                                    calculseul2.chiffre6.Text = chiffre1b
                                Else
                                    calculseul2.chiffre5.Text = chiffre1b
                                    calculseul2.chiffre6.Text = chiffre4h
                                End If
                                calculseul2.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        calculseul2.chiffre5.Text = chiffre4h
                                        calculseul2.chiffre6.Text = chiffre1b
                                    Else
                                        calculseul2.chiffre5.Text = chiffre1b
                                        calculseul2.chiffre6.Text = chiffre4h
                                    End If
                                    calculseul2.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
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
                ' The operand labels follow the same rule as the first window, keyed on trd2 and
                ' trh2.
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
        ' Third attempt, tried only when both side attempts failed: the piece goes above a placed
        ' piece, 53 pixels higher in the same column. The window test adds 53 to the top
        ' difference, so with ctrl.Top = 300 a release at Top 237 to 257 snaps to 247.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle43_5.Top - ctrl.Top + 53 <= 10 And triangle43_5.Top - ctrl.Top + 53 >= -10 And triangle43_5.Left - ctrl.Left <= 10 And triangle43_5.Left - ctrl.Left >= -10 Then
                                    ' Any code from 1 to 4 on the lower piece's h side passes, and
                                    ' its value becomes chiffre2h for row one.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' The piece takes the lower piece's Left and sits exactly
                                        ' 53 pixels above it, the same vertical step the neighbour
                                        ' searches use.
                                        triangle43_5.Top = ctrl.Top - 53
                                        triangle43_5.Left = ctrl.Left
                                        triangle43_5.Enabled = False
                                        ' trg3 = 1 lets the side searches and the third window
                                        ' run.
                                        trg3 = 1
                                    Else
                                        triangle43_5.Top = triangle43_2.Top
                                        triangle43_5.Left = triangle43_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' For the raised piece, a neighbour 30 pixels to the left at the same height must show
            ' code 2 or 4 on its d side. Its value becomes chiffre3d and trd3 is set.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle43_5.Left - 30 = ctrl2.Left And triangle43_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle43_5.Top = triangle43_2.Top
                                            triangle43_5.Left = triangle43_2.Left
                                            triangle43_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A piece 30 pixels to the right at the same height is checked for code 1 or 4 on its
            ' g side. A match stores chiffreg in chiffre3g and sets trd3. A wrong code undoes the
            ' attach as above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle43_5.Left + 30 = ctrl3.Left And triangle43_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle43_5.Top = triangle43_2.Top
                                            triangle43_5.Left = triangle43_2.Left
                                            triangle43_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap guard is repeated for the position taken in the third attempt.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle43_5.Top = ctrl4.Top And triangle43_5.Left = ctrl4.Left And ctrl4.Name <> "triangle43_5" Then
                                    triangle43_5.Enabled = True
                                    triangle43_5.Top = triangle43_2.Top
                                    triangle43_5.Left = triangle43_2.Left
                                    triangle43_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one pairs chiffre2h with chiffre1b = 3, and row two, when trd3 is 1, pairs
            ' chiffre3d with chiffre1g = 4.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2h
                    calculseul3.chiffre2.Text = chiffre1b
                    calculseul3.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2h > chiffre1b Then
                            calculseul3.chiffre1.Text = chiffre2h
                            calculseul3.chiffre2.Text = chiffre1b
                        Else
                            calculseul3.chiffre1.Text = chiffre1b
                            calculseul3.chiffre2.Text = chiffre2h
                        End If
                        calculseul3.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul3.chiffre1.Text = chiffre2h
                                calculseul3.chiffre2.Text = chiffre1b
                            Else
                                calculseul3.chiffre1.Text = chiffre1b
                                calculseul3.chiffre2.Text = chiffre2h
                            End If
                            calculseul3.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2h > chiffre1b Then
                                    calculseul3.chiffre1.Text = chiffre2h
                                    calculseul3.chiffre2.Text = chiffre1b
                                Else
                                    calculseul3.chiffre1.Text = chiffre1b
                                    calculseul3.chiffre2.Text = chiffre2h
                                End If
                                calculseul3.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculseul3.chiffre3.Text = chiffre3d
                                calculseul3.chiffre4.Text = chiffre1g
                            Else
                                calculseul3.chiffre3.Text = chiffre1g
                                calculseul3.chiffre4.Text = chiffre3d
                            End If
                            calculseul3.signe2.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul3.chiffre3.Text = chiffre3d
                                    calculseul3.chiffre4.Text = chiffre1g
                                Else
                                    calculseul3.chiffre3.Text = chiffre1g
                                    calculseul3.chiffre4.Text = chiffre3d
                                End If
                                calculseul3.signe2.Text = "x"
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If
                ' Row three is filled only when trh3 is 1. trh3 was zeroed at the start of the
                ' handler.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4h
                        calculseul3.chiffre6.Text = chiffre1b
                        calculseul3.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4h > chiffre1b Then
                                calculseul3.chiffre5.Text = chiffre4h
                                calculseul3.chiffre6.Text = chiffre1b
                            Else
                                calculseul3.chiffre5.Text = chiffre1b
                                calculseul3.chiffre6.Text = chiffre4h
                            End If
                            calculseul3.signe3.Text = "-"
                        Else
                            If operation = 3 Then
                                Randomize()
                                mul = Int((2 * Rnd()) + 1)
                                If mul = 1 Then
                                    calculseul3.chiffre5.Text = chiffre4h
                                    calculseul3.chiffre6.Text = chiffre1b
                                Else
                                    calculseul3.chiffre5.Text = chiffre1b
                                    calculseul3.chiffre6.Text = chiffre4h
                                End If
                                calculseul3.signe3.Text = "x"
                            Else
                                If operation = 4 Then
                                    If chiffre4h > chiffre1b Then
                                        calculseul3.chiffre5.Text = chiffre4h
                                        calculseul3.chiffre6.Text = chiffre1b
                                    Else
                                        calculseul3.chiffre5.Text = chiffre1b
                                        calculseul3.chiffre6.Text = chiffre4h
                                    End If
                                    calculseul3.signe3.Text = ":"
                                End If
                            End If
                        End If
                    End If
                End If
                ' Unused rows are blanked with '/' and their answer boxes disabled, as in the
                ' other two windows.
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
                ' The operand labels are applied as in the earlier windows, keyed on trd3 and
                ' trh3.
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
        ' A successful attach in any of the three attempts adds one to compteurtriangle and shows
        ' it in compteur. Rejected drops left the handler earlier and never reach this count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' Nothing attached and nothing rejected means the piece was dropped away from every placed
        ' piece, so it returns to triangle43_2's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle43_5.Top = triangle43_2.Top
            triangle43_5.Left = triangle43_2.Left
        End If
    End Sub
End Class
