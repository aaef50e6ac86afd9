' Handles the release of one draggable triangle piece on a board and tries to snap it against a
' piece that is already placed. When the snap succeeds, it opens a calculseul window with one
' arithmetic exercise for each touching neighbour. The piece has three fixed numbers, and three
' anchoring passes are tried in turn: to the right of a placed odd-numbered piece, to its left,
' then below it. A later pass runs only when every earlier pass found no anchor. Neighbour values
' travel through the shared couleur1/couleur and chiffre/chiffred/chiffreg/chiffreb fields around
' couleur_triangle() and chiffrage(). A colour mismatch, an overlap, or no anchor at all sends the
' piece back to triangle52_1's position.
Imports System.Resources
Imports Microsoft
Imports System.Math
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Placement state lives in each control's Enabled flag: a placed piece is disabled, and every
    ''' neighbour lookup and overlap test below considers only disabled controls, so disabling this
    ''' piece is what makes it visible to other pieces' handlers as placed.
    ''' </summary>
    Private Sub triangle52_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle52_6.MouseUpEvent

        ' A right-button release hides this piece and shows triangle52_1 instead. The handler leaves
        ' here, so the snap logic below does not run.
        If e.button = 2 Then
            triangle52_6.Visible = False
            triangle52_1.Visible = True
            triangle52_1.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is cleared only on a left release; a button value other than 1 or 2 still
        ' reaches the snap logic with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If

        '************* TRIANGLE DE GAUCHE *****************

        trg1 = 0
        ' These nine flags are reset on every release. The suffix 1, 2 or 3 names the anchoring
        ' pass, and trg, trd and trh record whether that pass found its anchor, its second
        ' neighbour and its third neighbour. Later code reads them to choose a pass, to fill or
        ' blank exercise rows, and to decide whether to count the piece.
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' Fixed numbers of this piece, judged by how they are paired below: chiffre1g meets the
        ' left neighbour's d value, chiffre1d the right neighbour's g value, and chiffre1h the b
        ' value of the piece above.
        chiffre1g = 2
        chiffre1d = 6
        chiffre1h = 4

        ' Pass 1 looks for a placed odd-numbered piece that this one sits just to the right of.
        ' Because the loop keeps running after a snap, later candidates are compared against the
        ' snapped position, not the drop position.
        For a = 1 To 61

            For b = 1 To 5 Step 2
                ' Candidate names run from triangle1_1 to triangle61_5 with odd second index only;
                ' Panel1.Controls is scanned in full for each name, and a name with no control
                ' simply matches nothing.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' The piece must be above socle1.Top minus triangle1_1's height. For
                        ' example, with socle1.Top 500 and that height 53, a Top of 450 is not
                        ' below 447, so no pass can anchor it and it ends up back on
                        ' triangle52_1's spot.
                        If ctrl.Enabled = False And triangle52_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle":
                            ' "triangle52_3" gives "52_3", so couleur1 becomes "coul52_3d". The
                            ' trailing letter picks the candidate's side, and couleur is read
                            ' right after couleur_triangle() for every candidate, before the
                            ' distance test.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Both offsets must lie within 10 pixels of the slot 30 pixels right
                            ' of the candidate. With the candidate at Left 100, Top 200 and the
                            ' piece at Left 135, Top 205, the offsets are 135 - 130 = 5 and 205 -
                            ' 200 = 5, so it matches and snaps to Left 130, Top 200.
                            If triangle52_6.Top - ctrl.Top <= 10 And triangle52_6.Top - ctrl.Top >= -10 And triangle52_6.Left - (ctrl.Left + 30) <= 10 And triangle52_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' On the candidate's d side any couleur from 1 to 4 fits; any
                                ' other value ends the handler at once, even if a later candidate
                                ' would have matched.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage() gets the same name through chiffre, and the
                                    ' value read back from chiffred becomes chiffre2d, the
                                    ' anchor's operand in exercise row 1.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Exact snapping matters because the neighbour checks below
                                    ' compare positions with plain equality using offsets of 30
                                    ' and 53; an unsnapped piece would never find its neighbours.
                                    triangle52_6.Top = ctrl.Top
                                    triangle52_6.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed; trg1 = 1 then keeps
                                    ' passes 2 and 3 from running.
                                    triangle52_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejection puts the piece back on triangle52_1's spot and
                                    ' leaves without opening an exercise or counting the piece.
                                    triangle52_6.Top = triangle52_1.Top
                                    triangle52_6.Left = triangle52_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second neighbour in pass 1: an odd piece exactly 30 pixels to the right at the same Top,
        ' queried on its g side, where only couleur 1 or 4 fits.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The suffix switches to "g" because the neighbour now touches
                                ' this piece from the right, so its left-side colour and value are
                                ' the ones asked for.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle52_6.Left + 30 = ctrl2.Left And triangle52_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 enables exercise row 2; without such a neighbour
                                        ' that row is later blanked with "/".
                                        trd1 = 1
                                    Else
                                        ' A wrong colour on a neighbour undoes the whole
                                        ' placement: the position goes back to triangle52_1 and
                                        ' Enabled returns to True, cancelling the anchor snap made
                                        ' above.
                                        triangle52_6.Top = triangle52_1.Top
                                        triangle52_6.Left = triangle52_1.Left
                                        triangle52_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'milieu

        If trg1 = 1 Then
            ' Third neighbour in pass 1: an odd piece whose Top is exactly 53 pixels above this
            ' one at the same Left, queried on its b side.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle52_6.Top - 53 = ctrl3.Top And triangle52_6.Left = ctrl3.Left Then
                                    ' Only couleur 3 or 4 fits on a b side; the accepted value
                                    ' goes to chiffre4b for exercise row 3.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle52_6.Top = triangle52_1.Top
                                        triangle52_6.Left = triangle52_1.Left
                                        triangle52_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard: each disabled even-numbered piece (second index 2, 4 or 6) other than
        ' this one is compared by exact position. Landing on one cancels the drop. It runs after
        ' the neighbour checks, so a drop can pass them and still be undone here, before any
        ' exercise window opens.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle52_6.Top = ctrl4.Top And triangle52_6.Left = ctrl4.Left And ctrl4.Name <> "triangle52_6" Then
                                ' Enabled is restored because the anchor snap may already have
                                ' disabled the piece.
                                triangle52_6.Enabled = True
                                triangle52_6.Top = triangle52_1.Top
                                triangle52_6.Left = triangle52_1.Left
                                triangle52_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        '***************************CALCUL************************

        'if triangle de gauche sort 
        ' 1  ------- chiffre1g chiffre1d  de inverser de triangle du rouge 

        If trg1 = 1 Then
            ' A new calculseul window is made for each successful drop, and Show() returns at
            ' once, so this handler fills the window's fields after it is already visible.
            Dim calculseul1 As New calculseul()
            calculseul1.Show()
            ' operation picks the exercise: 1 addition, 2 subtraction, 3 multiplication, 4
            ' division, and the sign text follows. Any other value leaves this row's operands and
            ' sign unset.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger value goes first so the difference is never negative.
                ' chiffre2d 9 with chiffre1g 2 gives 9 - 2, while chiffre2d 1 gives 2 - 1. A tie
                ' takes the Else branch, which shows the same pair either way.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer and Rnd returns a value in [0, 1), so
                ' Int(2 * Rnd() + 1) is 1 or 2. For example, Rnd 0.7 gives Int(2.4) = 2, which
                ' puts this piece's own number first.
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
            ElseIf operation = 4 Then

                ' Division also puts the larger value first, so the dividend is never smaller than
                ' the divisor.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else

                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If

            '  c'est droit + haut et milieu pm
            If trd1 = 1 Then

                ' Row 2 pairs the right neighbour's chiffre3g with chiffre1d, under the same
                ' ordering rules as row 1.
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
                    mul = Int((2 * Rnd()) + 1)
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
            ' Row 3 pairs chiffre4b from the piece above with chiffre1h.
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
                    mul = Int((2 * Rnd()) + 1)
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
            ' A row whose neighbour was not found shows "/" in its operands and result, and its
            ' result box is disabled; the integer 0 converts to False.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = 0
            End If
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = 0
            End If
            ' The total box is disabled only when the anchor row is the sole exercise, that is,
            ' when neither neighbour was found.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = 0
            End If
            ' With chiffremultiple at 1, every active row gets nombrechiffre followed by " x" in
            ' its prefix labels, so 3 gives "3 x". m1 and m2 belong to row 1 and are always set;
            ' m3 to m6 are set only for rows that were filled.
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

        '*************************** CALCUL triangle de gauche va a droite 

        '******************************************************
        '***************************triangle de droite ********
        '******************************************************

        If trg1 = 0 Then

            ' Pass 2, tried only when pass 1 found no anchor: the piece must be within 10 pixels
            ' of the slot 30 pixels left of a placed odd piece. With the candidate at Left 100 the
            ' slot is 70, so a piece at Left 63 (offset -7) snaps to 70.
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle52_6.Top < socle1.Top - triangle1_1.Height Then
                                ' The candidate touches this piece from the right, so its g side
                                ' is asked for, where couleur 1 or 4 fits; the value becomes
                                ' chiffre2g.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle52_6.Top - ctrl.Top <= 10 And triangle52_6.Top - ctrl.Top >= -10 And triangle52_6.Left - (ctrl.Left - 30) <= 10 And triangle52_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle52_6.Top = ctrl.Top
                                        triangle52_6.Left = ctrl.Left - 30
                                        triangle52_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this pass; nothing in this handler
                                        ' resets it.
                                        gauche = 1
                                    Else
                                        triangle52_6.Top = triangle52_1.Top
                                        triangle52_6.Left = triangle52_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second neighbour in pass 2: an odd piece exactly 30 pixels to the left at the same
            ' Top, queried on its d side, where couleur 1 to 4 is accepted. Its value chiffre3d
            ' later pairs with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle52_6.Left - 30 = ctrl2.Left And triangle52_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle52_6.Top = triangle52_1.Top
                                            triangle52_6.Left = triangle52_1.Left
                                            triangle52_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'milieu

            If trg2 = 1 Then
                ' Third neighbour in pass 2 uses the same above-piece test as pass 1 and writes
                ' the same chiffre4b field.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle52_6.Top - 53 = ctrl3.Top And triangle52_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle52_6.Top = triangle52_1.Top
                                            triangle52_6.Left = triangle52_1.Left
                                            triangle52_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap guard as pass 1, now checked against the pass 2 snap position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle52_6.Top = ctrl4.Top And triangle52_6.Left = ctrl4.Left And ctrl4.Name <> "triangle52_6" Then
                                    triangle52_6.Enabled = True
                                    triangle52_6.Top = triangle52_1.Top
                                    triangle52_6.Left = triangle52_1.Left
                                    triangle52_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '***************************CALCUL************************

            If trg2 = 1 Then
                ' Exercise window for pass 2: row 1 pairs the anchor's chiffre2g with chiffre1d,
                ' since the anchor is on the right; row 2 pairs chiffre3d with chiffre1g; row 3
                ' pairs chiffre4b with chiffre1h.
                Dim calculseul2 As New calculseul()
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction and division again put the larger value first; multiplication
                    ' picks a random order.
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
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
                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else

                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If

                '  c'est droit + haut et milieu pm
                If trd2 = 1 Then

                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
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
                    ElseIf operation = 4 Then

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
                If trh2 = 1 Then

                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = ":"
                    End If

                End If
                ' Rows are blanked from trd2 and trh2 with the same rules as in pass 1.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = 0
                End If
                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = 0
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = 0
                End If
                ' The prefix labels follow pass 2's flags the same way.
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
        '*************************** CALCUL triangle droite va a gauche 
        '***************************************************************
        '*************************** CALCUL triangle du haut va en bas
        If trg1 = 0 And trg2 = 0 Then

            ' Pass 3, tried only when neither side anchored, places the piece below a placed odd
            ' piece. For example, a candidate at Top 200, Left 100 and a piece at Top 258, Left 96
            ' give 258 - 200 - 53 = 5 and 96 - 100 = -4, so the piece snaps to Top 253, Left 100.
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle52_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                If triangle52_6.Top - ctrl.Top - 53 <= 10 And triangle52_6.Top - ctrl.Top - 53 >= -10 And triangle52_6.Left - ctrl.Left <= 10 And triangle52_6.Left - ctrl.Left >= -10 Then
                                    ' The candidate's b side must have couleur 3 or 4; its value
                                    ' becomes chiffre2b, which later pairs with chiffre1h.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle52_6.Top = ctrl.Top + 53
                                        triangle52_6.Left = ctrl.Left
                                        triangle52_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle52_6.Top = triangle52_1.Top
                                        triangle52_6.Left = triangle52_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Left neighbour in pass 3: exact offset -30 on its d side, filling chiffre3d and trd3
            ' as in pass 2.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If triangle52_6.Left - 30 = ctrl2.Left And triangle52_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle52_6.Top = triangle52_1.Top
                                            triangle52_6.Left = triangle52_1.Left
                                            triangle52_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'milieu

            If trg3 = 1 Then
                ' Unlike passes 1 and 2, this third check looks for a right neighbour at Left + 30
                ' on its g side, storing chiffre4g under trh3, so row 3 here pairs chiffre4g with
                ' chiffre1d.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle52_6.Left + 30 = ctrl3.Left And triangle52_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle52_6.Top = triangle52_1.Top
                                            triangle52_6.Left = triangle52_1.Left
                                            triangle52_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same overlap guard again, against the pass 3 snap position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle52_6.Top = ctrl4.Top And triangle52_6.Left = ctrl4.Left And ctrl4.Name <> "triangle52_6" Then
                                    triangle52_6.Enabled = True
                                    triangle52_6.Top = triangle52_1.Top
                                    triangle52_6.Left = triangle52_1.Left
                                    triangle52_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '***************************CALCUL************************

            If trg3 = 1 Then
                ' Exercise window for pass 3: row 1 pairs chiffre2b with chiffre1h, row 2 pairs
                ' chiffre3d with chiffre1g, and row 3 pairs chiffre4g with chiffre1d. Ordering,
                ' blanking and prefix rules are the same as in the other passes.
                Dim calculseul3 As New calculseul()
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else

                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = ":"
                End If

                '  c'est droit + haut et milieu pm
                If trd3 = 1 Then

                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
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
                    ElseIf operation = 4 Then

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
                If trh3 = 1 Then

                    ' Row 3 uses the right neighbour's value, not the piece above, because pass
                    ' 3's anchor already covers the upper side.
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = ":"
                    End If

                End If
                ' Blanking and the total rule follow trd3 and trh3.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = 0
                End If
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = 0
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = 0
                End If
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

        '*****************rentree
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' When no pass anchored, the piece goes back to triangle52_1's position and no window
            ' is opened.
            triangle52_6.Top = triangle52_1.Top
            triangle52_6.Left = triangle52_1.Left
        End If
        ' Each drop that anchored and passed every check counts once: compteurtriangle rises by 1
        ' and is shown in compteur, so 4 becomes 5. Every rejection leaves earlier through Exit
        ' Sub and is not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
