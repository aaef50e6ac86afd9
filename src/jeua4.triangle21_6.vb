' Handles the release of the draggable piece triangle21_6 on Panel1. It looks for an already
' placed piece to snap against and checks that the touching sides carry compatible colour codes.
' On success it opens a calculseul form filled with the calculations that the touching digits
' form. Three placements are tried in order: next to an anchor on the piece's left, next to an
' anchor on its right, then below an anchor. Each later placement runs only when the earlier ones
' found no anchor. Shared form-level fields carry the state: the trg/trd/trh flags record matches,
' the chiffre fields hold digits, and couleur_triangle and chiffrage are called after setting
' couleur1 and chiffre, with couleur, chiffred, chiffreg or chiffreb read afterwards.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when triangle21_6 is released. Each placement follows a fixed order: snap to an anchor,
    ''' look for side and upper neighbours, check for overlap, then fill the form. Any Exit Sub on
    ''' the way skips both the form and the placement counter.
    ''' </summary>
    Private Sub triangle21_6_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle21_6.MouseUpEvent
        ' A right release hides this piece and shows triangle21_1 in front of it. The matching below
        ' does not run after a right release.
        If e.button = 2 Then
            triangle21_6.Visible = False
            triangle21_1.Visible = True
            triangle21_1.BringToFront()
            Exit Sub
        End If
        ' Only a left release (button 1) clears _mouseDown. Button values other than 1 and 2 still
        ' run the matching but leave _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine match flags are cleared so that flags from an earlier drop cannot make a block
        ' below skip or show a line. The g flags select which placement block runs; the d and h
        ' flags control the second and third calculation lines.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed digits on this piece's three sides: 5 on the g side, 2 on the d side and 7 on the
        ' h side. Each one is paired in the form with the digit on the facing side of a neighbour.
        chiffre1g = 5
        chiffre1d = 2
        chiffre1h = 7
        'recherche du triangle du dessus


        ' COTE GAUCHE 

        For a = 1 To 61 Step 1
            ' Candidate anchors are Panel1 controls named triangleA_B, with A from 1 to 61 and B
            ' in 1, 3 or 5. Only these odd suffixes are snap targets; even suffixes are checked
            ' later for overlap only. A name with no control on the panel simply finds no match.
            For b = 1 To 5 Step 2

                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                'boucle pour attribuer un nom au triangle que je recherche
                For Each ctrl In Me.Panel1.Controls
                    ' Every control on Panel1 is scanned once for each of the 61 x 3 = 183
                    ' candidate names, so one search makes 183 passes over the panel.
                    If ctrl.Name = triangle Then
                        ' Only disabled pieces count as placed anchors. The height test blocks
                        ' snapping near socle1: with socle1.Top at 500 and triangle1_1.Height at
                        ' 53, the piece needs a Top less than 447 for this search to act.
                        If ctrl.Enabled = False And triangle21_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid starting at position 9 drops the eight-letter prefix "triangle",
                            ' so triangle3_5 gives the key coul3_5d, which names the anchor's d
                            ' side. The length of 12 just takes the rest of the name.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            ' couleur_triangle is called for every disabled candidate, before the
                            ' distance test. Only the couleur read after a candidate within range
                            ' decides the outcome.
                            Call couleur_triangle()
                            ' The snap tolerance is 10 pixels on each axis around the slot 30
                            ' pixels right of the anchor. An anchor at Left 100, Top 200 accepts a
                            ' drop at Left 135, Top 195 (differences 5 and -5) and moves the piece
                            ' to Left 130, Top 200.
                            If triangle21_6.Top - ctrl.Top <= 10 And triangle21_6.Top - ctrl.Top >= -10 And triangle21_6.Left - (ctrl.Left + 30) <= 10 And triangle21_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's d side must carry colour code 2 or 4. Across this
                                ' handler, code 4 is accepted on every side, while each other code
                                ' fits one side only: 1 for g, 2 for d and 3 for b.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    ' chiffrage is called with chiffre set to the same d-side key.
                                    ' The value it leaves in chiffred becomes chiffre2d, the
                                    ' partner of this piece's g digit (5).
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The loops keep running after a snap. Any later candidate is
                                    ' therefore measured against the snapped position, not the
                                    ' drop point.
                                    triangle21_6.Top = ctrl.Top
                                    triangle21_6.Left = (ctrl.Left + 30)
                                    ' Disabling the piece marks it as placed, using the same
                                    ' Enabled = False test this handler uses to recognise anchors
                                    ' and overlaps.
                                    triangle21_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour sends the piece back to triangle21_1's
                                    ' position and ends the handler, so no form opens and the
                                    ' counter does not change.
                                    triangle21_6.Top = triangle21_1.Top
                                    triangle21_6.Left = triangle21_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If
                Next
            Next
        Next
        ' Second neighbour for the left placement. A placed piece exactly 30 pixels to the right
        ' on the same row offers its g side, which is paired with this piece's d digit (2).
        If trg1 = 1 Then
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    'boucle pour attribuer un nom au triangle que je recherche
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                Call couleur_triangle()
                                ' Unlike the anchor search there is no tolerance here: the
                                ' neighbour must be at exactly Left + 30 and the same Top as the
                                ' piece that was just snapped.
                                If triangle21_6.Left + 30 = ctrl2.Left And triangle21_6.Top = ctrl2.Top Then
                                    ' The neighbour's g side must be code 1 or 4. Its digit, left
                                    ' in chiffreg by chiffrage, is kept in chiffre3g for the
                                    ' form's second line.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle21_6.Top = triangle21_1.Top
                                        triangle21_6.Left = triangle21_1.Left
                                        ' Enabled is restored because the snap had disabled the
                                        ' piece. Without this, the rejected piece would still pass
                                        ' the Enabled = False test as a placed piece.
                                        triangle21_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next

        End If
        ' Third neighbour: a placed piece whose Top is exactly 53 pixels less, at the same Left,
        ' offers its b side against this piece's h digit (7). For example, an anchor at Top 200
        ' matches only when the piece is at Top 253.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    'boucle pour attribuer un nom au triangle que je recherche
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                Call couleur_triangle()
                                If triangle21_6.Top - 53 = ctrl3.Top And triangle21_6.Left = ctrl3.Left Then
                                    ' The upper neighbour's b side must be code 3 or 4. Its digit
                                    ' goes to chiffre4b for the form's third line.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        Call chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle21_6.Top = triangle21_1.Top
                                        triangle21_6.Left = triangle21_1.Left
                                        triangle21_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check on the even suffixes 2, 4 and 6. A disabled piece at exactly the same Top
        ' and Left as this piece rejects the drop. It runs even when no anchor matched. The name
        ' test stops the piece from rejecting itself, because triangle21_6 is one of the names
        ' scanned.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                'boucle pour attribuer un nom au triangle que je recherche
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle21_6.Top = ctrl4.Top And triangle21_6.Left = ctrl4.Left And ctrl4.Name <> "triangle21_6" Then
                                ' The piece ends enabled at triangle21_1's position. Any trg flag
                                ' set above has no further effect, because the handler exits
                                ' before the form and the counter.
                                triangle21_6.Enabled = True
                                triangle21_6.Top = triangle21_1.Top
                                triangle21_6.Left = triangle21_1.Left
                                triangle21_6.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If
                Next
            Next
        Next
        ' A calculation form opens only when the left-side anchor matched. Its first line always
        ' pairs the anchor's d digit with this piece's g digit; lines two and three are filled
        ' only for neighbours that were found.
        If trg1 = 1 Then
            Dim calc As New calculseul
            ' Show runs before any label is set, so the form first appears with its own default
            ' texts and is then filled in.
            calc.Show()
            ' operation selects the sign and the order. 1 is addition with the anchor's digit
            ' first. 2 is subtraction and 4 is division, both with the larger digit first. 3 is
            ' multiplication in random order. Any other value leaves this line as the form set it.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger value is written first. With chiffre2d at 3 and chiffre1g at 5, the
                ' test 3 > 5 fails and the line reads 5 - 3. Equal digits take the Else branch,
                ' which produces the same text either way.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Randomize reseeds from the system timer. Int(2 * Rnd() + 1) is 1 or 2 because
                ' Rnd returns a value in [0, 1). For example, Rnd at 0.7 gives Int(2.4) = 2, which
                ' puts this piece's digit first.
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"
            End If
            ' The second line pairs the right neighbour's g digit (chiffre3g) with this piece's d
            ' digit (2). It applies the same per-operation ordering rules as the first line.
            If trd1 = 1 Then
                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre3g at 6, the test 6 > 2 holds and the line reads 6 - 2. With
                    ' chiffre3g at 1, it becomes 2 - 1.
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If

                    calc.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If

                    calc.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calc.chiffre3.Text = chiffre3g
                        calc.chiffre4.Text = chiffre1d
                    Else
                        calc.chiffre3.Text = chiffre1d
                        calc.chiffre4.Text = chiffre3g
                    End If
                    calc.signe2.Text = ":"
                End If
            End If
            ' The third line pairs the upper neighbour's b digit (chiffre4b) with this piece's h
            ' digit (7).
            If trh1 = 1 Then
                If operation = 1 Then
                    calc.chiffre5.Text = chiffre4b
                    calc.chiffre6.Text = chiffre1h
                    calc.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                    Else
                        calc.chiffre5.Text = chiffre1h
                        calc.chiffre6.Text = chiffre4b
                    End If
                    calc.signe3.Text = ":"
                End If
            End If

            ' A line with no neighbour shows "/" in both operands and in its result field, and
            ' that result field is disabled.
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
            ' When neither extra line exists, total is also set to "/" and disabled, leaving only
            ' the first calculation.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled operand gets a prefix label of nombrechiffre
            ' followed by " x". For example, nombrechiffre 3 shows "3 x". m1 and m2 are always
            ' set; m3 to m6 are set only for lines that exist.
            If chiffremultiple = 1 Then
                calc.m1.Text = nombrechiffre & " x"
                calc.m2.Text = nombrechiffre & " x"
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
        '*******************************************************************************************
        '*******************************************************************************************
        '******************  TRIANGLE VIDE 2EME CALCUL *********************************************
        '*******************************************************************************************
        '*******************************************************************************************
        'COTE DROIT


        If trg1 = 0 Then
            ' Runs only when no left-side anchor was found. Here the anchor is 30 pixels to the
            ' right of the slot and the roles are reversed: the anchor offers its g side (codes 1
            ' or 4) against this piece's d digit.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    'boucle pour attribuer un nom au triangle que je recherche
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The same socle1 height limit as in the first block applies to this
                            ' anchor search.
                            If ctrl.Enabled = False And triangle21_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                Call couleur_triangle()
                                ' The tolerance window is 10 pixels around the slot 30 pixels left
                                ' of the anchor. An anchor at Left 100, Top 200 accepts a drop at
                                ' Left 62 (difference -8) and snaps the piece to Left 70, Top 200.
                                If triangle21_6.Top - ctrl.Top <= 10 And triangle21_6.Top - ctrl.Top >= -10 And triangle21_6.Left - (ctrl.Left - 30) <= 10 And triangle21_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        Call chiffrage()
                                        ' The anchor's g digit becomes chiffre2g, the partner of
                                        ' this piece's d digit (2).
                                        chiffre2g = chiffreg
                                        triangle21_6.Top = ctrl.Top
                                        triangle21_6.Left = (ctrl.Left - 30)
                                        triangle21_6.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle21_6.Top = triangle21_1.Top
                                        triangle21_6.Left = triangle21_1.Left
                                        ' Rejection here leaves Enabled as it was and sends the
                                        ' piece back to triangle21_1's position.
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' Second neighbour for this placement: a placed piece exactly 30 pixels to the left on
            ' the same row offers its d side (codes 2 or 4). Its digit goes to chiffre3d to pair
            ' with this piece's g digit (5).
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        'boucle pour attribuer un nom au triangle que je recherche
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()
                                    If triangle21_6.Left - 30 = ctrl2.Left And triangle21_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle21_6.Top = triangle21_1.Top
                                            triangle21_6.Left = triangle21_1.Left
                                            triangle21_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            ' The upper neighbour test matches the first block's: the anchor's Top equals the
            ' piece's Top minus 53 at the same Left, its b side must be code 3 or 4, and its digit
            ' goes to chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        'boucle pour attribuer un nom au triangle que je recherche
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    Call couleur_triangle()
                                    If triangle21_6.Top - 53 = ctrl3.Top And triangle21_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle21_6.Top = triangle21_1.Top
                                            triangle21_6.Left = triangle21_1.Left
                                            triangle21_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap rejection as in the first block, run against the position this
            ' block may have snapped to.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    'boucle pour attribuer un nom au triangle que je recherche
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle21_6.Top = ctrl4.Top And triangle21_6.Left = ctrl4.Left And ctrl4.Name <> "triangle21_6" Then
                                    triangle21_6.Enabled = True
                                    triangle21_6.Top = triangle21_1.Top
                                    triangle21_6.Left = triangle21_1.Left
                                    triangle21_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form lines for this placement: the right anchor's g digit with this piece's d digit,
            ' the left neighbour's d digit with the g digit, and the upper neighbour's b digit
            ' with the h digit.
            If trg2 = 1 Then
                Dim calc As New calculseul
                calc.Show()
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2g
                    calc.chiffre2.Text = chiffre1d
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre2g at 6 and chiffre1d at 2, the line reads 6 - 2 (or 6 : 2 for
                    ' division). With chiffre2g at 1, it becomes 2 - 1.
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calc.chiffre1.Text = chiffre2g
                        calc.chiffre2.Text = chiffre1d
                    Else
                        calc.chiffre1.Text = chiffre1d
                        calc.chiffre2.Text = chiffre2g
                    End If
                    calc.signe1.Text = ":"
                End If
                ' Second line: chiffre3d against this piece's g digit (5), filled only when the
                ' left neighbour matched.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"
                    End If
                End If
                ' Third line: chiffre4b against this piece's h digit (7), filled only when the
                ' upper neighbour matched.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4b
                        calc.chiffre6.Text = chiffre1h
                        calc.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h
                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b
                        End If
                        calc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h
                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b
                        End If
                        calc.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calc.chiffre5.Text = chiffre4b
                            calc.chiffre6.Text = chiffre1h
                        Else
                            calc.chiffre5.Text = chiffre1h
                            calc.chiffre6.Text = chiffre4b
                        End If
                        calc.signe3.Text = ":"
                    End If
                End If
                ' Lines without a neighbour are shown as "/" and their result fields are disabled,
                ' exactly as in the first block.
                If trd2 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If
                ' Prefix labels follow the same rule as in the first block, but use this block's
                ' trd2 and trh2 flags.
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        '**********************************************************************************************************
        '*****************************  TRIANGLE VIDE 3EME CALCUl *************************************************
        '**********************************************************************************************************
        'COTE DOWN
        If trg1 = 0 And trg2 = 0 Then
            ' Tried only when neither side anchor matched. The piece is placed 53 pixels below a
            ' placed anchor whose b side (codes 3 or 4) meets this piece's h digit.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2

                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    'boucle pour attribuer un nom au triangle que je recherche
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The anchor search again requires the piece's Top to be above socle1
                            ' by more than triangle1_1's height.
                            If ctrl.Enabled = False And triangle21_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                Call couleur_triangle()
                                ' The tolerance is 10 pixels around the slot directly below the
                                ' anchor. An anchor at Top 200, Left 100 accepts a drop at Top
                                ' 260, Left 95 (260 - 200 - 53 = 7, and a Left difference of -5)
                                ' and snaps the piece to Top 253, Left 100.
                                If triangle21_6.Top - ctrl.Top - 53 <= 10 And triangle21_6.Top - ctrl.Top - 53 >= -10 And triangle21_6.Left - ctrl.Left <= 10 And triangle21_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        Call chiffrage()
                                        ' The anchor's b digit becomes chiffre2b, the partner of
                                        ' this piece's h digit (7).
                                        chiffre2b = chiffreb
                                        triangle21_6.Top = ctrl.Top + 53
                                        triangle21_6.Left = ctrl.Left
                                        triangle21_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle21_6.Top = triangle21_1.Top
                                        triangle21_6.Left = triangle21_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If
                    Next
                Next
            Next
            ' After a snap below, a placed piece exactly 30 pixels to the left on the same row
            ' offers its d side (codes 2 or 4). Its digit goes to chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        'boucle pour attribuer un nom au triangle que je recherche
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    Call couleur_triangle()
                                    If triangle21_6.Left - 30 = ctrl2.Left And triangle21_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle21_6.Top = triangle21_1.Top
                                            triangle21_6.Left = triangle21_1.Left
                                            triangle21_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            ' A placed piece exactly 30 pixels to the right on the same row offers its g side
            ' (codes 1 or 4). Its digit goes to chiffre4g for the third line.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        'boucle pour attribuer un nom au triangle que je recherche
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    Call couleur_triangle()
                                    If triangle21_6.Left + 30 = ctrl3.Left And triangle21_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle21_6.Top = triangle21_1.Top
                                            triangle21_6.Left = triangle21_1.Left
                                            triangle21_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap rejection for the below placement, measured at the snapped position.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    'boucle pour attribuer un nom au triangle que je recherche
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle21_6.Top = ctrl4.Top And triangle21_6.Left = ctrl4.Left And ctrl4.Name <> "triangle21_6" Then
                                    triangle21_6.Enabled = True
                                    triangle21_6.Top = triangle21_1.Top
                                    triangle21_6.Left = triangle21_1.Left
                                    triangle21_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Lines for this placement: the upper anchor's b digit with the h digit, the left
            ' neighbour's d digit with the g digit, and the right neighbour's g digit with the d
            ' digit.
            If trg3 = 1 Then
                Dim calc As New calculseul
                calc.Show()
                If operation = 1 Then
                    calc.chiffre1.Text = chiffre2b
                    calc.chiffre2.Text = chiffre1h
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If
                    calc.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If
                    calc.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calc.chiffre1.Text = chiffre2b
                        calc.chiffre2.Text = chiffre1h
                    Else
                        calc.chiffre1.Text = chiffre1h
                        calc.chiffre2.Text = chiffre2b
                    End If
                    calc.signe1.Text = ":"
                End If
                ' Second line: chiffre3d against the g digit (5), only when the left neighbour
                ' matched.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calc.chiffre3.Text = chiffre3d
                        calc.chiffre4.Text = chiffre1g
                        calc.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calc.chiffre3.Text = chiffre3d
                            calc.chiffre4.Text = chiffre1g
                        Else
                            calc.chiffre3.Text = chiffre1g
                            calc.chiffre4.Text = chiffre3d
                        End If
                        calc.signe2.Text = ":"
                    End If
                End If
                ' Third line: chiffre4g against the d digit (2), only when the right neighbour
                ' matched.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calc.chiffre5.Text = chiffre4g
                        calc.chiffre6.Text = chiffre1d
                        calc.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calc.chiffre5.Text = chiffre4g
                            calc.chiffre6.Text = chiffre1d
                        Else
                            calc.chiffre5.Text = chiffre1d
                            calc.chiffre6.Text = chiffre4g
                        End If
                        calc.signe3.Text = ":"
                    End If
                End If
                ' Lines without a neighbour and the total are blanked with "/" and disabled,
                ' following the same pattern as the other blocks.
                If trd3 = 0 Then
                    calc.chiffre3.Text = "/"
                    calc.chiffre4.Text = "/"
                    calc.resultat2.Text = "/"
                    calc.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calc.chiffre5.Text = "/"
                    calc.chiffre6.Text = "/"
                    calc.resultat3.Text = "/"
                    calc.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calc.total.Text = "/"
                    calc.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calc.m1.Text = nombrechiffre & " x"
                    calc.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calc.m3.Text = nombrechiffre & " x"
                        calc.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calc.m5.Text = nombrechiffre & " x"
                        calc.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        'l'utilisateur à placer un triangle d'ou pas de case vide
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' No anchor was found in any of the three placements, so the piece returns to
            ' triangle21_1's position. Drops rejected earlier had already returned there and
            ' exited, so they do not reach this point.
            triangle21_6.Top = triangle21_1.Top
            triangle21_6.Left = triangle21_1.Left
        End If
        ' compteurtriangle counts accepted placements. At most one trg flag can be 1, because each
        ' later block runs only when the earlier ones failed, so an accepted drop adds exactly 1
        ' to the counter.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
