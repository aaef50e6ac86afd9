' Handles the release of the draggable piece triangle5_6 on the form seul. A right click swaps it
' for triangle5_1; a left release tries to fix it next to an already fixed piece, which is any
' odd-numbered control in Panel1 with Enabled = False. It tries three placements in order: right
' of such a piece, left of one, then directly under one. Each snap checks the touching edge codes
' through couleur_triangle and reads edge numbers through chiffrage. Then it checks two more sides
' and refuses overlap with any fixed even-numbered piece. A wrong code or an overlap sends the
' piece back to triangle5_1's position; an accepted drop opens a calculseul form with up to three
' operand pairs and raises the placement counter.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' A left release ends in one of two ways: the piece snaps to an exact offset from a fixed
    ''' piece, or it goes back to triangle5_1's Top and Left. The nine tr* flags are cleared at the
    ''' start of every release, so no flag from an earlier drop affects these checks.
    ''' </summary>
    Private Sub triangle5_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle5_6.MouseUpEvent
        ' A right click swaps this piece for its twin triangle5_1. The drop checks below do not run
        ' for triangle5_6.
        If e.button = 2 Then
            ' No position is copied between the twins here, so triangle5_1 reappears wherever it
            ' already was.
            triangle5_6.Visible = False
            triangle5_1.Visible = True
            triangle5_1.BringToFront()
            Exit Sub

        End If
        ' Only the left button clears _mouseDown. A button other than 1 or 2 still runs the drop
        ' checks below, with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        trg1 = 0      'identification triangle droite ou gauche ou haut encore collé
        trd1 = 0
        trh1 = 0

        ' Each group of three flags belongs to one placement: set 1 snaps right of a piece, set 2
        ' left of one, set 3 under one. In each set, trg marks the anchor and trd and trh mark the
        ' two extra neighbours found around the snapped piece.
        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the edge numbers of triangle5_6 itself. chiffre1g is paired with a neighbour
        ' on its left, chiffre1d with one on its right, and chiffre1h with the piece 53 px above,
        ' as the operand rows built below show.
        chiffre1g = 8
        chiffre1d = 7
        chiffre1h = 6


        ' First placement: find a fixed piece that this one can sit against on the right. Names
        ' run from triangle1_1 to triangle61_5 with odd suffixes only, so triangle5_6 itself is
        ' never a candidate here.
        For a = 1 To 61

            For b = 1 To 5 Step 2


                triangle = "triangle" & a & "_" & b


                ' Each built name is compared with every control in Panel1. A name with no
                ' matching control is simply skipped.
                For Each Ctrl In Panel1.Controls
                    If Ctrl.Name = triangle Then


                        ' Only fixed pieces can be anchors, and the drop must be more than one
                        ' piece height above the base. For example, with socle1.Top = 500 and
                        ' triangle1_1.Height = 53, triangle5_6.Top must be under 447.
                        If Ctrl.Enabled = False And triangle5_6.Top < socle1.Top - triangle1_1.Height Then ' il faut que le triangle soit arreté à quelque part 
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives the key coul12_3d. The d suffix names the
                            ' candidate's edge that faces a piece on its right.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            ' couleur_triangle runs for every fixed candidate, but the couleur it
                            ' leaves is only tested when the distance check below passes.
                            couleur_triangle()
                            ' This is a ±10 px window around the spot 30 px right of the
                            ' candidate. A candidate at Left 100, Top 200 and a drop at Left 135,
                            ' Top 195 give offsets 5 and -5, so the drop matches and the piece
                            ' snaps to Left 130, Top 200.
                            If triangle5_6.Top - Ctrl.Top <= 10 And triangle5_6.Top - Ctrl.Top >= -10 And (triangle5_6.Left - (Ctrl.Left + 30)) <= 10 And triangle5_6.Left - (Ctrl.Left + 30) >= -10 Then
                                ' Across this handler, code 4 passes every edge test, while 1, 2
                                ' and 3 each pass only for one suffix: g, d and b in that order.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage runs on the same key placed in chiffre, and its
                                    ' result is taken from chiffred. That value later forms row 1
                                    ' together with chiffre1g.
                                    chiffre2d = chiffred

                                    ' The exact snap is needed because the neighbour and overlap
                                    ' checks that follow compare positions with = and no
                                    ' tolerance.
                                    triangle5_6.Top = Ctrl.Top
                                    triangle5_6.Left = Ctrl.Left + 30
                                    ' Disabling marks triangle5_6 as fixed, which is the same test
                                    ' used to find anchors. The scan still continues, so a later
                                    ' candidate in range is tested against the snapped position.
                                    triangle5_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong edge code sends the piece back and ends the handler
                                    ' before any form opens or the counter moves.
                                    triangle5_6.Top = triangle5_1.Top
                                    triangle5_6.Left = triangle5_1.Left
                                    Exit Sub

                                End If ' fin couleur 2 ou 4
                            End If ' fin distance
                        End If 'fin enabled
                    End If
                Next

            Next b
        Next a

        ' Right-neighbour check, run only once an anchor was found. It looks for a fixed odd piece
        ' exactly 30 px to the right on the same Top.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then


                                ' The g key is the candidate's edge that faces a piece on its
                                ' left, which is where triangle5_6 now sits.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"


                                couleur_triangle()
                                ' This comparison is exact, so it depends on the snap made in the
                                ' anchoring pass.
                                If triangle5_6.Left + 30 = ctrl2.Left And triangle5_6.Top = ctrl2.Top Then
                                    ' A neighbour that is present but whose code is not 1 or 4
                                    ' cancels the whole drop, including the anchor already
                                    ' accepted.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is later paired with chiffre1d in row 2.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle5_6.Top = triangle5_1.Top
                                        triangle5_6.Left = triangle5_1.Left
                                        ' Enabled is restored because the anchoring pass disabled
                                        ' the piece when it snapped.
                                        triangle5_6.Enabled = True

                                        Exit Sub
                                    End If
                                End If


                            End If
                        End If
                    Next
                Next d
            Next c
        End If

        ' Upper-neighbour check: a fixed odd piece with the same Left and a Top exactly 53 px
        ' smaller, read through its b key. For example, a piece snapped at Top 253, Left 130 has
        ' its upper neighbour at Top 200, Left 130.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle5_6.Top - 53 = ctrl3.Top And triangle5_6.Left = ctrl3.Left Then
                                    ' Only codes 3 or 4 fit the bottom edge of the piece above.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is later paired with chiffre1h in row 3.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle5_6.Top = triangle5_1.Top
                                        triangle5_6.Left = triangle5_1.Left
                                        triangle5_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next g
            Next f
        End If
        ' Overlap guard: a fixed even-numbered piece at exactly the same Top and Left refuses the
        ' drop. The name test is needed because triangle5_6 has an even suffix and is itself
        ' disabled after snapping.
        For h = 1 To 61

            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle5_6.Top = ctrl4.Top And triangle5_6.Left = ctrl4.Left And ctrl4.Name <> "triangle5_6" Then

                                triangle5_6.Enabled = True
                                triangle5_6.Top = triangle5_1.Top
                                triangle5_6.Left = triangle5_1.Left

                                triangle5_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next i
        Next h

        ' An accepted first placement opens a new calculseul form, starts Timer2 and sets valide
        ' to "1". Row 1 (chiffre1, chiffre2, signe1) always holds the anchor pair; rows 2 and 3
        ' hold the optional neighbours.
        If trg1 = 1 Then
            Dim opeg As New calculseul
            opeg.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation selects the sign: 1 gives +, 2 gives -, 3 gives x and 4 gives :. For + the
            ' anchor's number always comes first.
            If operation = 1 Then
                opeg.chiffre1.Text = chiffre2d

                opeg.chiffre2.Text = chiffre1g
                opeg.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For - and : whichever value compares greater goes first. With chiffre2d = 3 and
                ' chiffre1g = 8, row 1 reads 8 - 3. A tie falls to the Else branch, which puts
                ' chiffre1g first.
                If chiffre2d > chiffre1g Then
                    opeg.chiffre1.Text = chiffre2d
                    opeg.chiffre2.Text = chiffre1g
                Else

                    opeg.chiffre1.Text = chiffre1g
                    opeg.chiffre2.Text = chiffre2d
                End If
                opeg.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer on each call.
                Randomize()
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2. It only decides
                ' the order of the two factors, not their values.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    opeg.chiffre1.Text = chiffre2d
                    opeg.chiffre2.Text = chiffre1g
                Else
                    opeg.chiffre1.Text = chiffre1g
                    opeg.chiffre2.Text = chiffre2d

                End If

                opeg.signe1.Text = "x"

            ElseIf operation = 4 Then

                If chiffre2d > chiffre1g Then
                    opeg.chiffre1.Text = chiffre2d
                    opeg.chiffre2.Text = chiffre1g
                Else

                    opeg.chiffre1.Text = chiffre1g
                    opeg.chiffre2.Text = chiffre2d
                End If
                opeg.signe1.Text = ":"


            End If

            ' Row 2 pairs the right neighbour's chiffre3g with chiffre1d, using the same ordering
            ' rule for each operation as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    opeg.chiffre3.Text = chiffre3g
                    opeg.chiffre4.Text = chiffre1d
                    opeg.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        opeg.chiffre3.Text = chiffre3g
                        opeg.chiffre4.Text = chiffre1d
                    Else
                        opeg.chiffre3.Text = chiffre1d
                        opeg.chiffre4.Text = chiffre3g
                    End If
                    opeg.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        opeg.chiffre3.Text = chiffre3g
                        opeg.chiffre4.Text = chiffre1d

                    Else
                        opeg.chiffre3.Text = chiffre1d
                        opeg.chiffre4.Text = chiffre3g

                    End If
                    opeg.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        opeg.chiffre3.Text = chiffre3g
                        opeg.chiffre4.Text = chiffre1d
                    Else
                        opeg.chiffre3.Text = chiffre1d
                        opeg.chiffre4.Text = chiffre3g

                    End If
                    opeg.signe2.Text = ":"


                End If
            End If
            ' Row 3 pairs the upper neighbour's chiffre4b with chiffre1h, with the same ordering
            ' rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    opeg.chiffre5.Text = chiffre4b
                    opeg.chiffre6.Text = chiffre1h
                    opeg.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        opeg.chiffre5.Text = chiffre4b
                        opeg.chiffre6.Text = chiffre1h
                    Else
                        opeg.chiffre5.Text = chiffre1h
                        opeg.chiffre6.Text = chiffre4b
                    End If
                    opeg.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        opeg.chiffre5.Text = chiffre4b
                        opeg.chiffre6.Text = chiffre1h

                    Else
                        opeg.chiffre5.Text = chiffre1h
                        opeg.chiffre6.Text = chiffre4b

                    End If
                    opeg.signe3.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        opeg.chiffre5.Text = chiffre4b
                        opeg.chiffre6.Text = chiffre1h
                    Else
                        opeg.chiffre5.Text = chiffre1h
                        opeg.chiffre6.Text = chiffre4b

                    End If
                    opeg.signe3.Text = ":"
                End If
            End If


            ' A row with no neighbour is filled with "/" and its answer box is disabled, so only
            ' the rows that exist can be answered.
            If trd1 = 0 Then
                opeg.chiffre3.Text = "/"
                opeg.chiffre4.Text = "/"
                opeg.resultat2.Text = "/"
                opeg.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                opeg.chiffre5.Text = "/"
                opeg.chiffre6.Text = "/"
                opeg.resultat3.Text = "/"
                opeg.resultat3.Enabled = False
            End If
            ' total is disabled only when row 1 stands alone.
            If trd1 = 0 And trh1 = 0 Then
                opeg.total.Text = "/"
                opeg.total.Enabled = False
            End If

            ' When chiffremultiple is 1, the operand labels of each present row show nombrechiffre
            ' followed by " x". Row 1 always gets them; rows 2 and 3 get them only when their
            ' neighbour flag is set.
            If chiffremultiple = 1 Then
                opeg.m1.Text = nombrechiffre & " x"
                opeg.m2.Text = nombrechiffre & " x"


                If trd1 = 1 Then
                    opeg.m3.Text = nombrechiffre & " x"
                    opeg.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    opeg.m5.Text = nombrechiffre & " x"
                    opeg.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second placement, tried only when the first found no anchor: the piece sits against the
        ' left side of a fixed odd piece.
        If trg1 = 0 Then
            For a = 1 To 61

                For b = 1 To 5 Step 2


                    triangle = "triangle" & a & "_" & b


                    For Each Ctrl In Panel1.Controls
                        If Ctrl.Name = triangle Then


                            If Ctrl.Enabled = False And triangle5_6.Top < socle1.Top - triangle1_1.Height Then ' il faut que le triangle soit arreté à quelque part 

                                ' The g key is the candidate's edge facing a piece on its left; it
                                ' is accepted with code 1 or 4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"


                                couleur_triangle()
                                ' Same ±10 px window, now centred 30 px left of the candidate. A
                                ' candidate at Left 100 and a drop at Left 65 give 65 - 70 = -5,
                                ' so the piece snaps to Left 70.
                                If triangle5_6.Top - Ctrl.Top <= 10 And triangle5_6.Top - Ctrl.Top >= -10 And (triangle5_6.Left - (Ctrl.Left - 30)) <= 10 And triangle5_6.Left - (Ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g forms row 1 with chiffre1d, since the anchor
                                        ' lies on this piece's right.
                                        chiffre2g = chiffreg

                                        triangle5_6.Top = Ctrl.Top
                                        triangle5_6.Left = Ctrl.Left - 30
                                        triangle5_6.Enabled = False

                                        ' gauche is set only by this placement and is not cleared
                                        ' at the start of the handler.
                                        trg2 = 1
                                        gauche = 1


                                    Else
                                        triangle5_6.Top = triangle5_1.Top
                                        triangle5_6.Left = triangle5_1.Left
                                        Exit Sub
                                    End If ' fin des couleurs

                                End If
                            End If
                        End If
                    Next

                Next b
            Next a

            ' Left-neighbour check: a fixed odd piece exactly 30 px further left on the same Top,
            ' read through its d key and accepted with code 2 or 4.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"


                                    couleur_triangle()
                                    If triangle5_6.Left - 30 = ctrl2.Left And triangle5_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' chiffre3d is later paired with chiffre1g in row 2.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle5_6.Top = triangle5_1.Top
                                            triangle5_6.Left = triangle5_1.Left
                                            triangle5_6.Enabled = True
                                            Exit Sub

                                        End If
                                    End If


                                End If
                            End If
                        Next
                    Next d
                Next c
            End If

            ' Upper-neighbour check, the same as in the first placement: Top 53 px smaller, same
            ' Left, b key, code 3 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle5_6.Top - 53 = ctrl3.Top And triangle5_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle5_6.Top = triangle5_1.Top
                                            triangle5_6.Left = triangle5_1.Left
                                            triangle5_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next g
                Next f
            End If

            ' This guard runs whenever the first placement failed, even if this one did not snap
            ' either. A piece that lands exactly on a fixed even piece is then still sent back,
            ' and the third placement never runs.
            For h = 1 To 61

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If (triangle5_6.Top = ctrl4.Top And triangle5_6.Left = ctrl4.Left And ctrl4.Name <> "triangle5_6") Then
                                    triangle5_6.Enabled = True
                                    triangle5_6.Top = triangle5_1.Top
                                    triangle5_6.Left = triangle5_1.Left
                                    triangle5_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h


            ' Row 1 pairs the anchor's chiffre2g with chiffre1d, row 2 the left neighbour's
            ' chiffre3d with chiffre1g, and row 3 the upper neighbour's chiffre4b with chiffre1h.
            If trg2 = 1 Then

                Dim opeg As New calculseul
                opeg.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    opeg.chiffre1.Text = chiffre2g
                    opeg.chiffre2.Text = chiffre1d
                    opeg.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With operation 2 or 4, chiffre2g = 2 and chiffre1d = 7, row 1 puts 7 first,
                    ' for example 7 : 2.
                    If chiffre2g > chiffre1d Then
                        opeg.chiffre1.Text = chiffre2g
                        opeg.chiffre2.Text = chiffre1d
                    Else
                        opeg.chiffre1.Text = chiffre1d
                        opeg.chiffre2.Text = chiffre2g
                    End If
                    opeg.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        opeg.chiffre1.Text = chiffre2g
                        opeg.chiffre2.Text = chiffre1d
                    Else
                        opeg.chiffre1.Text = chiffre1d
                        opeg.chiffre2.Text = chiffre2g
                    End If
                    opeg.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        opeg.chiffre1.Text = chiffre2g
                        opeg.chiffre2.Text = chiffre1d
                    Else
                        opeg.chiffre1.Text = chiffre1d
                        opeg.chiffre2.Text = chiffre2g

                    End If
                    opeg.signe1.Text = ":"


                End If
                ' Row 2 exists only when a left neighbour was found.
                If trd2 = 1 Then
                    If operation = 1 Then
                        opeg.chiffre3.Text = chiffre3d
                        opeg.chiffre4.Text = chiffre1g
                        opeg.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            opeg.chiffre3.Text = chiffre3d
                            opeg.chiffre4.Text = chiffre1g
                        Else
                            opeg.chiffre3.Text = chiffre1g
                            opeg.chiffre4.Text = chiffre3d
                        End If
                        opeg.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            opeg.chiffre3.Text = chiffre3d
                            opeg.chiffre4.Text = chiffre1g
                        Else
                            opeg.chiffre3.Text = chiffre1g
                            opeg.chiffre4.Text = chiffre3d
                        End If
                        opeg.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            opeg.chiffre3.Text = chiffre3d
                            opeg.chiffre4.Text = chiffre1g
                        Else
                            opeg.chiffre3.Text = chiffre1g
                            opeg.chiffre4.Text = chiffre3d

                        End If
                        opeg.signe2.Text = ":"


                    End If
                End If
                ' Row 3 is built exactly as in the first placement, from chiffre4b and chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        opeg.chiffre5.Text = chiffre4b
                        opeg.chiffre6.Text = chiffre1h
                        opeg.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            opeg.chiffre5.Text = chiffre4b
                            opeg.chiffre6.Text = chiffre1h
                        Else
                            opeg.chiffre5.Text = chiffre1h
                            opeg.chiffre6.Text = chiffre4b
                        End If
                        opeg.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            opeg.chiffre5.Text = chiffre4b
                            opeg.chiffre6.Text = chiffre1h
                        Else
                            opeg.chiffre5.Text = chiffre1h
                            opeg.chiffre6.Text = chiffre4b
                        End If
                        opeg.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            opeg.chiffre5.Text = chiffre4b
                            opeg.chiffre6.Text = chiffre1h
                        Else
                            opeg.chiffre5.Text = chiffre1h
                            opeg.chiffre6.Text = chiffre4b

                        End If
                        opeg.signe3.Text = ":"
                    End If
                End If


                ' Rows without a neighbour are blanked the same way as in the first placement.
                If trd2 = 0 Then
                    opeg.chiffre3.Text = "/"
                    opeg.chiffre4.Text = "/"
                    opeg.resultat2.Text = "/"
                    opeg.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    opeg.chiffre5.Text = "/"
                    opeg.chiffre6.Text = "/"
                    opeg.resultat3.Text = "/"
                    opeg.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    opeg.total.Text = "/"
                    opeg.total.Enabled = False
                End If
                ' The labels follow the same rule as in the first placement, keyed on trd2 and
                ' trh2.
                If chiffremultiple = 1 Then
                    opeg.m1.Text = nombrechiffre & " x"
                    opeg.m2.Text = nombrechiffre & " x"


                    If trd2 = 1 Then
                        opeg.m3.Text = nombrechiffre & " x"
                        opeg.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        opeg.m5.Text = nombrechiffre & " x"
                        opeg.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' Third placement, tried only when neither side placement matched: the piece goes directly
        ' under a fixed odd piece, 53 px lower with the same Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61

                For b = 1 To 5 Step 2


                    triangle = "triangle" & a & "_" & b


                    For Each Ctrl In Panel1.Controls
                        If Ctrl.Name = triangle Then


                            If Ctrl.Enabled = False And triangle5_6.Top < socle1.Top - triangle1_1.Height Then ' il faut que le triangle soit arreté à quelque part 

                                ' The b key is the candidate's bottom edge, accepted with code 3
                                ' or 4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"


                                couleur_triangle()
                                ' The vertical offset is measured from Ctrl.Top + 53. A candidate
                                ' at Top 200 and a drop at Top 258 give 258 - 200 - 53 = 5, which
                                ' is inside the window, so the piece snaps to Top 253.
                                If triangle5_6.Top - Ctrl.Top - 53 <= 10 And triangle5_6.Top - Ctrl.Top - 53 >= -10 And (triangle5_6.Left - Ctrl.Left) <= 10 And triangle5_6.Left - Ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle5_6.Top = Ctrl.Top + 53
                                        triangle5_6.Left = Ctrl.Left
                                        triangle5_6.Enabled = False

                                        ' No upper check follows for this placement, because the
                                        ' anchor is itself the piece above.
                                        trg3 = 1
                                    Else
                                        triangle5_6.Top = triangle5_1.Top
                                        triangle5_6.Left = triangle5_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next b
            Next a

            ' Left-neighbour check via the d key, code 2 or 4; the result is stored in chiffre3d
            ' and flagged with trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"


                                    couleur_triangle()
                                    If triangle5_6.Left - 30 = ctrl2.Left And triangle5_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle5_6.Top = triangle5_1.Top
                                            triangle5_6.Left = triangle5_1.Left
                                            triangle5_6.Enabled = True
                                            Exit Sub

                                        End If
                                    End If


                                End If
                            End If
                        Next
                    Next d
                Next c
            End If

            ' Right-neighbour check via the g key, code 1 or 4. In this placement trh3 flags the
            ' right side, not a piece above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()
                                    If triangle5_6.Left + 30 = ctrl3.Left And triangle5_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' chiffre4g is later paired with chiffre1d in row 3.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle5_6.Top = triangle5_1.Top
                                            triangle5_6.Left = triangle5_1.Left
                                            triangle5_6.Enabled = True
                                            Exit Sub
                                        End If


                                    End If


                                End If
                            End If
                        Next
                    Next g
                Next f
            End If

            ' This guard runs whenever both side placements found nothing, whether or not this
            ' placement snapped.
            For h = 1 To 61

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle5_6.Top = ctrl4.Top And triangle5_6.Left = ctrl4.Left And ctrl4.Name <> "triangle5_6" Then

                                    triangle5_6.Enabled = True
                                    triangle5_6.Top = triangle5_1.Top
                                    triangle5_6.Left = triangle5_1.Left
                                    triangle5_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next i
            Next h


            ' Row 1 pairs the anchor's bottom number chiffre2b with chiffre1h, row 2 chiffre3d
            ' with chiffre1g, and row 3 chiffre4g with chiffre1d.
            If trg3 = 1 Then

                Dim opeg As New calculseul
                opeg.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    opeg.chiffre1.Text = chiffre2b
                    opeg.chiffre2.Text = chiffre1h
                    opeg.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        opeg.chiffre1.Text = chiffre2b
                        opeg.chiffre2.Text = chiffre1h
                    Else
                        opeg.chiffre1.Text = chiffre1h
                        opeg.chiffre2.Text = chiffre2b
                    End If
                    opeg.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        opeg.chiffre1.Text = chiffre2b
                        opeg.chiffre2.Text = chiffre1h
                    Else
                        opeg.chiffre1.Text = chiffre1h
                        opeg.chiffre2.Text = chiffre2b
                    End If
                    opeg.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        opeg.chiffre1.Text = chiffre2b
                        opeg.chiffre2.Text = chiffre1h
                    Else
                        opeg.chiffre1.Text = chiffre1h
                        opeg.chiffre2.Text = chiffre2b

                    End If
                    opeg.signe1.Text = ":"
                End If


                If trd3 = 1 Then
                    If operation = 1 Then
                        opeg.chiffre3.Text = chiffre3d
                        opeg.chiffre4.Text = chiffre1g
                        opeg.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            opeg.chiffre3.Text = chiffre3d
                            opeg.chiffre4.Text = chiffre1g
                        Else
                            opeg.chiffre3.Text = chiffre1g
                            opeg.chiffre4.Text = chiffre3d
                        End If
                        opeg.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            opeg.chiffre3.Text = chiffre3d
                            opeg.chiffre4.Text = chiffre1g
                        Else
                            opeg.chiffre3.Text = chiffre1g
                            opeg.chiffre4.Text = chiffre3d
                        End If
                        opeg.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            opeg.chiffre3.Text = chiffre3d
                            opeg.chiffre4.Text = chiffre1g
                        Else
                            opeg.chiffre3.Text = chiffre1g
                            opeg.chiffre4.Text = chiffre3d

                        End If
                        opeg.signe2.Text = ":"


                    End If
                End If


                If trh3 = 1 Then
                    If operation = 1 Then
                        opeg.chiffre5.Text = chiffre4g
                        opeg.chiffre6.Text = chiffre1d
                        opeg.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        ' With chiffre4g = 5 and chiffre1d = 7, row 3 reads 7 - 5 for operation 2
                        ' and 7 : 5 for operation 4.
                        If chiffre4g > chiffre1d Then
                            opeg.chiffre5.Text = chiffre4g
                            opeg.chiffre6.Text = chiffre1d
                        Else
                            opeg.chiffre5.Text = chiffre1d
                            opeg.chiffre6.Text = chiffre4g
                        End If
                        opeg.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            opeg.chiffre5.Text = chiffre4g
                            opeg.chiffre6.Text = chiffre1d
                        Else
                            opeg.chiffre5.Text = chiffre1d
                            opeg.chiffre6.Text = chiffre4g
                        End If
                        opeg.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            opeg.chiffre5.Text = chiffre4g
                            opeg.chiffre6.Text = chiffre1d
                        Else
                            opeg.chiffre5.Text = chiffre1d
                            opeg.chiffre6.Text = chiffre4g

                        End If
                        opeg.signe3.Text = ":"
                    End If
                End If


                ' Missing neighbours are blanked and their answer boxes disabled, as in the other
                ' placements.
                If trd3 = 0 Then
                    opeg.chiffre3.Text = "/"
                    opeg.chiffre4.Text = "/"
                    opeg.resultat2.Text = "/"
                    opeg.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    opeg.chiffre5.Text = "/"
                    opeg.chiffre6.Text = "/"
                    opeg.resultat3.Text = "/"
                    opeg.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    opeg.total.Text = "/"
                    opeg.total.Enabled = False
                End If
                ' Labels follow the same rule again, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    opeg.m1.Text = nombrechiffre & " x"
                    opeg.m2.Text = nombrechiffre & " x"


                    If trd3 = 1 Then
                        opeg.m3.Text = nombrechiffre & " x"
                        opeg.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        opeg.m5.Text = nombrechiffre & " x"
                        opeg.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' No anchor in any of the three placements: the piece goes back, no form opens and nothing
        ' is counted.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle5_6.Top = triangle5_1.Top
            triangle5_6.Left = triangle5_1.Left
        End If
        ' At most one anchor flag can be 1, since each later placement runs only while the earlier
        ' flags are 0. So compteurtriangle rises by exactly one for each accepted drop.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If


    End Sub 'triangle5_6_MouseUp

End Class
