' Handles the mouse release on the triangle11_4 puzzle piece. A right click swaps it for
' triangle11_5. A left release tries to snap it beside a piece already laid in Panel1, checking
' three ways to attach in a fixed order. When it snaps, the code collects the numbers on the
' touching sides and opens a calculseul window with one sum row per contact. It works through
' form-level variables: couleur1 and chiffre are set before couleur_triangle and chiffrage are
' called, couleur and chiffred/chiffreg/chiffreb are read afterwards, and the tr flags carry the
' results from the search loops to the form-filling code.
Partial Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The code tries three attachments in turn, and each later one runs only if the earlier ones
    ''' found nothing: beside a piece on its left (trg1), beside a piece on its right (trg2), then
    ''' below a piece (trg3). Under each one it looks for up to two more contacts. Every rejection
    ''' puts triangle11_4 back on triangle11_1's position and leaves at once, so no calculseul
    ''' window opens and compteurtriangle stays unchanged.
    ''' </summary>
    Private Sub triangle11_4_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle11_4.MouseUpEvent

        ' Right button hides this piece and brings triangle11_5 to the front. The handler leaves
        ' here, so the placement checks below do not run for triangle11_4 after a right click.
        If e.button = 2 Then
            triangle11_4.Visible = False
            triangle11_5.Visible = True
            triangle11_5.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A button code other than 1 or 2 still goes
        ' through all the placement checks below, with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        '...invididuel calaulin
        trg1 = 0 : trd1 = 0 : trh1 = 0
        ' All nine tr flags, including the row above, are cleared on every release. A piece moved
        ' again after an earlier placement is then judged afresh, and the checks at the end see
        ' only this drop's result.
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0

        ' These are the three values of this piece. The touching side of a neighbour is paired
        ' with one of them on each sum row of the calculseul window. They are set again on every
        ' release, so any other change to them does not last past the next drop.
        chiffre1g = 8
        chiffre1d = 1
        chiffre1h = 5

        ' This scans 61 × 3 = 183 candidate names, with b taking only 1, 3 and 5. Each name is
        ' compared with every control in Panel1, and a name with no matching control simply never
        ' matches. triangle11_4 cannot test against itself here, because 4 is not among the b
        ' values.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                ' For example, a = 12 and b = 3 give "triangle12_3".
                triangle = "triangle" & a & "_" & b
                '...somme[g]
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a piece that has already been laid.
                        ' Snapping is allowed only while the piece is higher than socle1.Top minus
                        ' the height of triangle1_1: with socle1.Top = 500 and a height of 53, Top
                        ' must be below 447. A drop lower than that never snaps and, with no flag
                        ' set, is sent back at the end.
                        If ctrl.Enabled = False And triangle11_4.Top < socle1.Top - triangle1_1.Height Then '             si le triangle est hors ligne

                            ' "triangle" is eight characters long, so Mid from position 9 keeps
                            ' the numeric suffix. "triangle12_3" becomes "12_3", and couleur1
                            ' becomes "coul12_3d". The length of 12 only needs to reach the end of
                            ' the string.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be set before this call, because couleur is tested
                            ' only after it.
                            couleur_triangle()
                            ' The drop has a tolerance of 10 pixels on each axis around a spot 30
                            ' pixels to the right of ctrl. With ctrl at Left 200, Top 100, a drop
                            ' at Left 236, Top 95 gives 236 − 230 = 6 and 95 − 100 = −5, both
                            ' inside the range, so it matches.
                            If triangle11_4.Top - ctrl.Top <= 10 And triangle11_4.Top - ctrl.Top >= -10 And triangle11_4.Left - (ctrl.Left + 30) <= 10 And triangle11_4.Left - (ctrl.Left + 30) >= -10 Then
                                '...situation  de chiffraje = apres cacul
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre names the same side as couleur1, and chiffrage is
                                    ' read through chiffred straight after the call. The value is
                                    ' kept in chiffre2d because later calls overwrite chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece snaps to exact grid coordinates: same Top and Left
                                    ' + 30. The later neighbour searches depend on this, since
                                    ' they use exact equality instead of the 10-pixel tolerance.
                                    ' Disabling the piece marks it as laid, both for these loops
                                    ' and for the handlers of the other pieces.
                                    triangle11_4.Top = ctrl.Top
                                    triangle11_4.Left = ctrl.Left + 30
                                    triangle11_4.Enabled = False
                                    ' trg1 turns on the right-hand and upper neighbour searches,
                                    ' and it also blocks the other two attachments further down.
                                    trg1 = 1
                                Else
                                    ' A couleur other than 3 or 4 is a mismatch. The piece goes
                                    ' back to triangle11_1's position and the handler ends before
                                    ' any window or counter update.
                                    triangle11_4.Top = triangle11_1.Top
                                    triangle11_4.Left = triangle11_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        ' The piece has now snapped, so a piece on its right must sit at exactly Left + 30 on the
        ' same Top. With triangle11_4 at 230,100 that neighbour must be at 260,100.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    '...somme[d]
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then '                                                               si le triangle est hors ligne
                                '...situation  de chiffraje = avant cacul
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                ' Here the neighbour's "g" code is used, because this is the side
                                ' that touches this piece.
                                couleur_triangle()
                                If triangle11_4.Left + 30 = ctrl2.Left And triangle11_4.Top = ctrl2.Top Then '  calculer le rapaggemant du triangle
                                    ' For this side only the couleur values 1 and 4 are accepted.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g keeps the right neighbour's value for the
                                        ' second sum row, where it is paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch here also sends the piece back. Enabled is
                                        ' set to True again because the snap above had disabled
                                        ' it, and a disabled piece would count as laid.
                                        triangle11_4.Top = triangle11_1.Top
                                        triangle11_4.Left = triangle11_1.Left
                                        triangle11_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If

        '...somme[h]
        If trg1 = 1 Then
            ' This looks for a piece directly above, exactly 53 pixels higher on the same Left. It
            ' reads that piece's "b" code and accepts couleur 2 or 4.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then '                                                               si le triangle est hors ligne
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' With triangle11_4 at Top 100 and Left 230, the piece above must
                                ' be at Top 47 and Left 230.
                                If triangle11_4.Top - 53 = ctrl3.Top And triangle11_4.Left = ctrl3.Left Then '  calculer le rapaggemant du triangle
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b keeps the upper neighbour's value for the
                                        ' third sum row, where it is paired with chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle11_4.Top = triangle11_1.Top
                                        triangle11_4.Left = triangle11_1.Left
                                        triangle11_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If
        ' This checks for overlap with laid pieces whose second number is even (2, 4 or 6), and
        ' leaves out triangle11_4 by name. It runs whether or not trg1 is set. An exact match in
        ' position sends the piece back and leaves before any window opens, even after a valid
        ' snap.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then '                                                               si le triangle est hors ligne
                            '...situation  de chiffraje = avant cacul
                            If triangle11_4.Top = ctrl4.Top And triangle11_4.Left = ctrl4.Left And ctrl4.Name <> "triangle11_4" Then
                                ' Enabled is set to True so that a piece which had snapped is no
                                ' longer counted as laid once it is moved back.
                                triangle11_4.Enabled = True
                                triangle11_4.Top = triangle11_1.Top
                                triangle11_4.Left = triangle11_1.Left
                                triangle11_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '...pour "côté somme[g]"
        '...................................................chaque operation........................................................................................................

        If trg1 = 1 Then
            ' A new calculseul window is made and shown on each successful snap, and its labels
            ' are filled after Show. Earlier windows are left open.
            Dim oprationg As New calculseul
            oprationg.Show()
            ' operation picks the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":". Any
            ' other value leaves the first row's sign and numbers unset.
            If operation = 1 Then
                ' The first row pairs the left neighbour's value with this piece's chiffre1g.
                oprationg.chiffre1.Text = chiffre2d  '========>   Exemple "3"                  
                oprationg.chiffre2.Text = chiffre1g  '========>   Exemple "8"
                oprationg.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the value that compares greater is placed first. With chiffre2d
                ' = 3 and chiffre1g = 8, the test is false and the row reads 8 − 3.
                If chiffre2d > chiffre1g Then
                    oprationg.chiffre1.Text = chiffre2d
                    oprationg.chiffre2.Text = chiffre1g
                Else
                    oprationg.chiffre1.Text = chiffre1g
                    oprationg.chiffre2.Text = chiffre2d
                End If
                oprationg.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd gives a value from 0 up to but not including 1, so mul is 1 or 2. With Rnd =
                ' 0.4, 2 × 0.4 + 1 = 1.8 gives 1, so the order stays as is; with Rnd = 0.73, 2.46
                ' gives 2, so the order is swapped.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    oprationg.chiffre1.Text = chiffre2d  '========>   Exemple "3"                  
                    oprationg.chiffre2.Text = chiffre1g  '========>   Exemple "8"
                Else
                    oprationg.chiffre1.Text = chiffre1g  '========>   Exemple "3"                  
                    oprationg.chiffre2.Text = chiffre2d  '========>   Exemple "8"
                End If
                oprationg.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same ordering as subtraction, so the value that compares
                ' greater is the dividend. With 3 and 8 the row reads 8 : 3.
                If chiffre2d > chiffre1g Then
                    oprationg.chiffre1.Text = chiffre2d
                    oprationg.chiffre2.Text = chiffre1g
                Else
                    oprationg.chiffre1.Text = chiffre1g
                    oprationg.chiffre2.Text = chiffre2d
                End If
                oprationg.signe1.Text = ":"
            End If
            ' The second row pairs the right neighbour's chiffre3g with chiffre1d. It is filled
            ' only when that neighbour was found, and it follows the same ordering rules as the
            ' first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    oprationg.chiffre3.Text = chiffre3g  '========>   Exemple "3"                  
                    oprationg.chiffre4.Text = chiffre1d  '========>   Exemple "8"
                    oprationg.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        oprationg.chiffre3.Text = chiffre3g
                        oprationg.chiffre4.Text = chiffre1d
                    Else
                        oprationg.chiffre3.Text = chiffre1d
                        oprationg.chiffre4.Text = chiffre3g
                    End If
                    oprationg.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        oprationg.chiffre3.Text = chiffre3g  '========>   Exemple "3"                  
                        oprationg.chiffre4.Text = chiffre1d '========>   Exemple "17"
                    Else
                        oprationg.chiffre3.Text = chiffre1d  '========>   Exemple "3"                  
                        oprationg.chiffre4.Text = chiffre3g  '========>   Exemple "8"
                    End If
                    oprationg.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        oprationg.chiffre3.Text = chiffre3g
                        oprationg.chiffre4.Text = chiffre1d
                    Else
                        oprationg.chiffre3.Text = chiffre1d
                        oprationg.chiffre4.Text = chiffre3g
                    End If
                    oprationg.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the upper neighbour's chiffre4b with chiffre1h, with the same
            ' rules for each operation.
            If trh1 = 1 Then
                If operation = 1 Then
                    oprationg.chiffre5.Text = chiffre4b  '========>   Exemple "3"                  
                    oprationg.chiffre6.Text = chiffre1h  '========>   Exemple "8"
                    oprationg.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        oprationg.chiffre5.Text = chiffre4b
                        oprationg.chiffre6.Text = chiffre1h
                    Else
                        oprationg.chiffre5.Text = chiffre1h
                        oprationg.chiffre6.Text = chiffre4b
                    End If
                    oprationg.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        oprationg.chiffre5.Text = chiffre4b  '========>   Exemple "3"                  
                        oprationg.chiffre6.Text = chiffre1h  '========>   Exemple "8"
                    Else
                        oprationg.chiffre5.Text = chiffre1h  '========>   Exemple "3"                  
                        oprationg.chiffre6.Text = chiffre4b  '========>   Exemple "8"
                    End If
                    oprationg.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        oprationg.chiffre5.Text = chiffre4b
                        oprationg.chiffre6.Text = chiffre1h
                    Else
                        oprationg.chiffre5.Text = chiffre1h
                        oprationg.chiffre6.Text = chiffre4b
                    End If
                    oprationg.signe3.Text = ":"
                End If
            End If

            ' A row with no neighbour is filled with "/", and its result box is disabled so it
            ' cannot be answered.
            If trd1 = 0 Then
                oprationg.chiffre3.Text = "/"
                oprationg.chiffre4.Text = "/"
                oprationg.resultat2.Text = "/"
                oprationg.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                oprationg.chiffre5.Text = "/"
                oprationg.chiffre6.Text = "/"
                oprationg.resultat3.Text = "/"
                oprationg.resultat3.Enabled = False
            End If
            ' The total is disabled only when both extra rows are empty. With one extra row
            ' present it stays usable.
            If trd1 = 0 And trh1 = 0 Then
                oprationg.total.Text = "/"
                oprationg.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each row that is filled gets nombrechiffre followed by "
            ' x" as a prefix. With nombrechiffre = 3 the label reads "3 x". m1 and m2 are set
            ' every time; the other pairs are set only when their row exists.
            If chiffremultiple = 1 Then
                oprationg.m1.Text = nombrechiffre & " x"
                oprationg.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    oprationg.m3.Text = nombrechiffre & " x"
                    oprationg.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    oprationg.m5.Text = nombrechiffre & " x"
                    oprationg.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        '...pour côte "somme[g]" et "somme[d]"
        If trg1 = 0 Then
            ' The second attachment is tried only when the first found nothing. Here the piece is
            ' dropped to the left of a laid piece, and that piece's "g" side is read.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    '...somme[g]
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same height limit as in the first attachment applies to this
                            ' one.
                            If ctrl.Enabled = False And triangle11_4.Top < socle1.Top - triangle1_1.Height Then '                                                               si le triangle est hors ligne

                                ' Here the "g" code of the laid piece is used, because its side
                                ' touches this piece from the right.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The target spot is 30 pixels to the left of ctrl, with the same
                                ' tolerance of 10. With ctrl at Left 200, a drop at Left 175 gives
                                ' 175 − 170 = 5, which matches.
                                If triangle11_4.Top - ctrl.Top <= 10 And triangle11_4.Top - ctrl.Top >= -10 And triangle11_4.Left - (ctrl.Left - 30) <= 10 And triangle11_4.Left - (ctrl.Left - 30) >= -10 Then
                                    '...situation  de chiffraje = avant cacul
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g keeps the value for the first row, paired with
                                        ' chiffre1d. The piece then snaps to exactly ctrl.Left −
                                        ' 30.
                                        chiffre2g = chiffreg
                                        triangle11_4.Top = ctrl.Top
                                        triangle11_4.Left = ctrl.Left - 30
                                        triangle11_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this attachment. It is not reset
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        ' A couleur other than 1 or 4 sends the piece back, with
                                        ' nothing shown or counted.
                                        triangle11_4.Top = triangle11_1.Top
                                        triangle11_4.Left = triangle11_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This looks for a laid piece exactly 30 pixels to the left, reads its "d" code and
            ' accepts couleur 3 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        '...somme[d]
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then '          si le triangle est hors ligne
                                    '...situation  de chiffraje = avant cacul
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' With triangle11_4 snapped at Left 170, Top 100, this
                                    ' neighbour must be at 140,100.
                                    If triangle11_4.Left - 30 = ctrl2.Left And triangle11_4.Top = ctrl2.Top Then '                      calculer le rapaggemant du triangle
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d keeps this value for the second row, where
                                            ' it is paired with chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A mismatch here undoes the snap and re-enables the
                                            ' piece, so it is no longer counted as laid.
                                            triangle11_4.Top = triangle11_1.Top
                                            triangle11_4.Left = triangle11_1.Left
                                            triangle11_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '...somme[h]
            If trg2 = 1 Then
                ' The upper-neighbour search is the same as in the first attachment: the piece
                ' must be exactly 53 pixels higher on the same Left, with its "b" code accepting
                ' couleur 2 or 4.
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then '                                                               si le triangle est hors ligne
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' With triangle11_4 at Top 100, the piece above must be at Top
                                    ' 47 with the same Left.
                                    If triangle11_4.Top - 53 = ctrl3.Top And triangle11_4.Left = ctrl3.Left Then '  calculer le rapaggemant du triangle
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle11_4.Top = triangle11_1.Top
                                            triangle11_4.Left = triangle11_1.Left
                                            triangle11_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' This is the same even-numbered overlap check as before. An exact match in position
            ' undoes the snap before the window opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then '                                                               si le triangle est hors ligne
                                '...situation  de chiffraje = avant cacul
                                If triangle11_4.Top = ctrl4.Top And triangle11_4.Left = ctrl4.Left And ctrl4.Name <> "triangle11_4" Then
                                    triangle11_4.Enabled = True
                                    triangle11_4.Top = triangle11_1.Top
                                    triangle11_4.Left = triangle11_1.Left
                                    triangle11_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The opreationd window follows the same layout. Row one pairs chiffre2g with
            ' chiffre1d, row two pairs chiffre3d with chiffre1g, and row three pairs chiffre4b
            ' with chiffre1h.
            If trg2 = 1 Then
                '...calaul chiffre operation
                Dim opreationd As New calculseul
                opreationd.Show()
                ' The operation codes are the same as above: 1 gives "+", 2 gives "-", 3 gives "x"
                ' and 4 gives ":".
                If operation = 1 Then
                    opreationd.chiffre1.Text = chiffre2g  '========>   Exemple "17"
                    opreationd.chiffre2.Text = chiffre1d  '========>   Exemple "3"
                    opreationd.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' As before, the value that compares greater goes first for subtraction and
                    ' division. With chiffre2g = 7 and chiffre1d = 1, the row reads 7 − 1.
                    If chiffre2g > chiffre1d Then
                        opreationd.chiffre1.Text = chiffre2g
                        opreationd.chiffre2.Text = chiffre1d
                    Else
                        opreationd.chiffre1.Text = chiffre1d
                        opreationd.chiffre2.Text = chiffre2g
                    End If
                    opreationd.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' Multiplication order is again chosen at random: mul is 1 or 2 from Int(2 ×
                    ' Rnd + 1).
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        opreationd.chiffre1.Text = chiffre2g  '========>   Exemple "3"                  
                        opreationd.chiffre2.Text = chiffre1d  '========>   Exemple "8"
                    Else
                        opreationd.chiffre1.Text = chiffre1d  '========>   Exemple "3"                  
                        opreationd.chiffre2.Text = chiffre2g  '========>   Exemple "8"
                    End If
                    opreationd.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        opreationd.chiffre1.Text = chiffre2g
                        opreationd.chiffre2.Text = chiffre1d
                    Else
                        opreationd.chiffre1.Text = chiffre1d
                        opreationd.chiffre2.Text = chiffre2g
                    End If
                    opreationd.signe1.Text = ":"
                End If
                ' The second row is filled only if the left neighbour was found (trd2). Its value
                ' chiffre3d is paired with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        opreationd.chiffre3.Text = chiffre3d  '========>   Exemple "3"                  
                        opreationd.chiffre4.Text = chiffre1g  '========>   Exemple "8"
                        opreationd.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            opreationd.chiffre3.Text = chiffre3d
                            opreationd.chiffre4.Text = chiffre1g
                        Else
                            opreationd.chiffre3.Text = chiffre1g
                            opreationd.chiffre4.Text = chiffre3d
                        End If
                        opreationd.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            opreationd.chiffre3.Text = chiffre3d  '========>   Exemple "3"                  
                            opreationd.chiffre4.Text = chiffre1g '========>   Exemple "17"
                        Else
                            opreationd.chiffre3.Text = chiffre1g  '========>   Exemple "3"                  
                            opreationd.chiffre4.Text = chiffre3d  '========>   Exemple "8"
                        End If
                        opreationd.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            opreationd.chiffre3.Text = chiffre3d
                            opreationd.chiffre4.Text = chiffre1g
                        Else
                            opreationd.chiffre3.Text = chiffre1g
                            opreationd.chiffre4.Text = chiffre3d
                        End If
                        opreationd.signe2.Text = ":"
                    End If
                End If
                ' The third row is filled only if the upper neighbour was found (trh2). Its value
                ' chiffre4b is paired with chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        opreationd.chiffre5.Text = chiffre4b  '========>   Exemple "3"                  
                        opreationd.chiffre6.Text = chiffre1h  '========>   Exemple "8"
                        opreationd.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            opreationd.chiffre5.Text = chiffre4b
                            opreationd.chiffre6.Text = chiffre1h
                        Else
                            opreationd.chiffre5.Text = chiffre1h
                            opreationd.chiffre6.Text = chiffre4b
                        End If
                        opreationd.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            opreationd.chiffre5.Text = chiffre4b  '========>   Exemple "3"                  
                            opreationd.chiffre6.Text = chiffre1h  '========>   Exemple "8"
                        Else
                            opreationd.chiffre5.Text = chiffre1h  '========>   Exemple "3"                  
                            opreationd.chiffre6.Text = chiffre4b  '========>   Exemple "8"
                        End If
                        opreationd.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            opreationd.chiffre5.Text = chiffre4b
                            opreationd.chiffre6.Text = chiffre1h
                        Else
                            opreationd.chiffre5.Text = chiffre1h
                            opreationd.chiffre6.Text = chiffre4b
                        End If
                        opreationd.signe3.Text = ":"
                    End If
                End If

                ' Rows with no neighbour are blanked with "/" and their result boxes are disabled.
                ' The total is disabled only when both extra rows are missing.
                If trd2 = 0 Then
                    opreationd.chiffre3.Text = "/"
                    opreationd.chiffre4.Text = "/"
                    opreationd.resultat2.Text = "/"
                    opreationd.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    opreationd.chiffre5.Text = "/"
                    opreationd.chiffre6.Text = "/"
                    opreationd.resultat3.Text = "/"
                    opreationd.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    opreationd.total.Text = "/"
                    opreationd.total.Enabled = False
                End If
                ' As in the first window, each row that exists gets the nombrechiffre prefix.
                If chiffremultiple = 1 Then
                    opreationd.m1.Text = nombrechiffre & " x"
                    opreationd.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        opreationd.m3.Text = nombrechiffre & " x"
                        opreationd.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        opreationd.m5.Text = nombrechiffre & " x"
                        opreationd.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        '...pour côte "somme[h]"
        If trg1 = 0 And trg2 = 0 Then
            ' The third attachment is tried only when neither side attachment snapped. Here the
            ' piece is dropped under a laid piece, and that piece's "b" code is read.
            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    '...somme[h]
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same height limit applies here as well.
                            If ctrl.Enabled = False And triangle11_4.Top < socle1.Top - triangle1_1.Height Then '                                                               si le triangle est hors ligne

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target is 53 pixels below ctrl, with 10 pixels of tolerance
                                ' on each axis. With ctrl at Top 100 and Left 200, a drop at Top
                                ' 160 and Left 195 gives 160 − 100 − 53 = 7 and −5, so it matches.
                                If triangle11_4.Top - ctrl.Top - 53 <= 10 And triangle11_4.Top - ctrl.Top - 53 >= -10 And triangle11_4.Left - ctrl.Left <= 10 And triangle11_4.Left - ctrl.Left >= -10 Then
                                    '...situation  de chiffraje = avant cacul

                                    If couleur = 2 Or couleur = 4 Then
                                        ' For this side the couleur values 2 and 4 are accepted.
                                        ' chiffre2b keeps the value for row one, paired with
                                        ' chiffre1h.
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The piece snaps to exactly 53 pixels below ctrl and is
                                        ' disabled to mark it as laid.
                                        triangle11_4.Top = ctrl.Top + 53
                                        triangle11_4.Left = ctrl.Left
                                        triangle11_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A mismatch sends the piece back, with no window and no
                                        ' counter change.
                                        triangle11_4.Top = triangle11_1.Top
                                        triangle11_4.Left = triangle11_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' This looks for a laid piece exactly 30 pixels to the left on the same Top, reads its
            ' "d" code and accepts couleur 3 or 4. The value goes into chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        '...somme[d]
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then '                                                               si le triangle est hors ligne
                                    '...situation  de chiffraje = avant cacul
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' With triangle11_4 snapped at Left 200 and Top 153, this
                                    ' neighbour must be at Left 170 and Top 153.
                                    If triangle11_4.Left - 30 = ctrl2.Left And triangle11_4.Top = ctrl2.Top Then '                                   calculer le rapaggemant du triangle
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle11_4.Top = triangle11_1.Top
                                            triangle11_4.Left = triangle11_1.Left
                                            triangle11_4.Enabled = True
                                            ' Returning the piece here also re-enables it, which
                                            ' undoes the disabling done when it snapped.
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            '...somme[h]
            If trg3 = 1 Then
                ' In this attachment the third contact searched for is the piece on the right, not
                ' a piece above. It reads that piece's "g" code, accepts couleur 1 or 4, and
                ' stores the value in chiffre4g and trh3.
                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then '                                                               si le triangle est hors ligne
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' With triangle11_4 at Left 200, this neighbour must be at
                                    ' Left 230 on the same Top.
                                    If triangle11_4.Left + 30 = ctrl3.Left And triangle11_4.Top = ctrl3.Top Then '  calculer le rapaggemant du triangle
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' chiffre4g goes to the third row, where it is paired
                                            ' with chiffre1d.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle11_4.Top = triangle11_1.Top
                                            triangle11_4.Left = triangle11_1.Left
                                            triangle11_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This is the same even-numbered overlap check. It undoes the snap before the window
            ' opens if a laid piece has exactly the same position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then '                                                               si le triangle est hors ligne
                                '...situation  de chiffraje = avant cacul
                                If triangle11_4.Top = ctrl4.Top And triangle11_4.Left = ctrl4.Left And ctrl4.Name <> "triangle11_4" Then
                                    triangle11_4.Enabled = True
                                    triangle11_4.Top = triangle11_1.Top
                                    triangle11_4.Left = triangle11_1.Left
                                    triangle11_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The oprationh window pairs chiffre2b with chiffre1h, then chiffre3d with chiffre1g,
            ' then chiffre4g with chiffre1d.
            If trg3 = 1 Then
                '...Calulin générale  du chiffre
                Dim oprationh As New calculseul
                oprationh.Show()
                ' The sign mapping and the ordering rules match the two earlier windows.
                If operation = 1 Then
                    oprationh.chiffre1.Text = chiffre2b  '========>   Exemple "3"                  
                    oprationh.chiffre2.Text = chiffre1h  '========>   Exemple "8"
                    oprationh.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre2b = 2 and chiffre1h = 5, the test is false and the row reads 5
                    ' − 2 (or 5 : 2 for division).
                    If chiffre2b > chiffre1h Then
                        oprationh.chiffre1.Text = chiffre2b
                        oprationh.chiffre2.Text = chiffre1h
                    Else
                        oprationh.chiffre1.Text = chiffre1h
                        oprationh.chiffre2.Text = chiffre2b
                    End If
                    oprationh.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        oprationh.chiffre1.Text = chiffre2b  '========>   Exemple "3"                  
                        oprationh.chiffre2.Text = chiffre1h  '========>   Exemple "8"
                    Else
                        oprationh.chiffre1.Text = chiffre1h  '========>   Exemple "3"                  
                        oprationh.chiffre2.Text = chiffre2b  '========>   Exemple "8"
                    End If
                    oprationh.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        oprationh.chiffre1.Text = chiffre2b
                        oprationh.chiffre2.Text = chiffre1h
                    Else
                        oprationh.chiffre1.Text = chiffre1h
                        oprationh.chiffre2.Text = chiffre2b
                    End If
                    oprationh.signe1.Text = ":"
                End If
                ' The second row is filled only when the left neighbour was found.
                If trd3 = 1 Then
                    If operation = 1 Then
                        oprationh.chiffre3.Text = chiffre3d  '========>   Exemple "3"                  
                        oprationh.chiffre4.Text = chiffre1g  '========>   Exemple "8"
                        oprationh.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            oprationh.chiffre3.Text = chiffre3d
                            oprationh.chiffre4.Text = chiffre1g
                        Else
                            oprationh.chiffre3.Text = chiffre1g
                            oprationh.chiffre4.Text = chiffre3d
                        End If
                        oprationh.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            oprationh.chiffre3.Text = chiffre3d  '========>   Exemple "3"                  
                            oprationh.chiffre4.Text = chiffre1g '========>   Exemple "17"
                        Else
                            oprationh.chiffre3.Text = chiffre1g  '========>   Exemple "3"                  
                            oprationh.chiffre4.Text = chiffre3d  '========>   Exemple "8"
                        End If
                        oprationh.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            oprationh.chiffre3.Text = chiffre3d
                            oprationh.chiffre4.Text = chiffre1g
                        Else
                            oprationh.chiffre3.Text = chiffre1g
                            oprationh.chiffre4.Text = chiffre3d
                        End If
                        oprationh.signe2.Text = ":"
                    End If
                End If
                ' The third row is filled only when the right neighbour was found.
                If trh3 = 1 Then
                    If operation = 1 Then
                        oprationh.chiffre5.Text = chiffre4g  '========>   Exemple "3"                  
                        oprationh.chiffre6.Text = chiffre1d  '========>   Exemple "8"
                        oprationh.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            oprationh.chiffre5.Text = chiffre4g
                            oprationh.chiffre6.Text = chiffre1d
                        Else
                            oprationh.chiffre5.Text = chiffre1d
                            oprationh.chiffre6.Text = chiffre4g
                        End If
                        oprationh.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            oprationh.chiffre5.Text = chiffre4g  '========>   Exemple "3"                  
                            oprationh.chiffre6.Text = chiffre1d  '========>   Exemple "8"
                        Else
                            oprationh.chiffre5.Text = chiffre1d  '========>   Exemple "3"                  
                            oprationh.chiffre6.Text = chiffre4g  '========>   Exemple "8"
                        End If
                        oprationh.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            oprationh.chiffre5.Text = chiffre4g
                            oprationh.chiffre6.Text = chiffre1d
                        Else
                            oprationh.chiffre5.Text = chiffre1d
                            oprationh.chiffre6.Text = chiffre4g
                        End If
                        oprationh.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are blanked with "/" and their result boxes are disabled.
                If trd3 = 0 Then
                    oprationh.chiffre3.Text = "/"
                    oprationh.chiffre4.Text = "/"
                    oprationh.resultat2.Text = "/"
                    oprationh.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    oprationh.chiffre5.Text = "/"
                    oprationh.chiffre6.Text = "/"
                    oprationh.resultat3.Text = "/"
                    oprationh.resultat3.Enabled = False
                End If

                ' The total is disabled only when this piece touches nothing but the piece above
                ' it.
                If trd3 = 0 And trh3 = 0 Then
                    oprationh.total.Text = "/"
                    oprationh.total.Enabled = False
                End If
                ' The prefix labels are filled the same way as in the other two windows.
                If chiffremultiple = 1 Then
                    oprationh.m1.Text = nombrechiffre & " x"
                    oprationh.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        oprationh.m3.Text = nombrechiffre & " x"
                        oprationh.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        oprationh.m5.Text = nombrechiffre & " x"
                        oprationh.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        '---------------------------------------------------------------------------------------FIN de compteur

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' When no attachment snapped, for example after a drop below the height limit or away
            ' from every laid piece, the piece goes back to triangle11_1's position. Its Enabled
            ' state is not changed.
            triangle11_4.Top = triangle11_1.Top
            triangle11_4.Left = triangle11_1.Left
        End If

        ' The tr flags are mutually exclusive in practice, so each successful placement raises
        ' compteurtriangle by exactly 1. Returns that end the handler early never reach this
        ' update.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
