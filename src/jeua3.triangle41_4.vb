' Handles the release of the draggable piece triangle41_4 on Panel1. It tries to snap the piece
' next to a disabled triangle and reads digits from the sides that touch it. It then opens a
' calculseul form showing one to three small operations built from those digits. The search runs
' in up to three passes: first with the triangle on the piece's left, then on its right, then
' above it, and each pass runs only if the earlier ones found nothing. Each pass then looks for
' further neighbours at exact offsets. couleur1 and chiffre are set before couleur_triangle and
' chiffrage are called, and couleur, chiffred, chiffreg and chiffreb are read right after. A
' rejected colour or an overlap with another placed piece returns the piece to triangle41_1's
' position and ends the handler early, while an accepted drop raises compteurtriangle.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    Private Sub triangle41_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle41_4.MouseUpEvent
        ' Right button hides this piece and shows triangle41_5 in front, and the handler leaves
        ' here, so the placement tests below do not run.
        If e.button = 2 Then
            triangle41_4.Visible = False
            triangle41_5.Visible = True
            triangle41_5.BringToFront()
            Exit Sub


        End If
        ' Only the left button clears _mouseDown; any button other than the right one still falls
        ' through to the placement tests below.
        If e.button = 1 Then
                _mouseDown = False
        End If

        ' These flags are not declared in this handler, so they keep their values between
        ' releases; clearing them here stops one drop's matches from opening the result form or
        ' raising the counter on the next. The letter g marks the anchor found in a pass, d and h
        ' the two extra neighbours, and the digit 1, 2 or 3 names the pass.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed digits for this piece's three sides; each is paired below with the digit read from
        ' the touching side of a neighbour, for example chiffre1g with the anchor's d side in the
        ' first pass.
        chiffre1g = 5
        chiffre1d = 1
        chiffre1h = 1


        'alignement avec les triangles pour la position de la retenue dans la colonne des unités simples
        For a = 1 To 61 Step 1
            ' Names are rebuilt as "triangle" & a & "_" & b with b = 1, 3, 5, so only odd-suffixed
            ' controls from triangle1_1 to triangle61_5 are tried as anchors; each name costs a
            ' full walk of Panel1.Controls, and names with no matching control are skipped.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must be disabled, and the piece must sit higher than socle1's
                        ' top minus one triangle height; with socle1.Top = 500 and
                        ' triangle1_1.Height = 53, the piece's Top must be less than 447 or no
                        ' anchor is tried.
                        If ctrl.Enabled = False And triangle41_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives coul12_3d; couleur_triangle is called with that
                            ' value in couleur1, and couleur is read right after it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window: both offsets must be within 10 pixels, with the piece
                            ' expected 30 pixels right of the anchor at the same height. For an
                            ' anchor at Left 100, Top 200, a piece dropped at Left 137, Top 195
                            ' gives 137 - 130 = 7 and 195 - 200 = -5, so it snaps.
                            If triangle41_4.Top - ctrl.Top <= 10 And triangle41_4.Top - ctrl.Top >= -10 And triangle41_4.Left - (ctrl.Left + 30) <= 10 And triangle41_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 2 or 4 on the anchor's d side is accepted; any
                                ' other value sends the piece back and ends the handler.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage receives the same coul name through chiffre, and
                                    ' its output chiffred becomes chiffre2d, the first operand of
                                    ' row one.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is moved exactly onto the snap point and disabled;
                                    ' the neighbour searches below compare positions with =, so
                                    ' they depend on this exact placement. The scan keeps going,
                                    ' so a later control in the scan order that passes the same
                                    ' tests overwrites the digit and the position.
                                    triangle41_4.Top = ctrl.Top
                                    triangle41_4.Left = ctrl.Left + 30
                                    triangle41_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejection puts the piece back at triangle41_1's location,
                                    ' and Exit Sub skips both the result form and the counter.
                                    triangle41_4.Top = triangle41_1.Top
                                    triangle41_4.Left = triangle41_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next


        'alignement avec les triangles pour la position de la retenue dans la colonne des dizaines simples
        If trg1 = 1 Then
            ' With the piece placed, look for a second disabled triangle exactly 30 pixels to its
            ' right on the same row; that triangle's g side faces the piece's d side, and its
            ' digit goes to chiffre3g for row two.
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle41_4.Left + 30 = ctrl2.Left And triangle41_4.Top = ctrl2.Top Then
                                    ' Any couleur from 1 to 4 is accepted on this g side; any
                                    ' other value undoes the drop and re-enables the piece before
                                    ' leaving.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle41_4.Top = triangle41_1.Top
                                        triangle41_4.Left = triangle41_1.Left
                                        triangle41_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'alignement avec les triangles pour la position de la retenue dans la colonne des centaines simples
        If trg1 = 1 Then
            ' Third neighbour: a disabled triangle at the same Left exactly 53 pixels above the
            ' piece, read on its b side. Only couleur 1 or 4 is accepted, and the digit lands in
            ' chiffre4b for row three.
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle41_4.Top - 53 = ctrl3.Top And triangle41_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle41_4.Top = triangle41_1.Top
                                        triangle41_4.Left = triangle41_1.Left
                                        triangle41_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'deplacement de la retenue quand une retenue est capturée
        For h = 1 To 61 Step 1
            ' Even suffixes 2, 4 and 6 are scanned here. If a disabled one already sits at exactly
            ' the piece's position, the drop is undone and the handler ends before the result form
            ' opens, even though digits may already have been read above. The name test stops the
            ' piece from matching itself.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle41_4.Top = ctrl4.Top And triangle41_4.Left = ctrl4.Left And ctrl4.Name <> "triangle41_4" Then
                                triangle41_4.Enabled = True
                                triangle41_4.Top = triangle41_1.Top
                                triangle41_4.Left = triangle41_1.Left
                                triangle41_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'ouverture de la page resultatt calculseul avec les chiffres capturés

        If trg1 = 1 Then
            ' A new calculseul form is opened for each accepted first-pass drop. Row one always
            ' pairs chiffre2d with chiffre1g, and rows two and three are filled only when trd1 or
            ' trh1 was set.
            Dim calculseul As New calculseul
            calculseul.Show()
            ' operation picks the sign shown between the operands: 1 is +, 2 is -, 3 is x and 4 is
            ' :.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d

                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction writes the operand that compares greater first, so chiffre2d = 3 and
                ' chiffre1g = 5 show 5 - 3; equal values take the Else order.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal chance, which decides which operand is written first.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same greater-first rule as subtraction, so the first operand
                ' is never the smaller of the two.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If
            ' Row two pairs the right-hand neighbour's g digit with chiffre1d, using the same sign
            ' and ordering rules as row one.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = ":"
                End If
            End If

            ' Row three pairs chiffre4b, from the triangle above, with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4b
                    calculseul.chiffre6.Text = chiffre1h
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If

                    calculseul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" in its operands and result, and its result box is
            ' disabled.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If
            ' When both extra rows are missing, the total is blanked and disabled as well, leaving
            ' row one alone.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled operand gets a multiplier label, so
            ' nombrechiffre = 3 shows "3 x"; labels m3 to m6 follow the same flags as their rows.
            If chiffremultiple = 1 Then
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' si il n'y avait pas de tri,angle à gauche, vérifier à droite

        If trg1 = 0 Then
            ' Second pass, run only when no first-pass anchor was found. It uses the same scan,
            ' but the piece is expected 30 pixels left of the anchor, and the anchor's g side is
            ' read with couleur 1 to 4 accepted. gauche is set to 1 in this pass and nowhere else
            ' in this handler.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle41_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' An anchor at Left 100 has its snap point at Left 70, so a piece
                                ' at Left 62 (offset -8) that is also within 10 pixels vertically
                                ' snaps to Left 70 and the anchor's Top.
                                If triangle41_4.Top - ctrl.Top <= 10 And triangle41_4.Top - ctrl.Top >= -10 And triangle41_4.Left - (ctrl.Left - 30) <= 10 And triangle41_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle41_4.Top = ctrl.Top
                                        triangle41_4.Left = ctrl.Left - 30
                                        triangle41_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle41_4.Top = triangle41_1.Top
                                        triangle41_4.Left = triangle41_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Neighbour on the piece's left: a disabled triangle exactly 30 pixels left on the
            ' same row, read on its d side with only couleur 2 or 4 accepted; its digit becomes
            ' chiffre3d for row two.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle41_4.Left - 30 = ctrl2.Left And triangle41_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle41_4.Top = triangle41_1.Top
                                            triangle41_4.Left = triangle41_1.Left
                                            triangle41_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Triangle directly above, 53 pixels up at the same Left, read as in the first pass;
            ' this pass writes to the same chiffre4b field.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle41_4.Top - 53 = ctrl3.Top And triangle41_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle41_4.Top = triangle41_1.Top
                                            triangle41_4.Left = triangle41_1.Left
                                            triangle41_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Same overlap test as in the first pass, now against the piece's second-pass
            ' position.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle41_4.Top = ctrl4.Top And triangle41_4.Left = ctrl4.Left And ctrl4.Name <> "triangle41_4" Then
                                    triangle41_4.Enabled = True
                                    triangle41_4.Top = triangle41_1.Top
                                    triangle41_4.Left = triangle41_1.Left
                                    triangle41_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'ouverture de la page resultatt calculseul avec les chiffres capturés

            If trg2 = 1 Then
                ' Row one pairs the anchor's g digit chiffre2g with chiffre1d, and row two pairs
                ' chiffre3d with chiffre1g, the mirror of the first pass.
                Dim calculseul As New calculseul
                calculseul.Show()

                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction and division again write the operand that compares greater
                    ' first, while multiplication picks the order at random.
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If

                ' Row three is built exactly as in the first pass, chiffre4b with chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are blanked and their result boxes disabled, as in the first pass.
                If trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False

                End If
                If trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' si il n'y avait pas de triangle, ni a gauche ni à droite, vérifier en haut

        If trg1 = 0 And trg2 = 0 Then
            ' Third pass, run only when neither side anchor was found: the piece must sit about 53
            ' pixels below an anchor at the same Left, and the anchor's b side is read with only
            ' couleur 1 or 4 accepted.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle41_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' An anchor at Top 200, Left 100 expects the piece near Top 253; a
                                ' drop at Top 260, Left 95 gives 260 - 200 - 53 = 7 and 95 - 100 =
                                ' -5, so the piece snaps to Top 253, Left 100.
                                If triangle41_4.Top - ctrl.Top - 53 <= 10 And triangle41_4.Top - ctrl.Top - 53 >= -10 And triangle41_4.Left - ctrl.Left <= 10 And triangle41_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle41_4.Top = ctrl.Top + 53
                                        triangle41_4.Left = ctrl.Left
                                        triangle41_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle41_4.Top = triangle41_1.Top
                                        triangle41_4.Left = triangle41_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Neighbour 30 pixels left of the placed piece, read on its d side into chiffre3d for
            ' row two.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle41_4.Left - 30 = ctrl2.Left And triangle41_4.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle41_4.Top = triangle41_1.Top
                                            triangle41_4.Left = triangle41_1.Left
                                            triangle41_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Neighbour 30 pixels right, read on its g side into chiffre4g; in this pass row three
            ' uses this right-hand digit instead of a triangle above.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle41_4.Left + 30 = ctrl3.Left And triangle41_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle41_4.Top = triangle41_1.Top
                                            triangle41_4.Left = triangle41_1.Left
                                            triangle41_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Overlap test against the third-pass position; a hit undoes the drop before the form
            ' opens.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle41_4.Top = ctrl4.Top And triangle41_4.Left = ctrl4.Left And ctrl4.Name <> "triangle41_4" Then
                                    triangle41_4.Enabled = True
                                    triangle41_4.Top = triangle41_1.Top
                                    triangle41_4.Left = triangle41_1.Left
                                    triangle41_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'ouverture de la page resultatt calculseul avec les chiffres capturés


            If trg3 = 1 Then
                ' Row one pairs chiffre2b with chiffre1h, row two chiffre3d with chiffre1g, and
                ' row three chiffre4g with chiffre1d; sign and order follow operation as before.
                Dim calculseul As New calculseul
                calculseul.Show()
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2b
                    calculseul.chiffre2.Text = chiffre1h
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If

                    calculseul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = ":"
                End If
                ' Row two appears only if a left neighbour was found in this pass.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"
                    End If
                End If
                ' Row three appears only if a right neighbour was found in this pass.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4g
                        calculseul.chiffre6.Text = chiffre1d
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If

                        calculseul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = ":"
                    End If

                End If

                ' Rows without a neighbour are blanked as in the other passes.
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False

                End If
                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False

                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If

        ' No pass found an anchor, so the piece returns to triangle41_1's location. Drops that
        ' found an anchor but failed a colour test or overlapped another piece have already left
        ' the handler and never reach this line.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle41_4.Top = triangle41_1.Top
            triangle41_4.Left = triangle41_1.Left
        End If
        ' Each accepted drop adds one to compteurtriangle and shows the new count in the compteur
        ' label; this happens after the result form has been opened.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
