Partial Public Class seul
    Inherits System.Windows.Forms.Form

    Private Sub triangle38_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle38_4.MouseUpEvent

        ' A right-button release hides this piece and shows triangle38_5 in its place. The snap
        ' search below does not run.
        If (e.button = 2) Then
            triangle38_4.Visible = False
            triangle38_5.Visible = True
            triangle38_5.BringToFront()
            Exit Sub
        End If

        ' Only a left-button release clears the drag flag.
        If (e.button = 1) Then _mouseDown = False
        ' Every release clears these flags, so an earlier drop can't open or fill the window. The
        ' stored edge values such as chiffre2d are not cleared; they are read only where their
        ' flag is 1.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' These are the fixed edge values of this piece. Each exercise row pairs one of them with
        ' the touching edge value of a placed piece.
        chiffre1g = 4
        chiffre1d = 9
        chiffre1h = 8

        ' JE  CHERCHE UN TRIANGLE TABLEAU GAUCHE
        For a = 1 To 61
            ' Only odd-numbered pieces (_1, _3, _5) are searched as anchors and neighbours.
            ' triangle38_4 ends in 4, so these loops never find it, even after this handler
            ' disables it.
            For b = 1 To 5 Step 2
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    ' An anchor must be disabled, the state this handler gives a piece once it
                    ' snaps. The dropped piece must also sit at least one piece height above
                    ' socle1; a drop lower than that never snaps.
                    If ctrl.Name = triangle _
                    And ctrl.Enabled = False _
                    And triangle38_4.Top < socle1.Top - triangle1_1.Height Then
                        ' Mid from position 9 skips the 8-character "triangle" prefix, so
                        ' "triangle12_3" gives "coul12_3d". The suffix letter picks the anchor
                        ' edge that touches this piece.
                        couleur1 = "coul" + (Mid(triangle, 9, 12) + "d")
                        couleur_triangle()
                        ' The snap window is ±10 px around the slot 30 px right of the anchor. An
                        ' anchor at Left 200, Top 100 puts the slot at Left 230 and accepts a drop
                        ' with Left 220 to 240 and Top 90 to 110.
                        If triangle38_4.Top - ctrl.Top <= 10 And triangle38_4.Top - ctrl.Top >= -10 _
                        And triangle38_4.Left - (ctrl.Left + 30) <= 10 And triangle38_4.Left - (ctrl.Left + 30) >= -10 Then
                            ' A "d" edge is accepted when couleur is 3 or 4. The other searches
                            ' accept 1 or 4 for a "g" edge and 2 or 4 for a "b" edge, so 4 fits
                            ' any edge. The first in-range anchor with another value sends the
                            ' piece home and ends the handler, so a later matching anchor is never
                            ' tried.
                            If couleur = 3 Or couleur = 4 Then
                                chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                chiffrage()
                                chiffre2d = chiffred
                                ' Snapping to the exact slot lets the neighbour searches below
                                ' compare positions with plain equality instead of a tolerance.
                                triangle38_4.Top = ctrl.Top
                                triangle38_4.Left = ctrl.Left + 30
                                triangle38_4.Enabled = False
                                trg1 = 1
                            Else
                                triangle38_4.Top = triangle38_1.Top
                                triangle38_4.Left = triangle38_1.Left
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'JE CHERCHE UN TRIANGLE TABLEAU DROIT
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 And ctrl2.Enabled = False Then
                            couleur1 = "coul" + (Mid(triangle2, 9, 12) + "g")
                            couleur_triangle()
                            ' After the snap, a right neighbour must sit exactly 30 px further
                            ' right on the same row. Its "g" edge meets this piece's d edge, so
                            ' chiffre3g is later paired with chiffre1d.
                            If triangle38_4.Left + 30 = ctrl2.Left And triangle38_4.Top = ctrl2.Top Then
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                    chiffrage()
                                    chiffre3g = chiffreg
                                    trd1 = 1
                                Else
                                    triangle38_4.Top = triangle38_1.Top
                                    triangle38_4.Left = triangle38_1.Left
                                    ' This undoes the snap completely: it restores the home
                                    ' position and re-enables the piece that the anchor match
                                    ' disabled.
                                    triangle38_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'JE RESTE SUR LA MEME COLONNE
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 And ctrl3.Enabled = False Then
                            couleur1 = "coul" + (Mid(triangle3, 9, 12) + "b")
                            couleur_triangle()
                            ' An upper neighbour must sit exactly 53 px higher in the same column.
                            ' Its "b" value is later paired with chiffre1h.
                            If triangle38_4.Top - 53 = ctrl3.Top And triangle38_4.Left = ctrl3.Left Then
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                    chiffrage()
                                    chiffre4b = chiffreb
                                    trh1 = 1
                                Else
                                    triangle38_4.Top = triangle38_1.Top
                                    triangle38_4.Left = triangle38_1.Left
                                    triangle38_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 And ctrl4.Enabled = False Then
                        ' Once snapped, the dropped piece is disabled, so it matches its own name
                        ' here. The name test stops it from rejecting itself. Any other placed
                        ' even-numbered piece at exactly the snapped spot means the slot is taken.
                        ' The drop is then undone before any window opens or the counter moves.
                        If triangle38_4.Top = ctrl4.Top And triangle38_4.Left = ctrl4.Left And ctrl4.Name <> "triangle38_4" Then
                            triangle38_4.Enabled = True
                            triangle38_4.Top = triangle38_1.Top
                            triangle38_4.Left = triangle38_1.Left
                            triangle38_4.Enabled = True
                            Exit Sub
                        End If
                    End If
                Next
            Next
        Next

        If trg1 = 1 Then

            ' The window opens before its operand labels are filled. Timer2 and valide are set the
            ' same way on all three placement paths.
            Dim Form As New calculseul
            Form.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation selects the sign of every row: 1 "+", 2 "-", 3 "x", 4 ":".
            If operation = 1 Then
                Form.chiffre1.Text = chiffre2d
                Form.chiffre2.Text = chiffre1g
                Form.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" and ":" the larger value goes first, so a subtraction never goes below
                ' zero. With equal values, the Else order gives the same numbers.
                If chiffre2d > chiffre1g Then
                    Form.chiffre1.Text = chiffre2d
                    Form.chiffre2.Text = chiffre1g
                Else
                    Form.chiffre1.Text = chiffre1g
                    Form.chiffre2.Text = chiffre2d
                End If
                Form.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator from the system timer before each draw.
                Randomize()
                ' Rnd is in [0, 1), so 2 * Rnd + 1 is in [1, 3), and Int gives 1 or 2 with equal
                ' odds. The operand order of a product is therefore a coin toss.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    Form.chiffre1.Text = chiffre2d
                    Form.chiffre2.Text = chiffre1g
                Else
                    Form.chiffre1.Text = chiffre1g
                    Form.chiffre2.Text = chiffre2d
                End If
                Form.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    Form.chiffre1.Text = chiffre2d
                    Form.chiffre2.Text = chiffre1g
                Else
                    Form.chiffre1.Text = chiffre1g
                    Form.chiffre2.Text = chiffre2d
                End If
                Form.signe1.Text = ":"
            End If

            If trd1 = 1 Then

                If operation = 1 Then
                    Form.chiffre3.Text = chiffre3g
                    Form.chiffre4.Text = chiffre1d
                    Form.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        Form.chiffre3.Text = chiffre3g
                        Form.chiffre4.Text = chiffre1d
                    Else
                        Form.chiffre3.Text = chiffre1d
                        Form.chiffre4.Text = chiffre3g
                    End If
                    Form.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Form.chiffre3.Text = chiffre3g
                        Form.chiffre4.Text = chiffre1d
                    Else
                        Form.chiffre3.Text = chiffre1d
                        Form.chiffre4.Text = chiffre3g
                    End If
                    Form.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        Form.chiffre3.Text = chiffre3g
                        Form.chiffre4.Text = chiffre1d
                    Else
                        Form.chiffre3.Text = chiffre1d
                        Form.chiffre4.Text = chiffre3g
                    End If
                    Form.signe2.Text = ":"
                End If

            End If

            If trh1 = 1 Then


                If operation = 1 Then
                    Form.chiffre5.Text = chiffre4b
                    Form.chiffre6.Text = chiffre1h
                    Form.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        Form.chiffre5.Text = chiffre4b
                        Form.chiffre6.Text = chiffre1h
                    Else
                        Form.chiffre5.Text = chiffre1h
                        Form.chiffre6.Text = chiffre4b
                    End If
                    Form.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Form.chiffre5.Text = chiffre4b
                        Form.chiffre6.Text = chiffre1h
                    Else
                        Form.chiffre5.Text = chiffre1h
                        Form.chiffre6.Text = chiffre4b
                    End If
                    Form.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        Form.chiffre5.Text = chiffre4b
                        Form.chiffre6.Text = chiffre1h
                    Else
                        Form.chiffre5.Text = chiffre1h
                        Form.chiffre6.Text = chiffre4b
                    End If
                    Form.signe3.Text = ":"
                End If
            End If

            ' Rows with no neighbour are filled with "/" and disabled so they cannot be answered.
            ' total is disabled only when both extra rows are empty.
            If trd1 = 0 Then

                Form.chiffre3.Text = "/"
                Form.chiffre4.Text = "/"
                Form.resultat2.Text = "/"
                Form.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                Form.chiffre5.Text = "/"
                Form.chiffre6.Text = "/"
                Form.resultat3.Text = "/"
                Form.resultat3.Enabled = False
            End If

            If trd1 = 0 And trh1 = 0 Then
                Form.total.Text = "/"
                Form.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand that is filled gets the nombrechiffre text
            ' in its m label. Rows showing "/" get none.
            If chiffremultiple = 1 Then
                Form.m1.Text = nombrechiffre & " x"
                Form.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    Form.m3.Text = nombrechiffre & " x"
                    Form.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    Form.m5.Text = nombrechiffre & " x"
                    Form.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' This case is tried only when no anchor was found to the left. The dropped piece lands 30
        ' px left of the anchor, and the anchor's "g" value is paired with chiffre1d.
        If trg1 = 0 Then
            ' JE  CHERCHE UN TRIANGLE TABLEAU GAUCHE
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle _
                        And ctrl.Enabled = False _
                        And triangle38_4.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" + (Mid(triangle, 9, 12) + "g")
                            couleur_triangle()

                            If triangle38_4.Top - ctrl.Top <= 10 And triangle38_4.Top - ctrl.Top >= -10 _
                        And triangle38_4.Left - (ctrl.Left - 30) <= 10 And triangle38_4.Left - (ctrl.Left - 30) >= -10 Then
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                    chiffrage()
                                    chiffre2g = chiffreg

                                    triangle38_4.Top = ctrl.Top
                                    triangle38_4.Left = ctrl.Left - 30
                                    triangle38_4.Enabled = False
                                    trg2 = 1
                                    ' gauche is set to 1 only on this path and is not reset
                                    ' anywhere in this handler.
                                    gauche = 1
                                Else
                                    triangle38_4.Top = triangle38_1.Top
                                    triangle38_4.Left = triangle38_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg2 = 1 Then
                'JE CHERCHE UN TRIANGLE TABLEAU DROIT
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 And ctrl2.Enabled = False Then
                                couleur1 = "coul" + (Mid(triangle2, 9, 12) + "d")
                                couleur_triangle()
                                ' The piece checked here sits 30 px to the left, against this
                                ' piece's g edge. Its "d" value is therefore paired with
                                ' chiffre1g.
                                If triangle38_4.Left - 30 = ctrl2.Left And triangle38_4.Top = ctrl2.Top Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                        chiffrage()
                                        chiffre3d = chiffred
                                        trd2 = 1
                                    Else
                                        triangle38_4.Top = triangle38_1.Top
                                        triangle38_4.Left = triangle38_1.Left
                                        triangle38_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            If trg2 = 1 Then
                'JE RESTE SUR LA MEME COLONNE
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 And ctrl3.Enabled = False Then
                                couleur1 = "coul" + (Mid(triangle3, 9, 12) + "b")
                                couleur_triangle()
                                If triangle38_4.Top - 53 = ctrl3.Top And triangle38_4.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh2 = 1
                                    Else
                                        triangle38_4.Top = triangle38_1.Top
                                        triangle38_4.Left = triangle38_1.Left
                                        triangle38_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same occupied-slot check, here for a piece placed 30 px left of its
            ' anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 And ctrl4.Enabled = False Then
                            If triangle38_4.Top = ctrl4.Top And triangle38_4.Left = ctrl4.Left And ctrl4.Name <> "triangle38_4" Then
                                triangle38_4.Enabled = True
                                triangle38_4.Top = triangle38_1.Top
                                triangle38_4.Left = triangle38_1.Left
                                triangle38_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    Next
                Next
            Next

            If trg2 = 1 Then

                Dim Form As New calculseul
                Form.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    Form.chiffre1.Text = chiffre2g
                    Form.chiffre2.Text = chiffre1d
                    Form.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        Form.chiffre1.Text = chiffre2g
                        Form.chiffre2.Text = chiffre1d
                    Else
                        Form.chiffre1.Text = chiffre1d
                        Form.chiffre2.Text = chiffre2g
                    End If
                    Form.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Form.chiffre1.Text = chiffre2g
                        Form.chiffre2.Text = chiffre1d
                    Else
                        Form.chiffre1.Text = chiffre1d
                        Form.chiffre2.Text = chiffre2g
                    End If
                    Form.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        Form.chiffre1.Text = chiffre2g
                        Form.chiffre2.Text = chiffre1d
                    Else
                        Form.chiffre1.Text = chiffre1d
                        Form.chiffre2.Text = chiffre2g
                    End If
                    Form.signe1.Text = ":"
                End If

                If trd2 = 1 Then

                    If operation = 1 Then
                        Form.chiffre3.Text = chiffre3d
                        Form.chiffre4.Text = chiffre1g
                        Form.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            Form.chiffre3.Text = chiffre3d
                            Form.chiffre4.Text = chiffre1g
                        Else
                            Form.chiffre3.Text = chiffre1g
                            Form.chiffre4.Text = chiffre3d
                        End If
                        Form.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Form.chiffre3.Text = chiffre3d
                            Form.chiffre4.Text = chiffre1g
                        Else
                            Form.chiffre3.Text = chiffre1g
                            Form.chiffre4.Text = chiffre3d
                        End If
                        Form.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            Form.chiffre3.Text = chiffre3d
                            Form.chiffre4.Text = chiffre1g
                        Else
                            Form.chiffre3.Text = chiffre1g
                            Form.chiffre4.Text = chiffre3d
                        End If
                        Form.signe2.Text = ":"
                    End If

                End If

                If trh2 = 1 Then


                    If operation = 1 Then
                        Form.chiffre5.Text = chiffre4b
                        Form.chiffre6.Text = chiffre1h
                        Form.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            Form.chiffre5.Text = chiffre4b
                            Form.chiffre6.Text = chiffre1h
                        Else
                            Form.chiffre5.Text = chiffre1h
                            Form.chiffre6.Text = chiffre4b
                        End If
                        Form.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Form.chiffre5.Text = chiffre4b
                            Form.chiffre6.Text = chiffre1h
                        Else
                            Form.chiffre5.Text = chiffre1h
                            Form.chiffre6.Text = chiffre4b
                        End If
                        Form.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            Form.chiffre5.Text = chiffre4b
                            Form.chiffre6.Text = chiffre1h
                        Else
                            Form.chiffre5.Text = chiffre1h
                            Form.chiffre6.Text = chiffre4b
                        End If
                        Form.signe3.Text = ":"
                    End If
                End If

                If trd2 = 0 Then

                    Form.chiffre3.Text = "/"
                    Form.chiffre4.Text = "/"
                    Form.resultat2.Text = "/"
                    Form.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    Form.chiffre5.Text = "/"
                    Form.chiffre6.Text = "/"
                    Form.resultat3.Text = "/"
                    Form.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    Form.total.Text = "/"
                    Form.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    Form.m1.Text = nombrechiffre & " x"
                    Form.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        Form.m3.Text = nombrechiffre & " x"
                        Form.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        Form.m5.Text = nombrechiffre & " x"
                        Form.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' This case runs only when neither horizontal case snapped; the anchor is then 53 px
        ' above. An anchor at Top 100 accepts a drop Top of 143 to 163 and snaps it to 153, in the
        ' same column within ±10 px. The anchor's "b" value is paired with chiffre1h.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle _
                        And ctrl.Enabled = False _
                        And triangle38_4.Top < socle1.Top - triangle1_1.Height Then
                            couleur1 = "coul" + (Mid(triangle, 9, 12) + "b")
                            couleur_triangle()
                            If triangle38_4.Top - ctrl.Top - 53 <= 10 And triangle38_4.Top - ctrl.Top - 53 >= -10 _
                            And triangle38_4.Left - ctrl.Left <= 10 And triangle38_4.Left - ctrl.Left >= -10 Then
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                    chiffrage()
                                    chiffre2b = chiffreb
                                    triangle38_4.Top = ctrl.Top + 53
                                    triangle38_4.Left = ctrl.Left
                                    triangle38_4.Enabled = False
                                    trg3 = 1
                                Else
                                    triangle38_4.Top = triangle38_1.Top
                                    triangle38_4.Left = triangle38_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then
                'JE CHERCHE UN TRIANGLE TABLEAU DROIT
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 And ctrl2.Enabled = False Then
                                couleur1 = "coul" + (Mid(triangle2, 9, 12) + "d")
                                couleur_triangle()
                                ' With an upper anchor, a piece 30 px left gives its "d" value,
                                ' paired with chiffre1g. A piece 30 px right gives its "g" value,
                                ' paired with chiffre1d.
                                If triangle38_4.Left - 30 = ctrl2.Left And triangle38_4.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                        chiffrage()
                                        chiffre3d = chiffred
                                        trd3 = 1
                                    Else
                                        triangle38_4.Top = triangle38_1.Top
                                        triangle38_4.Left = triangle38_1.Left
                                        triangle38_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' With an upper anchor, a piece exactly 30 px to the right supplies its "g" value,
            ' paired with chiffre1d in the third row.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 And ctrl3.Enabled = False Then
                                couleur1 = "coul" + (Mid(triangle3, 9, 12) + "g")
                                couleur_triangle()
                                If triangle38_4.Left + 30 = ctrl3.Left And triangle38_4.Top = ctrl3.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                        chiffrage()
                                        chiffre4g = chiffreg
                                        trh3 = 1
                                    Else
                                        triangle38_4.Top = triangle38_1.Top
                                        triangle38_4.Left = triangle38_1.Left
                                        triangle38_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' This is the same occupied-slot check, here for a piece placed 53 px below its
            ' anchor.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 And ctrl4.Enabled = False Then
                            If triangle38_4.Top = ctrl4.Top And triangle38_4.Left = ctrl4.Left And ctrl4.Name <> "triangle38_4" Then
                                triangle38_4.Enabled = True
                                triangle38_4.Top = triangle38_1.Top
                                triangle38_4.Left = triangle38_1.Left
                                triangle38_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then

                Dim Form As New calculseul
                Form.Show()
                Timer2.Enabled = True
                valide.Text = "1"


                If operation = 1 Then
                    Form.chiffre1.Text = chiffre2b
                    Form.chiffre2.Text = chiffre1h
                    Form.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        Form.chiffre1.Text = chiffre2b
                        Form.chiffre2.Text = chiffre1h
                    Else
                        Form.chiffre1.Text = chiffre1h
                        Form.chiffre2.Text = chiffre2b
                    End If
                    Form.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        Form.chiffre1.Text = chiffre2b
                        Form.chiffre2.Text = chiffre1h
                    Else
                        Form.chiffre1.Text = chiffre1h
                        Form.chiffre2.Text = chiffre2b
                    End If
                    Form.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        Form.chiffre1.Text = chiffre2b
                        Form.chiffre2.Text = chiffre1h
                    Else
                        Form.chiffre1.Text = chiffre1h
                        Form.chiffre2.Text = chiffre2b
                    End If
                    Form.signe1.Text = ":"
                End If

                If trd3 = 1 Then

                    If operation = 1 Then
                        Form.chiffre3.Text = chiffre3d
                        Form.chiffre4.Text = chiffre1g
                        Form.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            Form.chiffre3.Text = chiffre3d
                            Form.chiffre4.Text = chiffre1g
                        Else
                            Form.chiffre3.Text = chiffre1g
                            Form.chiffre4.Text = chiffre3d
                        End If
                        Form.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Form.chiffre3.Text = chiffre3d
                            Form.chiffre4.Text = chiffre1g
                        Else
                            Form.chiffre3.Text = chiffre1g
                            Form.chiffre4.Text = chiffre3d
                        End If
                        Form.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            Form.chiffre3.Text = chiffre3d
                            Form.chiffre4.Text = chiffre1g
                        Else
                            Form.chiffre3.Text = chiffre1g
                            Form.chiffre4.Text = chiffre3d
                        End If
                        Form.signe2.Text = ":"
                    End If


                End If

                If trh3 = 1 Then

                    If operation = 1 Then
                        Form.chiffre5.Text = chiffre4g
                        Form.chiffre6.Text = chiffre1d
                        Form.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            Form.chiffre5.Text = chiffre4g
                            Form.chiffre6.Text = chiffre1d
                        Else
                            Form.chiffre5.Text = chiffre1d
                            Form.chiffre6.Text = chiffre4g
                        End If
                        Form.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            Form.chiffre5.Text = chiffre4g
                            Form.chiffre6.Text = chiffre1d
                        Else
                            Form.chiffre5.Text = chiffre1d
                            Form.chiffre6.Text = chiffre4g
                        End If
                        Form.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            Form.chiffre5.Text = chiffre4g
                            Form.chiffre6.Text = chiffre1d
                        Else
                            Form.chiffre5.Text = chiffre1d
                            Form.chiffre6.Text = chiffre4g
                        End If
                        Form.signe3.Text = ":"
                    End If
                End If

                If trd3 = 0 Then

                    Form.chiffre3.Text = "/"
                    Form.chiffre4.Text = "/"
                    Form.resultat2.Text = "/"
                    Form.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    Form.chiffre5.Text = "/"
                    Form.chiffre6.Text = "/"
                    Form.resultat3.Text = "/"
                    Form.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    Form.total.Text = "/"
                    Form.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    Form.m1.Text = nombrechiffre & " x"
                    Form.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        Form.m3.Text = nombrechiffre & " x"
                        Form.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        Form.m5.Text = nombrechiffre & " x"
                        Form.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If

        ' No anchor matched in any of the three cases, so the piece returns to triangle38_1's
        ' spot. Its Enabled state is never changed on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle38_4.Top = triangle38_1.Top
            triangle38_4.Left = triangle38_1.Left

        ElseIf trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' Only successful placements are counted here. Every rejection above leaves through
            ' Exit Sub before this line.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
