' Handles releasing the mouse over the piece triangle28_4 on Panel1: a right click swaps it for
' triangle28_5, and any other button tries to lay it against pieces already placed. Three drop
' positions are tried in order, each only if the earlier ones failed: right of, left of, or below
' a disabled odd-numbered triangle within 10 pixels. A snap moves the piece to exact coordinates,
' so the later neighbour checks can compare positions with plain equality. Each touching side is
' checked by colour through couleur_triangle and turned into a number through chiffrage, both fed
' by class-level strings. A drop that passes every check opens one calculseul window of sums built
' from the side values, then raises the placement counter; any failure sends the piece back to
' triangle28_1's position.
Partial Public Class seul
    Inherits Form

    Private Sub triangle28_4_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle28_4.MouseUpEvent
        Dim resultat As calculseul
        Dim resultat2 As calculseul
        Dim resultat3 As calculseul

        ' The right button hides this piece and shows triangle28_5 in front. The placement logic
        ' below does not run afterwards.
        If e.button = 2 Then
            triangle28_4.Visible = False
            triangle28_5.Visible = True
            triangle28_5.BringToFront()
            Exit Sub
        End If

        If e.button = 1 Then
            ' Only the left button clears _mouseDown; a middle or other button release reaches the
            ' placement logic below with the flag left as it was.
            _mouseDown = False
        End If

        ' These flags and side values are not declared in this method, so each release resets
        ' them; otherwise a flag from an earlier drop would make a later failed drop look like a
        ' snap and open a calculation window.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's own numbers on its g, d and h sides. Each one is paired with the
        ' value read from the touching side of a neighbour: g with a d side, d with a g side, h
        ' with a b side.
        chiffre1g = 1
        chiffre1d = 7
        chiffre1h = 8

        ' First pass: the piece is tried to the right of a placed piece. Each of the 183
        ' odd-suffixed names (1 to 61, suffixes 1, 3 and 5) is matched by scanning every control
        ' in Panel1, so the cost grows with the panel's control count.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed. The piece must also be higher
                        ' than one triangle height above socle1. For example, with socle1.Top 500
                        ' and a height of 50, the piece's Top must be below 450, so a drop in the
                        ' tray area never snaps.
                        If ctrl.Enabled = False And triangle28_4.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from character 9 drops the eight-letter "triangle" prefix, so
                            ' "triangle12_3" yields "coul12_3d", the key of that piece's right
                            ' side. couleur is read after couleur_triangle runs on this key.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' This is a 10-pixel tolerance box around the slot just right of ctrl.
                            ' With ctrl at Top 195 and Left 100 and the piece at Top 200 and Left
                            ' 132, the differences are 5 and 2, so it snaps to Top 195 and Left
                            ' 130.
                            If triangle28_4.Top - ctrl.Top <= 10 And triangle28_4.Top - ctrl.Top >= -10 And triangle28_4.Left - (ctrl.Left + 30) <= 10 And triangle28_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' A right side accepts colour codes 3 and 4. Code 4 is accepted on
                                ' every side in every pass, while 1 goes only with b sides and 2
                                ' only with g sides.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre is set to the same side key before chiffrage, and
                                    ' chiffred is read straight after it into chiffre2d, the left
                                    ' operand of the first row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle28_4.Top = ctrl.Top
                                    triangle28_4.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, the same state the
                                    ' loops use to recognise other placed pieces. It is also why
                                    ' the overlap check later has to skip the piece's own name.
                                    triangle28_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch sends the piece to triangle28_1's position
                                    ' and ends the handler. The piece has not been disabled at
                                    ' this point, so nothing needs re-enabling, and the counter is
                                    ' not raised.
                                    triangle28_4.Top = triangle28_1.Top
                                    triangle28_4.Left = triangle28_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' The neighbour checks run only after a snap because they compare exact coordinates, and
        ' only a snap sets the piece's Top and Left precisely.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' This looks for a placed piece exactly 30 pixels to the right
                                ' whose g side touches this piece's d side, so it builds a g key
                                ' rather than the d key used in the snap.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' This uses plain equality, not the 10-pixel tolerance, because
                                ' after the snap a correctly laid neighbour sits exactly at Left +
                                ' 30 on the same Top.
                                If triangle28_4.Left + 30 = ctrl2.Left And triangle28_4.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A neighbour with the wrong colour undoes the whole drop.
                                        ' The piece goes back home and is re-enabled, because the
                                        ' snap above had already disabled it.
                                        triangle28_4.Top = triangle28_1.Top
                                        triangle28_4.Left = triangle28_1.Left
                                        triangle28_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The vertical step between rows is 53 pixels. A piece at Top 248 looks for a placed piece
        ' at Top 195 with the same Left, and reads that piece's b side against this piece's h
        ' side.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle28_4.Top - 53 = ctrl3.Top And triangle28_4.Left = ctrl3.Left Then
                                    ' A b side accepts colour codes 1 and 4. The number read goes
                                    ' into chiffre4b for the third row of the calculation window.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle28_4.Top = triangle28_1.Top
                                        triangle28_4.Left = triangle28_1.Left
                                        triangle28_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check: a disabled even-numbered piece at exactly this position means the slot is
        ' already taken. The drop is then cancelled before any window opens or the counter
        ' changes, even though trg1 may already be 1.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle28_4 is itself even-numbered
                            ' and has just been disabled at this position, so without it the piece
                            ' would always find itself and always be rejected.
                            If triangle28_4.Top = ctrl4.Top And triangle28_4.Left = ctrl4.Left And ctrl4.Name <> "triangle28_4" Then
                                triangle28_4.Enabled = True
                                triangle28_4.Top = triangle28_1.Top
                                triangle28_4.Left = triangle28_1.Left
                                triangle28_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' A new calculseul window is created for each successful drop and kept only in this local
        ' variable. Since the three passes exclude each other, at most one window opens per
        ' release.
        If trg1 = 1 Then
            resultat = New calculseul
            resultat.Show()
            Timer2.Enabled = True
            ' Timer2 is started and valide is set to "1" only when a window is actually opened,
            ' never for a failed or cancelled drop.
            valide.Text = "1"
            ' operation picks the sign for all rows: 1 gives "+", 2 gives "-", 3 gives "x" and 4
            ' gives ":". Any other value leaves the operands and signs of the window unset.
            If operation = 1 Then
                resultat.chiffre1.Text = chiffre2d
                resultat.chiffre2.Text = chiffre1g
                resultat.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the value that compares greater goes first, so the difference
                ' shown is never negative. With chiffre2d 3 against chiffre1g 1 the row reads 3 -
                ' 1; on a tie the Else branch puts chiffre1g first, which shows the same numbers.
                If chiffre2d > chiffre1g Then
                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g
                Else
                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d
                End If
                resultat.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds, and Int(2 * Rnd + 1) gives 1 or 2, because 2 * Rnd lies in
                ' [0, 2). So the order of the two factors is flipped at random with about even
                ' odds.
                Randomize()
                mul = Int((2 * Rnd) + 1)
                If mul = 1 Then
                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g
                Else
                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d
                End If
                resultat.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division puts the greater value first like subtraction does, so the dividend is
                ' never the smaller operand. Whether it divides evenly is not checked here.
                If chiffre2d > chiffre1g Then
                    resultat.chiffre1.Text = chiffre2d
                    resultat.chiffre2.Text = chiffre1g
                Else
                    resultat.chiffre1.Text = chiffre1g
                    resultat.chiffre2.Text = chiffre2d
                End If
                resultat.signe1.Text = ":"
            End If

            ' The second row pairs the right neighbour's g value with this piece's d value. It is
            ' filled only when that neighbour was found, and otherwise blanked further down.
            If trd1 = 1 Then
                If operation = 1 Then
                    resultat.chiffre3.Text = chiffre3g
                    resultat.chiffre4.Text = chiffre1d
                    resultat.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        resultat.chiffre3.Text = chiffre3g
                        resultat.chiffre4.Text = chiffre1d
                    Else
                        resultat.chiffre3.Text = chiffre1d
                        resultat.chiffre4.Text = chiffre3g
                    End If
                    resultat.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd) + 1)
                    If mul = 1 Then
                        resultat.chiffre3.Text = chiffre3g
                        resultat.chiffre4.Text = chiffre1d
                    Else
                        resultat.chiffre3.Text = chiffre1d
                        resultat.chiffre4.Text = chiffre3g
                    End If
                    resultat.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        resultat.chiffre3.Text = chiffre3g
                        resultat.chiffre4.Text = chiffre1d
                    Else
                        resultat.chiffre3.Text = chiffre1d
                        resultat.chiffre4.Text = chiffre3g
                    End If
                    resultat.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the upper neighbour's b value, chiffre4b, with this piece's h
            ' value, chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    resultat.chiffre5.Text = chiffre4b
                    resultat.chiffre6.Text = chiffre1h
                    resultat.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        resultat.chiffre5.Text = chiffre4b
                        resultat.chiffre6.Text = chiffre1h
                    Else
                        resultat.chiffre5.Text = chiffre1h
                        resultat.chiffre6.Text = chiffre4b
                    End If
                    resultat.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd) + 1)
                    If mul = 1 Then
                        resultat.chiffre5.Text = chiffre4b
                        resultat.chiffre6.Text = chiffre1h
                    Else
                        resultat.chiffre5.Text = chiffre1h
                        resultat.chiffre6.Text = chiffre4b
                    End If
                    resultat.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        resultat.chiffre5.Text = chiffre4b
                        resultat.chiffre6.Text = chiffre1h
                    Else
                        resultat.chiffre5.Text = chiffre1h
                        resultat.chiffre6.Text = chiffre4b
                    End If
                    resultat.signe3.Text = ":"
                End If
            End If

            ' A missing right neighbour shows "/" in the second row and disables its answer box
            ' resultat2, so only the rows that exist can be answered.
            If trd1 = 0 Then
                resultat.chiffre3.Text = "/"
                resultat.chiffre4.Text = "/"
                resultat.resultat2.Text = "/"
                resultat.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                resultat.chiffre5.Text = "/"
                resultat.chiffre6.Text = "/"
                resultat.resultat3.Text = "/"
                resultat.resultat3.Enabled = False
            End If
            ' With no second or third row there is no sum to add up, so the total box is blanked
            ' and disabled too. A single row keeps only its own answer box.
            If trd1 = 0 And trh1 = 0 Then
                resultat.total.Text = "/"
                resultat.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand shown gets nombrechiffre followed by " x" as
            ' a prefix, but only on the rows that were filled; m1 and m2 always belong to the
            ' first row.
            If chiffremultiple = 1 Then

                resultat.m1.Text = nombrechiffre & " x"
                resultat.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    resultat.m3.Text = nombrechiffre & " x"
                    resultat.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    resultat.m5.Text = nombrechiffre & " x"
                    resultat.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second pass, run only if the right-of placement failed: the piece is tried to the left
        ' of a placed piece, 30 pixels before it.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle28_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The tolerance box is centred on ctrl.Left - 30. With ctrl at
                                ' Left 100 and the piece at Left 75, the difference 75 - 70 = 5
                                ' lies within 10, so the piece snaps to Left 70.
                                If triangle28_4.Top - ctrl.Top <= 10 And triangle28_4.Top - ctrl.Top >= -10 And triangle28_4.Left - (ctrl.Left - 30) <= 10 And triangle28_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Here ctrl's g side touches this piece's d side, so codes 2
                                    ' and 4 are accepted. The value goes into chiffre2g, which is
                                    ' later paired with chiffre1d.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle28_4.Top = ctrl.Top
                                        triangle28_4.Left = ctrl.Left - 30
                                        triangle28_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this pass and is never reset
                                        ' by this handler, so it keeps that value after later
                                        ' drops.
                                        gauche = 1
                                    Else
                                        triangle28_4.Top = triangle28_1.Top
                                        triangle28_4.Left = triangle28_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    ' In this pass the side neighbour lies to the left, so its d
                                    ' key is read and its value is later paired with this piece's
                                    ' g value.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' The neighbour must sit exactly at Left - 30 on the same Top.
                                    ' That is the mirror of the first pass, where the neighbour
                                    ' was at Left + 30.
                                    If triangle28_4.Left - 30 = ctrl2.Left And triangle28_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle28_4.Top = triangle28_1.Top
                                            triangle28_4.Left = triangle28_1.Left
                                            triangle28_4.Enabled = True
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
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' The upper neighbour check is the same as in the first pass:
                                    ' 53 pixels higher on the same Left, b side, codes 1 or 4. It
                                    ' writes the same field, chiffre4b.
                                    If triangle28_4.Top - 53 = ctrl3.Top And triangle28_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle28_4.Top = triangle28_1.Top
                                            triangle28_4.Left = triangle28_1.Left
                                            triangle28_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap test is repeated here because this pass snaps to a different slot. Any
            ' placed even-numbered piece already at that exact spot cancels the drop and
            ' re-enables the piece.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle28_4.Top = ctrl4.Top And triangle28_4.Left = ctrl4.Left And ctrl4.Name <> "triangle28_4" Then
                                    triangle28_4.Enabled = True
                                    triangle28_4.Top = triangle28_1.Top
                                    triangle28_4.Left = triangle28_1.Left
                                    triangle28_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The window rows mirror the first pass with the sides swapped: the first row is the
            ' placed piece's g value against this piece's d value, and the second row is the left
            ' neighbour's d value against this piece's g value.
            If trg2 = 1 Then
                resultat2 = New calculseul
                resultat2.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    ' Operand order follows the same rules as the first window: as found for
                    ' addition, greater first for subtraction and division, and a random order for
                    ' multiplication.
                    resultat2.chiffre1.Text = chiffre2g
                    resultat2.chiffre2.Text = chiffre1d
                    resultat2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        resultat2.chiffre1.Text = chiffre2g
                        resultat2.chiffre2.Text = chiffre1d
                    Else
                        resultat2.chiffre1.Text = chiffre1d
                        resultat2.chiffre2.Text = chiffre2g
                    End If
                    resultat2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd) + 1)
                    If mul = 1 Then
                        resultat2.chiffre1.Text = chiffre2g
                        resultat2.chiffre2.Text = chiffre1d
                    Else
                        resultat2.chiffre1.Text = chiffre1d
                        resultat2.chiffre2.Text = chiffre2g
                    End If
                    resultat2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        resultat2.chiffre1.Text = chiffre2g
                        resultat2.chiffre2.Text = chiffre1d
                    Else
                        resultat2.chiffre1.Text = chiffre1d
                        resultat2.chiffre2.Text = chiffre2g
                    End If
                    resultat2.signe1.Text = ":"
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        resultat2.chiffre3.Text = chiffre3d
                        resultat2.chiffre4.Text = chiffre1g
                        resultat2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultat2.chiffre3.Text = chiffre3d
                            resultat2.chiffre4.Text = chiffre1g
                        Else
                            resultat2.chiffre3.Text = chiffre1g
                            resultat2.chiffre4.Text = chiffre3d
                        End If
                        resultat2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd) + 1)
                        If mul = 1 Then
                            resultat2.chiffre3.Text = chiffre3d
                            resultat2.chiffre4.Text = chiffre1g
                        Else
                            resultat2.chiffre3.Text = chiffre1g
                            resultat2.chiffre4.Text = chiffre3d
                        End If
                        resultat2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultat2.chiffre3.Text = chiffre3d
                            resultat2.chiffre4.Text = chiffre1g
                        Else
                            resultat2.chiffre3.Text = chiffre1g
                            resultat2.chiffre4.Text = chiffre3d
                        End If
                        resultat2.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        resultat2.chiffre5.Text = chiffre4b
                        resultat2.chiffre6.Text = chiffre1h
                        resultat2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            resultat2.chiffre5.Text = chiffre4b
                            resultat2.chiffre6.Text = chiffre1h
                        Else
                            resultat2.chiffre5.Text = chiffre1h
                            resultat2.chiffre6.Text = chiffre4b
                        End If
                        resultat2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd) + 1)
                        If mul = 1 Then
                            resultat2.chiffre5.Text = chiffre4b
                            resultat2.chiffre6.Text = chiffre1h
                        Else
                            resultat2.chiffre5.Text = chiffre1h
                            resultat2.chiffre6.Text = chiffre4b
                        End If
                        resultat2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            resultat2.chiffre5.Text = chiffre4b
                            resultat2.chiffre6.Text = chiffre1h
                        Else
                            resultat2.chiffre5.Text = chiffre1h
                            resultat2.chiffre6.Text = chiffre4b
                        End If
                        resultat2.signe3.Text = ":"
                    End If
                End If
                ' Rows with no matching neighbour are blanked with "/" exactly as in the first
                ' window, using trd2 and trh2 in place of trd1 and trh1.
                If trd2 = 0 Then
                    resultat2.chiffre3.Text = "/"
                    resultat2.chiffre4.Text = "/"
                    resultat2.resultat2.Text = "/"
                    resultat2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    resultat2.chiffre5.Text = "/"
                    resultat2.chiffre6.Text = "/"
                    resultat2.resultat3.Text = "/"
                    resultat2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    resultat2.total.Text = "/"
                    resultat2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    resultat2.m1.Text = nombrechiffre & " x"
                    resultat2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        resultat2.m3.Text = nombrechiffre & " x"
                        resultat2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        resultat2.m5.Text = nombrechiffre & " x"
                        resultat2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third pass, run only when both side placements failed: the piece is tried directly below
        ' a placed piece.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle28_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target Top is ctrl.Top + 53 on the same Left. With ctrl at
                                ' Top 195 and the piece at Top 252, 252 - 195 - 53 = 4 lies within
                                ' 10, so the piece snaps to Top 248.
                                If triangle28_4.Top - ctrl.Top - 53 <= 10 And triangle28_4.Top - ctrl.Top - 53 >= -10 And triangle28_4.Left - ctrl.Left <= 10 And triangle28_4.Left - ctrl.Left >= -10 Then
                                    ' The placed piece's b side touches this piece's h side here,
                                    ' so chiffre2b is paired with chiffre1h in the first row of
                                    ' the window.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle28_4.Top = ctrl.Top + 53
                                        triangle28_4.Left = ctrl.Left
                                        triangle28_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle28_4.Top = triangle28_1.Top
                                        triangle28_4.Left = triangle28_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' After snapping below, a neighbour exactly 30 pixels to the
                                    ' left is checked through its d side. Its value shares the
                                    ' field chiffre3d with the second pass.
                                    If triangle28_4.Left - 30 = ctrl2.Left And triangle28_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle28_4.Top = triangle28_1.Top
                                            triangle28_4.Left = triangle28_1.Left
                                            triangle28_4.Enabled = True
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
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The right neighbour is also checked in this pass, at Left +
                                    ' 30 through its g side. Its value goes into chiffre4g and is
                                    ' recorded in trh3, so the third row of this window holds a
                                    ' side neighbour rather than an upper one.
                                    If triangle28_4.Left + 30 = ctrl3.Left And triangle28_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            ' A mismatch here undoes the snap below as well: the
                                            ' piece returns to triangle28_1's position and is
                                            ' re-enabled.
                                            triangle28_4.Top = triangle28_1.Top
                                            triangle28_4.Left = triangle28_1.Left
                                            triangle28_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap test for the slot below. It must come after the neighbour
            ' checks and before the window opens, so that a taken slot cancels everything.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle28_4.Top = ctrl4.Top And triangle28_4.Left = ctrl4.Left And ctrl4.Name <> "triangle28_4" Then
                                    triangle28_4.Enabled = True
                                    triangle28_4.Top = triangle28_1.Top
                                    triangle28_4.Left = triangle28_1.Left
                                    triangle28_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row contents for a drop below: first the placed piece's b value with this piece's h
            ' value, then the left neighbour's d value with this piece's g value, then the right
            ' neighbour's g value with this piece's d value.
            If trg3 = 1 Then
                resultat3 = New calculseul
                resultat3.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    resultat3.chiffre1.Text = chiffre2b
                    resultat3.chiffre2.Text = chiffre1h
                    resultat3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        resultat3.chiffre1.Text = chiffre2b
                        resultat3.chiffre2.Text = chiffre1h
                    Else
                        resultat3.chiffre1.Text = chiffre1h
                        resultat3.chiffre2.Text = chiffre2b
                    End If
                    resultat3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd) + 1)
                    If mul = 1 Then
                        resultat3.chiffre1.Text = chiffre2b
                        resultat3.chiffre2.Text = chiffre1h
                    Else
                        resultat3.chiffre1.Text = chiffre1h
                        resultat3.chiffre2.Text = chiffre2b
                    End If
                    resultat3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        resultat3.chiffre1.Text = chiffre2b
                        resultat3.chiffre2.Text = chiffre1h
                    Else
                        resultat3.chiffre1.Text = chiffre1h
                        resultat3.chiffre2.Text = chiffre2b
                    End If
                    resultat3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        resultat3.chiffre3.Text = chiffre3d
                        resultat3.chiffre4.Text = chiffre1g
                        resultat3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            resultat3.chiffre3.Text = chiffre3d
                            resultat3.chiffre4.Text = chiffre1g
                        Else
                            resultat3.chiffre3.Text = chiffre1g
                            resultat3.chiffre4.Text = chiffre3d
                        End If
                        resultat3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd) + 1)
                        If mul = 1 Then
                            resultat3.chiffre3.Text = chiffre3d
                            resultat3.chiffre4.Text = chiffre1g
                        Else
                            resultat3.chiffre3.Text = chiffre1g
                            resultat3.chiffre4.Text = chiffre3d
                        End If
                        resultat3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            resultat3.chiffre3.Text = chiffre3d
                            resultat3.chiffre4.Text = chiffre1g
                        Else
                            resultat3.chiffre3.Text = chiffre1g
                            resultat3.chiffre4.Text = chiffre3d
                        End If
                        resultat3.signe2.Text = ":"
                    End If
                End If
                ' The third row here pairs chiffre4g with chiffre1d, the right-side pair, unlike
                ' the other two passes, whose third row is the upper pair.
                If trh3 = 1 Then
                    If operation = 1 Then
                        resultat3.chiffre5.Text = chiffre4g
                        resultat3.chiffre6.Text = chiffre1d
                        resultat3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            resultat3.chiffre5.Text = chiffre4g
                            resultat3.chiffre6.Text = chiffre1d
                        Else
                            resultat3.chiffre5.Text = chiffre1d
                            resultat3.chiffre6.Text = chiffre4g
                        End If
                        resultat3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd) + 1)
                        If mul = 1 Then
                            resultat3.chiffre5.Text = chiffre4g
                            resultat3.chiffre6.Text = chiffre1d
                        Else
                            resultat3.chiffre5.Text = chiffre1d
                            resultat3.chiffre6.Text = chiffre4g
                        End If
                        resultat3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            resultat3.chiffre5.Text = chiffre4g
                            resultat3.chiffre6.Text = chiffre1d
                        Else
                            resultat3.chiffre5.Text = chiffre1d
                            resultat3.chiffre6.Text = chiffre4g
                        End If
                        resultat3.signe3.Text = ":"
                    End If
                End If
                ' Blanking of missing rows works the same way, keyed on trd3 and trh3.
                If trd3 = 0 Then
                    resultat3.chiffre3.Text = "/"
                    resultat3.chiffre4.Text = "/"
                    resultat3.resultat2.Text = "/"
                    resultat3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    resultat3.chiffre5.Text = "/"
                    resultat3.chiffre6.Text = "/"
                    resultat3.resultat3.Text = "/"
                    resultat3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    resultat3.total.Text = "/"
                    resultat3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    resultat3.m1.Text = nombrechiffre & " x"
                    resultat3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        resultat3.m3.Text = nombrechiffre & " x"
                        resultat3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        resultat3.m5.Text = nombrechiffre & " x"
                        resultat3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' When no pass snapped, for example because the drop was too far from every placed piece
        ' or too low, the piece goes back to triangle28_1's position. It was never disabled, so it
        ' can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle28_4.Top = triangle28_1.Top
            triangle28_4.Left = triangle28_1.Left
        End If
        ' The counter rises only for drops that reached this point. Every failed colour check and
        ' every overlap has already left the handler, so one successful release adds exactly one.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
