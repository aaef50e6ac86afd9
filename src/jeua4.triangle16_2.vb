' Handles a mouse release on the puzzle piece triangle16_2 inside Panel1. A button-2 release swaps
' the piece for triangle16_3. Otherwise the handler tries to dock the piece against an already
' placed, disabled piece, first to the right of a candidate, then to its left, then below it. Each
' try reads a colour code through couleur_triangle and a number through chiffrage, using "coul"
' names built from the candidate's name. Once the piece is docked, exact-position checks look for
' further neighbours and reject overlaps; on success one calculseul form is filled with one to
' three operations between this piece's fixed numbers and its neighbours' numbers. A refused
' colour, an overlap or finding no anchor sends the piece back to the position of triangle16_1,
' and each successful docking raises the compteur count.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Everything here goes through fields declared outside this method, such as couleur, chiffre,
    ''' the loop counters and the flags, so each call to couleur_triangle or chiffrage in between
    ''' can overwrite the values the next test reads.
    ''' </summary>
    Private Sub triangle16_2_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle16_2.MouseUpEvent
        ' Button 2 swaps the visible control to triangle16_3. The placement checks below do not run
        ' afterwards for triangle16_2.
        If e.button = 2 Then
            'L'extremité droite est en haut
            triangle16_2.Visible = False
            triangle16_3.Visible = True
            ' BringToFront puts triangle16_3 above any piece that overlaps it in the panel.
            triangle16_3.BringToFront()
            Exit Sub
        End If
        ' Only a button-1 release clears _mouseDown; a release with any button other than 2 still
        ' runs all the placement checks below.
        If e.button = 1 Then _mouseDown = False
        ' The nine flags record, for each docking path, whether an anchor (trg1, trg2, trg3), a
        ' side neighbour (trd1 to trd3) and a third neighbour (trh1 to trh3) were found; they are
        ' reset on every release so no earlier drop leaks into this one.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These three numbers are fixed for triangle16_2 and pair with neighbours' numbers in the
        ' calculseul rows: chiffre1g with a piece on its left, chiffre1d with a piece on its
        ' right, chiffre1h with a piece above it.
        chiffre1g = 5
        chiffre1d = 8
        chiffre1h = 2
        ' First docking path: a runs from 1 to 61 and b takes 1, 3 and 5 (the loop stops when b
        ' reaches 7), building candidate names such as triangle12_3; each name costs a full scan
        ' of Panel1.Controls, and only a control with exactly that name is examined.
        a = 1
        Do
            b = 1
            Do
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed anchors, and docking is refused
                        ' unless triangle16_2 is more than one piece height above socle1; with
                        ' socle1.Top = 400 and triangle1_1.Height = 60, Top must be under 340.
                        If ctrl.Enabled = False And triangle16_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-character prefix triangle and keeps
                            ' the rest, because the length 12 only caps it: triangle7_3 gives
                            ' coul7_3d. The d suffix is used because triangle16_2 would sit to the
                            ' right of this candidate.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is tested right after this call, so the code for couleur1 is
                            ' taken from that shared field; the call runs for every disabled
                            ' candidate, even ones too far away to match.
                            couleur_triangle()
                            ' The tolerance is 10 pixels each way around the slot 30 pixels right
                            ' of the candidate: with ctrl at Left 100, Top 200, a drop at Left
                            ' 135, Top 195 gives 5 and -5, so it matches and snaps to Left 130,
                            ' Top 200.
                            If triangle16_2.Top - ctrl.Top <= 10 And triangle16_2.Top - ctrl.Top >= -10 And triangle16_2.Left - (ctrl.Left + 30) <= 10 And triangle16_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' The accepted codes depend on the side: this d check takes 1 or
                                ' 4, the g checks take 3 or 4 and the b checks take 2 or 4, so 4
                                ' is the only code accepted on every side.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works from the name just put in chiffre, and its
                                    ' result is then read from chiffred, the field matching the d
                                    ' suffix; the g and b checks read chiffreg and chiffreb the
                                    ' same way.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle16_2.Top = ctrl.Top
                                    triangle16_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, since every loop here
                                    ' treats only disabled controls as anchors or neighbours. The
                                    ' scan is not left, so a later candidate within tolerance of
                                    ' the snapped position is still evaluated.
                                    triangle16_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A candidate within tolerance but with a refused code sends
                                    ' the piece back onto triangle16_1's position and ends the
                                    ' handler with no flag set and no change to the counter.
                                    triangle16_2.Top = triangle16_1.Top
                                    triangle16_2.Left = triangle16_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
                b = b + 2
            Loop Until b > 5
            a = a + 1
        Loop Until a > 61
        ' After docking, neighbours are matched by exact equality because the position has just
        ' been snapped onto the anchor's grid; c and d run over the same names as a and b.
        If trg1 = 1 Then
            c = 1
            Do
                d = 1
                Do
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' A placed piece exactly 30 pixels to the right at the same Top is
                                ' the side neighbour; its g code must be 3 or 4, and its number
                                ' goes to chiffre3g. A refused code returns the piece and
                                ' re-enables it, which undoes the docking.
                                If triangle16_2.Left + 30 = ctrl2.Left And triangle16_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle16_2.Top = triangle16_1.Top
                                        triangle16_2.Left = triangle16_1.Left
                                        triangle16_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    d = d + 2
                Loop Until d > 5
                c = c + 1
            Loop Until c > 61
        End If
        If trg1 = 1 Then
            f = 1
            Do
                g = 1
                Do
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' A placed piece whose Top is exactly 53 pixels higher, at the
                                ' same Left, is the neighbour above; its b code must be 2 or 4,
                                ' and its number goes to chiffre4b.
                                If triangle16_2.Top - 53 = ctrl3.Top And triangle16_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle16_2.Top = triangle16_1.Top
                                        triangle16_2.Left = triangle16_1.Left
                                        triangle16_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    g = g + 2
                Loop Until g > 5
                f = f + 1
            Loop Until f > 61
        End If
        ' The overlap check runs whatever the docking result: h runs from 1 to 61 and i takes 2, 4
        ' and 6, and any disabled control with that name sitting at exactly triangle16_2's Top and
        ' Left invalidates the drop.
        h = 1
        Do
            i = 2
            Do
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle16_2 is itself one of these even-numbered names and is
                            ' disabled once docked, so it would always match its own position; the
                            ' name test excludes it.
                            If triangle16_2.Top = ctrl4.Top And triangle16_2.Left = ctrl4.Left And ctrl4.Name <> "triangle16_2" Then
                                ' Moving back to triangle16_1 and re-enabling undoes any docking
                                ' done above, and leaving here also skips the calculseul form and
                                ' the counter, so an overlap cancels the whole drop.
                                triangle16_2.Enabled = True
                                triangle16_2.Top = triangle16_1.Top
                                triangle16_2.Left = triangle16_1.Left
                                triangle16_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
                i = i + 2
            Loop Until i > 6
            h = h + 1
        Loop Until h > 61
        ' Only this first path builds its form here; the later paths are guarded by trg1 = 0, and
        ' the third also by trg2 = 0, so at most one calculseul form opens per release.
        If trg1 = 1 Then
            'creation du deuxieme calcul 
            Dim calculseul As New calculseul
            ' The form is shown first and its labels are filled afterwards; row 1 always pairs the
            ' anchor's chiffre2d with this piece's chiffre1g.
            calculseul.Show()
            ' operation selects the sign for every row; a value other than 1 to 4 leaves the
            ' operand and sign labels untouched.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For - the larger number is written first: chiffre2d = 3 and chiffre1g = 5 fail
                ' the test and give 5 - 3. Equal values take the Else branch.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2, choosing at random which number comes first for x. Randomize reseeds
                ' before each draw.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' For : the larger number is also written first, so the first operand is never the
                ' smaller of the two.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbour was found; it pairs that
            ' neighbour's chiffre3g with chiffre1d under the same ordering rules as row 1.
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
                    mul = Int((2 * Rnd()) + 1)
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
            ' Row 3 pairs the upper neighbour's chiffre4b with chiffre1h under the same rules.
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
                    mul = Int((2 * Rnd()) + 1)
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
            ' A row without its neighbour shows / in both operands and in the result, and its
            ' result box is disabled.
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
            ' The total box is disabled only when row 1 is the sole operation.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If
            ' With chiffremultiple = 1, each active row's two operand prefixes get nombrechiffre
            ' followed by x; nombrechiffre = 3 gives "3 x". Rows filled with / get no prefix.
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
        'BOUCLES POUR RECUPERER LE TRIANGLE A INTERVERTIR VERS LA DROITE
        If trg1 = 0 Then
            ' Second docking path, tried only when the first found no anchor: the piece docks 30
            ' pixels to the left of a candidate whose g code must be 3 or 4, and gauche is set to
            ' 1 as well as trg2.
            a = 1
            Do
                b = 1
                Do
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle16_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same 10-pixel tolerance now surrounds ctrl.Left - 30: a
                                ' candidate at Left 100 accepts drops from Left 60 to 80 and snaps
                                ' the piece to Left 70.
                                If triangle16_2.Top - ctrl.Top <= 10 And triangle16_2.Top - ctrl.Top >= -10 And triangle16_2.Left - (ctrl.Left - 30) <= 10 And triangle16_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle16_2.Top = ctrl.Top
                                        triangle16_2.Left = ctrl.Left - 30
                                        triangle16_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle16_2.Top = triangle16_1.Top
                                        triangle16_2.Left = triangle16_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    b = b + 2
                Loop Until b > 5
                a = a + 1
            Loop Until a > 61
            ' Here the side neighbour is exactly 30 pixels to the left, read with the d suffix
            ' (code 1 or 4) into chiffre3d and flagged by trd2.
            If trg2 = 1 Then
                c = 1
                Do
                    d = 1
                    Do
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle16_2.Left - 30 = ctrl2.Left And triangle16_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle16_2.Top = triangle16_1.Top
                                            triangle16_2.Left = triangle16_1.Left
                                            triangle16_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop Until d > 5
                    c = c + 1
                Loop Until c > 61
            End If
            ' The check above is the same as in the first path and again fills chiffre4b.
            If trg2 = 1 Then
                f = 1
                Do
                    g = 1
                    Do
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle16_2.Top - 53 = ctrl3.Top And triangle16_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle16_2.Top = triangle16_1.Top
                                            triangle16_2.Left = triangle16_1.Left
                                            triangle16_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop Until g > 5
                    f = f + 1
                Loop Until f > 61
            End If
            ' This repeats the overlap check; it also runs when this path found no anchor, and
            ' then it tests the position where the piece was dropped.
            h = 1
            Do
                i = 2
                Do
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle16_2.Top = ctrl4.Top And triangle16_2.Left = ctrl4.Left And ctrl4.Name <> "triangle16_2" Then
                                    triangle16_2.Enabled = True
                                    triangle16_2.Top = triangle16_1.Top
                                    triangle16_2.Left = triangle16_1.Left
                                    triangle16_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop Until i > 6
                h = h + 1
            Loop Until h > 61
            ' Row 1 pairs the anchor's chiffre2g with chiffre1d, row 2 the left neighbour's
            ' chiffre3d with chiffre1g, and row 3 chiffre4b with chiffre1h; signs, ordering and
            ' the / rows follow the first path.
            If trg2 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()
                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then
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
                    mul = Int((2 * Rnd()) + 1)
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
                        mul = Int((2 * Rnd()) + 1)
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
                        mul = Int((2 * Rnd()) + 1)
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
        ' Third docking path, tried only when neither side docking succeeded: the piece docks
        ' below a candidate, reading that candidate's b code (2 or 4) and its number into
        ' chiffre2b.
        If trg1 = 0 And trg2 = 0 Then
            a = 1
            Do
                b = 1
                Do
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle16_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The tolerance window is centred 53 pixels below the candidate's
                                ' Top: with ctrl.Top = 100 and Left 40, a drop at Top 160, Left 45
                                ' gives 7 and 5, and the piece snaps to Top 153, Left 40.
                                If triangle16_2.Top - ctrl.Top - 53 <= 10 And triangle16_2.Top - ctrl.Top - 53 >= -10 And triangle16_2.Left - ctrl.Left <= 10 And triangle16_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle16_2.Top = ctrl.Top + 53
                                        triangle16_2.Left = ctrl.Left
                                        triangle16_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle16_2.Top = triangle16_1.Top
                                        triangle16_2.Left = triangle16_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                    b = b + 2
                Loop Until b > 5
                a = a + 1
            Loop Until a > 61
            ' In this path both neighbours sit beside the piece: 30 pixels left with code 1 or 4
            ' into chiffre3d and trd3, then 30 pixels right with code 3 or 4 into chiffre4g and
            ' trh3; nothing is checked above, where the anchor is.
            If trg3 = 1 Then
                c = 1
                Do
                    d = 1
                    Do
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle16_2.Left - 30 = ctrl2.Left And triangle16_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle16_2.Top = triangle16_1.Top
                                            triangle16_2.Left = triangle16_1.Left
                                            triangle16_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        d = d + 2
                    Loop Until d > 5
                    c = c + 1
                Loop Until c > 61
            End If
            ' Here trh3 marks the right-hand neighbour, not a piece above, and row 3 of the form
            ' uses it that way.
            If trg3 = 1 Then
                f = 1
                Do
                    g = 1
                    Do
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle16_2.Left + 30 = ctrl3.Left And triangle16_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle16_2.Top = triangle16_1.Top
                                            triangle16_2.Left = triangle16_1.Left
                                            triangle16_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                        g = g + 2
                    Loop Until g > 5
                    f = f + 1
                Loop Until f > 61
            End If
            ' This is the same overlap check again, run after this path's docking whether or not
            ' it succeeded.
            h = 1
            Do
                i = 2
                Do
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle16_2.Top = ctrl4.Top And triangle16_2.Left = ctrl4.Left And ctrl4.Name <> "triangle16_2" Then
                                    triangle16_2.Enabled = True
                                    triangle16_2.Top = triangle16_1.Top
                                    triangle16_2.Left = triangle16_1.Left
                                    triangle16_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                    i = i + 2
                Loop Until i > 6
                h = h + 1
            Loop Until h > 61
            ' Row 1 pairs the upper anchor's chiffre2b with chiffre1h, row 2 the left neighbour's
            ' chiffre3d with chiffre1g, and row 3 the right neighbour's chiffre4g with chiffre1d.
            If trg3 = 1 Then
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
                    mul = Int((2 * Rnd()) + 1)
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
                        mul = Int((2 * Rnd()) + 1)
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
                        mul = Int((2 * Rnd()) + 1)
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
                ' As in the other paths, any missing neighbour row is filled with / and its result
                ' box disabled.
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
        ' No path found an anchor, so the piece goes back to triangle16_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle16_2.Top = triangle16_1.Top
            triangle16_2.Left = triangle16_1.Left
        End If
        ' The counter rises once for each successful docking, whichever path succeeded; every
        ' rejection above leaves through Exit Sub before reaching this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
