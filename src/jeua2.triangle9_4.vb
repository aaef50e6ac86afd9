' Handles the release of the draggable piece triangle9_4, whose own numbers are 9 on its left (g),
' 4 on its right (d) and 5 on top (h), by trying to dock it against an already placed odd-numbered
' piece in Panel1. Three placements are tried in turn: to the right of a placed piece, to its
' left, then below it. Trying a placement means setting couleur1 and calling couleur_triangle,
' then testing couleur, and on a match setting chiffre and calling chiffrage, then reading
' chiffred, chiffreg or chiffreb. The first placement that fits within 10 pixels snaps and
' disables the piece and sets trg1, trg2 or trg3, and its other sides are then checked for exact
' neighbours. A colour mismatch or an overlap with a placed even piece sends the piece back to
' triangle9_1's position and ends the handler, while an accepted drop opens a calculseul exercise
' form and raises the compteur count.
Partial Public Class jeua2
    Inherits Form


    Private Sub triangle9_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle9_4.MouseUpEvent
        ' The right button hides this piece and shows triangle9_5 on top in its place. The checks
        ' below do not run for triangle9_4.
        If e.button = 2 Then
            triangle9_4.Visible = False
            triangle9_5.Visible = True
            triangle9_5.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown; a release with any other button value except 2
        ' still goes on to the docking checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' All nine flags are reset on every release, so nothing left from an earlier drop can
        ' enable a pass, a form row or the counter; each is set to 1 only by its own match below.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this piece's numbers: in the form rows, g is paired with a neighbour's d
        ' number, d with a neighbour's g number and h with a neighbour's b number.
        chiffre1g = 9
        chiffre1d = 4
        chiffre1h = 5
        ' First pass: dock to the right of a placed odd piece. The candidate names run from
        ' triangle1_1 to triangle61_5 with odd suffixes only, 183 names, and a name with no
        ' matching control finds nothing.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                ' Each candidate name is found by scanning every control in Panel1 and comparing
                ' Name, so the whole panel is walked once for each of the 183 names.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed pieces, and this pass runs only
                        ' while the piece's Top is above socle1.Top minus one piece height; with
                        ' socle1.Top at 400 and a height of 50, Top must be under 350.
                        If ctrl.Enabled = False And triangle9_4.Top < (socle1.Top - triangle1_1.Height) Then
                            ' On test la couleur
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 is set just before this call and couleur is tested just
                            ' after it, so the assignment has to stay ahead of the call.
                            couleur_triangle()

                            ' Si chiffre proche (on "encadre" le triangle raproché)
                            If triangle9_4.Top - ctrl.Top <= 10 And triangle9_4.Top - ctrl.Top >= -10 And triangle9_4.Left - (ctrl.Left + 30) <= 10 And triangle9_4.Left - (ctrl.Left + 30) >= -10 Then

                                ' The target spot is 30 pixels to the right of the placed piece at
                                ' the same Top, accepted within 10 pixels on each axis; with the
                                ' target at Left 100 and Top 200, a drop at Left 120 to 140 and
                                ' Top 190 to 210 matches and snaps to (130, 200). Only couleur 3
                                ' or 4 is accepted for the target's d side.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre gets the same key as couleur1, and the value
                                    ' chiffrage leaves in chiffred becomes chiffre2d, which row
                                    ' one pairs with chiffre1g.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' On déplace notre triangle sur le triangle "cible"
                                    triangle9_4.Top = ctrl.Top
                                    triangle9_4.Left = ctrl.Left + 30
                                    ' Onc bloque le triangle pour ne pas le modifier
                                    triangle9_4.Enabled = False
                                    ' The snap gives exact coordinates, which the neighbour and
                                    ' overlap checks below rely on, because they use exact
                                    ' equality with no tolerance. trg1 = 1 enables those checks
                                    ' and the form for this pass, and it stops the second and
                                    ' third passes.
                                    trg1 = 1
                                Else
                                    ' A colour mismatch at the snap point returns the piece to
                                    ' triangle9_1's position and leaves at once, so no other pass,
                                    ' form or counter update happens.
                                    triangle9_4.Top = triangle9_1.Top
                                    triangle9_4.Left = triangle9_1.Left
                                    Exit Sub

                                End If
                            End If

                        End If
                    End If


                Next
            Next
        Next


        ' Right-hand neighbour check, run only after the first pass docked: a placed odd piece
        ' exactly 30 pixels to the right, tested on its g side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Unlike the first pass, no socle1 limit applies to this scan.
                            If ctrl2.Enabled = False Then

                                ' On test la couleur
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                ' The key ends in "g" because the neighbour's left side faces this
                                ' piece's right side.
                                couleur_triangle()


                                ' Si chiffre proche 
                                If triangle9_4.Left + 30 = ctrl2.Left And triangle9_4.Top = ctrl2.Top Then

                                    ' After a snap to Left 130 and Top 200, only a placed piece at
                                    ' Left exactly 160 and Top 200 qualifies. Its g side needs
                                    ' couleur 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g feeds row two of the form, paired with
                                        ' chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A wrong-coloured neighbour undoes the whole placement:
                                        ' the piece is moved back and re-enabled, and the handler
                                        ' ends before any form or counter update.
                                        triangle9_4.Top = triangle9_1.Top
                                        triangle9_4.Left = triangle9_1.Left
                                        triangle9_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If


        ' Top neighbour check: a placed odd piece exactly 53 pixels higher at the same Left,
        ' tested on its b side.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                ' On test la couleur
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()


                                ' Si chiffre proche 
                                If triangle9_4.Top - 53 = ctrl3.Top And triangle9_4.Left = ctrl3.Left Then

                                    ' Couleur 1 or 4 is needed on a b side, and the neighbour's
                                    ' number becomes chiffre4b, which row three pairs with
                                    ' chiffre1h.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' As with the right-hand neighbour, a mismatch here
                                        ' cancels the docking already done by the first pass.
                                        triangle9_4.Top = triangle9_1.Top
                                        triangle9_4.Left = triangle9_1.Left
                                        triangle9_4.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

        End If


        ' Overlap check on even pieces (suffixes 2, 4 and 6), run whether or not the first pass
        ' docked: a disabled even piece at exactly the same Top and Left, other than triangle9_4
        ' itself, means the spot is already taken.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' Si chiffre proche 
                            If triangle9_4.Top = ctrl4.Top And triangle9_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle9_4" Then
                                ' The piece is re-enabled and sent back to triangle9_1, and Exit
                                ' Sub skips the form and the counter even when trg1 is already 1.
                                triangle9_4.Enabled = True
                                triangle9_4.Top = triangle9_1.Top
                                triangle9_4.Left = triangle9_1.Left
                                triangle9_4.Enabled = True
                                Exit Sub
                            End If


                        End If
                    End If

                Next
            Next
        Next


        ' Each accepted drop creates and shows a new calculseul form. Its boxes hold three rows,
        ' chiffre1/chiffre2, chiffre3/chiffre4 and chiffre5/chiffre6, one for each touching side,
        ' and operation picks the sign for every row.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()


            ' Operation 1 writes +, 2 writes -, 3 writes x and 4 writes :; for any other value, no
            ' branch writes numbers or signs into the rows.
            If operation = 1 Then

                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g

                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' For - the larger number goes first, so with chiffre2d = 3 and chiffre1g = 9 the
                ' row reads 9 - 3.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g

                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"

            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 and picks which
                ' factor is shown first. Randomize reseeds the generator before each draw.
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
                ' Division also puts the larger number first, so 9 and 3 give 9 : 3.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If

            ' Row two is filled only when the right-hand neighbour matched, using the same sign
            ' and ordering rules as row one.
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

            ' Row three holds the top neighbour's number chiffre4b against this piece's 5.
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


            ' A row with no neighbour shows / in both number boxes and in its result box, which is
            ' disabled.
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

            ' When only row one is in use, the total box also shows / and is disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, both operands of every row in use get the label
            ' nombrechiffre followed by " x", for example "3 x" when nombrechiffre is 3.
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


        ' Second pass, run only when the first did not dock: place the piece 30 pixels to the left
        ' of a placed odd piece and test that piece's g side against this piece's d number.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle9_4.Top < (socle1.Top - triangle1_1.Height) Then
                                ' On test la couleur
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Si chiffre proche (on "encadre" le triangle raproché)
                                If triangle9_4.Top - ctrl.Top <= 10 And triangle9_4.Top - ctrl.Top >= -10 And triangle9_4.Left - (ctrl.Left - 30) <= 10 And triangle9_4.Left - (ctrl.Left - 30) >= -10 Then

                                    ' The window is centred on ctrl.Left - 30, so a target at Left
                                    ' 100 and Top 200 accepts drops at Left 60 to 80 and Top 190
                                    ' to 210, and the piece snaps to (70, 200). The target's g
                                    ' side needs couleur 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g comes from the target's g side and is paired
                                        ' with chiffre1d in row one.
                                        chiffre2g = chiffreg

                                        ' On déplace notre triangle sur le triangle "cible"
                                        triangle9_4.Top = ctrl.Top
                                        triangle9_4.Left = ctrl.Left - 30
                                        ' Onc bloque le triangle pour ne pas le modifier
                                        triangle9_4.Enabled = False
                                        trg2 = 1
                                        ' Only this pass sets gauche to 1.
                                        gauche = 1
                                    Else
                                        ' A colour mismatch at the snap point returns the piece
                                        ' and ends the handler, as in the first pass.
                                        triangle9_4.Top = triangle9_1.Top
                                        triangle9_4.Left = triangle9_1.Left

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If


                    Next
                Next
            Next


            ' Left-hand neighbour check for this pass: a placed odd piece exactly 30 pixels to the
            ' left at the same Top, tested on its d side.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    ' On test la couleur
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    ' Si chiffre proche 
                                    If triangle9_4.Left - 30 = ctrl2.Left And triangle9_4.Top = ctrl2.Top Then

                                        ' A d side needs couleur 3 or 4, and the number becomes
                                        ' chiffre3d, which row two pairs with chiffre1g.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle9_4.Top = triangle9_1.Top
                                            triangle9_4.Left = triangle9_1.Left
                                            triangle9_4.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If


            ' Top neighbour check, identical to the first pass: 53 pixels higher, b side, couleur
            ' 1 or 4, stored in chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    ' On test la couleur
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()


                                    ' Si chiffre proche 
                                    If triangle9_4.Top - 53 = ctrl3.Top And triangle9_4.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle9_4.Top = triangle9_1.Top
                                            triangle9_4.Left = triangle9_1.Left
                                            triangle9_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next
                    Next
                Next


            End If


            ' Same overlap check on even pieces as in the first pass; it is reached only when the
            ' first pass did not dock.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                ' Si chiffre proche 
                                If triangle9_4.Top = ctrl4.Top And triangle9_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle9_4" Then
                                    triangle9_4.Enabled = True
                                    triangle9_4.Top = triangle9_1.Top
                                    triangle9_4.Left = triangle9_1.Left
                                    triangle9_4.Enabled = True
                                    Exit Sub
                                End If


                            End If
                        End If

                    Next
                Next
            Next



            ' In this pass, row one pairs chiffre2g with chiffre1d, row two pairs chiffre3d with
            ' chiffre1g, and row three pairs chiffre4b with chiffre1h.
            If trg2 = 1 Then

                Dim calculseul1 As New calculseul
                calculseul1.Show()


                If operation = 1 Then

                    calculseul1.chiffre1.Text = chiffre2g
                    calculseul1.chiffre2.Text = chiffre1d

                    calculseul1.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' The larger-first ordering uses the same comparison as in the first pass,
                    ' only with the g/d pairing swapped.
                    If chiffre2g > chiffre1d Then
                        calculseul1.chiffre1.Text = chiffre2g
                        calculseul1.chiffre2.Text = chiffre1d

                    Else
                        calculseul1.chiffre1.Text = chiffre1d
                        calculseul1.chiffre2.Text = chiffre2g
                    End If
                    calculseul1.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre1.Text = chiffre2g
                        calculseul1.chiffre2.Text = chiffre1d
                    Else
                        calculseul1.chiffre1.Text = chiffre1d
                        calculseul1.chiffre2.Text = chiffre2g
                    End If
                    calculseul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul1.chiffre1.Text = chiffre2g
                        calculseul1.chiffre2.Text = chiffre1d
                    Else
                        calculseul1.chiffre1.Text = chiffre1d
                        calculseul1.chiffre2.Text = chiffre2g
                    End If
                    calculseul1.signe1.Text = ":"
                End If


                ' Row two is used only if a left-hand neighbour matched.
                If trd2 = 1 Then
                    If operation = 1 Then

                        calculseul1.chiffre3.Text = chiffre3d
                        calculseul1.chiffre4.Text = chiffre1g

                        calculseul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g

                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = ":"
                    End If
                End If

                ' Row three is used only if a top neighbour matched.
                If trh2 = 1 Then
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


                ' Unused rows are blanked with / exactly as in the first pass.
                If trd2 = 0 Then
                    calculseul1.chiffre3.Text = "/"
                    calculseul1.chiffre4.Text = "/"
                    calculseul1.resultat2.Text = "/"
                    calculseul1.resultat2.Enabled = False

                End If

                If trh2 = 0 Then
                    calculseul1.chiffre5.Text = "/"
                    calculseul1.chiffre6.Text = "/"
                    calculseul1.resultat3.Text = "/"
                    calculseul1.resultat3.Enabled = False

                End If

                ' With no second or third row, the total box is blanked and disabled.
                If trd2 = 0 And trh2 = 0 Then
                    calculseul1.total.Text = "/"
                    calculseul1.total.Enabled = False
                End If

                ' The multiplier labels are written only for rows that are in use.
                If chiffremultiple = 1 Then
                    calculseul1.m1.Text = nombrechiffre & " x"
                    calculseul1.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        calculseul1.m3.Text = nombrechiffre & " x"
                        calculseul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul1.m5.Text = nombrechiffre & " x"
                        calculseul1.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If

        ' Third pass, run only when neither side pass docked: place the piece directly below a
        ' placed odd piece, 53 pixels lower at the same Left, and test that piece's b side against
        ' this piece's h number.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle9_4.Top < (socle1.Top - triangle1_1.Height) Then
                                ' On test la couleur
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' Si chiffre proche (on "encadre" le triangle raproché)
                                If triangle9_4.Top - ctrl.Top - 53 <= 10 And triangle9_4.Top - ctrl.Top - 53 >= -10 And triangle9_4.Left - ctrl.Left <= 10 And triangle9_4.Left - ctrl.Left >= -10 Then

                                    ' The window checked above is centred on ctrl.Top + 53, so a
                                    ' target at Top 200 and Left 100 accepts Top 243 to 263 and
                                    ' Left 90 to 110, and the piece snaps to (100, 253). The b
                                    ' side needs couleur 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b is the target's bottom number and is paired
                                        ' with chiffre1h in row one.
                                        chiffre2b = chiffreb

                                        ' On déplace notre triangle sur le triangle "cible"
                                        triangle9_4.Top = ctrl.Top + 53
                                        triangle9_4.Left = ctrl.Left
                                        ' Onc bloque le triangle pour ne pas le modifier
                                        triangle9_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A mismatch returns the piece and ends the handler before
                                        ' any side check.
                                        triangle9_4.Top = triangle9_1.Top
                                        triangle9_4.Left = triangle9_1.Left

                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If


                    Next
                Next
            Next


            ' In this pass both side neighbours are checked, because the top is already taken by
            ' the target: one exactly 30 pixels left, tested on its d side, and one exactly 30
            ' pixels right, tested on its g side.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    ' On test la couleur
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    ' Si chiffre proche 
                                    If triangle9_4.Left - 30 = ctrl2.Left And triangle9_4.Top = ctrl2.Top Then

                                        ' The left neighbour's d side needs couleur 3 or 4, and
                                        ' its number becomes chiffre3d for row two, paired with
                                        ' chiffre1g.
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle9_4.Top = triangle9_1.Top
                                            triangle9_4.Left = triangle9_1.Left
                                            triangle9_4.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If


            ' Here trh3 and row three stand for the right-hand side neighbour, not a top one.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    ' On test la couleur
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()


                                    ' Si chiffre proche 
                                    If triangle9_4.Left + 30 = ctrl3.Left And triangle9_4.Top = ctrl3.Top Then

                                        ' The right neighbour's g side needs couleur 2 or 4, and
                                        ' its number becomes chiffre4g, paired with chiffre1d.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            ' A mismatch undoes the docking below the target and
                                            ' ends the handler.
                                            triangle9_4.Top = triangle9_1.Top
                                            triangle9_4.Left = triangle9_1.Left
                                            triangle9_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If

                        Next
                    Next
                Next


            End If


            ' The same overlap check on even pieces guards this pass.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                ' Si chiffre proche 
                                If triangle9_4.Top = ctrl4.Top And triangle9_4.Left = ctrl4.Left And Not ctrl4.Name = "triangle9_4" Then
                                    triangle9_4.Enabled = True
                                    triangle9_4.Top = triangle9_1.Top
                                    triangle9_4.Left = triangle9_1.Left
                                    triangle9_4.Enabled = True
                                    Exit Sub
                                End If


                            End If
                        End If

                    Next
                Next
            Next


            ' Row one pairs chiffre2b with chiffre1h, row two pairs chiffre3d with chiffre1g, and
            ' row three pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then

                Dim calculseul1 As New calculseul
                calculseul1.Show()


                If operation = 1 Then

                    calculseul1.chiffre1.Text = chiffre2b
                    calculseul1.chiffre2.Text = chiffre1h

                    calculseul1.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' Subtraction and division again put the larger number first, so 5 and 8 are
                    ' shown as 8 - 5.
                    If chiffre2b > chiffre1h Then
                        calculseul1.chiffre1.Text = chiffre2b
                        calculseul1.chiffre2.Text = chiffre1h

                    Else
                        calculseul1.chiffre1.Text = chiffre1h
                        calculseul1.chiffre2.Text = chiffre2b
                    End If
                    calculseul1.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul1.chiffre1.Text = chiffre2b
                        calculseul1.chiffre2.Text = chiffre1h
                    Else
                        calculseul1.chiffre1.Text = chiffre1h
                        calculseul1.chiffre2.Text = chiffre2b
                    End If
                    calculseul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul1.chiffre1.Text = chiffre2b
                        calculseul1.chiffre2.Text = chiffre1h
                    Else
                        calculseul1.chiffre1.Text = chiffre1h
                        calculseul1.chiffre2.Text = chiffre2b
                    End If
                    calculseul1.signe1.Text = ":"
                End If


                ' Row two is filled only when the left-hand neighbour matched.
                If trd3 = 1 Then
                    If operation = 1 Then

                        calculseul1.chiffre3.Text = chiffre3d
                        calculseul1.chiffre4.Text = chiffre1g

                        calculseul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g

                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul1.chiffre3.Text = chiffre3d
                            calculseul1.chiffre4.Text = chiffre1g
                        Else
                            calculseul1.chiffre3.Text = chiffre1g
                            calculseul1.chiffre4.Text = chiffre3d
                        End If
                        calculseul1.signe2.Text = ":"
                    End If
                End If

                ' Row three is filled only when the right-hand neighbour matched.
                If trh3 = 1 Then
                    If operation = 1 Then

                        calculseul1.chiffre5.Text = chiffre4g
                        calculseul1.chiffre6.Text = chiffre1d

                        calculseul1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul1.chiffre5.Text = chiffre4g
                            calculseul1.chiffre6.Text = chiffre1d

                        Else
                            calculseul1.chiffre5.Text = chiffre1d
                            calculseul1.chiffre6.Text = chiffre4g
                        End If
                        calculseul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul1.chiffre5.Text = chiffre4g
                            calculseul1.chiffre6.Text = chiffre1d
                        Else
                            calculseul1.chiffre5.Text = chiffre1d
                            calculseul1.chiffre6.Text = chiffre4g
                        End If
                        calculseul1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul1.chiffre5.Text = chiffre4g
                            calculseul1.chiffre6.Text = chiffre1d
                        Else
                            calculseul1.chiffre5.Text = chiffre1d
                            calculseul1.chiffre6.Text = chiffre4g
                        End If
                        calculseul1.signe3.Text = ":"
                    End If
                End If


                ' Empty rows are blanked and their result boxes disabled, as in the other passes.
                If trd3 = 0 Then
                    calculseul1.chiffre3.Text = "/"
                    calculseul1.chiffre4.Text = "/"
                    calculseul1.resultat2.Text = "/"
                    calculseul1.resultat2.Enabled = False

                End If

                If trh3 = 0 Then
                    calculseul1.chiffre5.Text = "/"
                    calculseul1.chiffre6.Text = "/"
                    calculseul1.resultat3.Text = "/"
                    calculseul1.resultat3.Enabled = False

                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculseul1.total.Text = "/"
                    calculseul1.total.Enabled = False
                End If

                ' The multiplier labels follow the same per-row rule as in the first two passes.
                If chiffremultiple = 1 Then
                    calculseul1.m1.Text = nombrechiffre & " x"
                    calculseul1.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        calculseul1.m3.Text = nombrechiffre & " x"
                        calculseul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul1.m5.Text = nombrechiffre & " x"
                        calculseul1.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If

        ' When no pass docked, for example on a drop onto the socle area where every pass skips
        ' all candidates, the piece goes back to triangle9_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle9_4.Top = triangle9_1.Top
            triangle9_4.Left = triangle9_1.Left
        End If

        ' Every rejected drop has already left through Exit Sub, so only an accepted placement
        ' reaches this point with a flag set. compteurtriangle then rises by one and is shown in
        ' compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

    End Sub


End Class
