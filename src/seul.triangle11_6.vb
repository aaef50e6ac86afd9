' Handles the release of a draggable triangular piece on Panel1 and decides whether it may stay
' where it was dropped. It tries three ways to attach the piece to a piece already placed: as its
' right-hand neighbour, as its left-hand neighbour, or as the piece below it, in that order. Each
' later way runs only when the earlier ones found nothing, so at most one of trg1, trg2 and trg3
' ends at 1. After attaching, it checks the remaining edges against exact neighbours and rejects
' the drop if a colour does not fit or the slot is already taken. Otherwise it opens a calculseul
' form filled with the number pairs of the touching edges. Any rejection puts the piece back on
' triangle11_1's position and leaves through Exit Sub, so the placed-piece counter rises only on
' success.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The piece's own edge numbers are fixed below. Each neighbour's colour and number are read
    ''' from the shared fields couleur, chiffred, chiffreg and chiffreb right after couleur_triangle
    ''' or chiffrage is called with the edge name placed in couleur1 or chiffre.
    ''' </summary>
    Private Sub triangle11_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle11_6.MouseUpEvent
        ' Button 2 is the right button. triangle11_1 takes this piece's place on screen, and the
        ' checks below do not run after the swap.
        If e.button = 2 Then
            ' Hiding this piece and showing triangle11_1 in front of it switches which of the two
            ' controls is on screen; no flag, position or counter changes on this path.
            triangle11_6.Visible = False
            triangle11_1.Visible = True
            triangle11_1.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown; a release with any button other than 1 or
        ' 2 still runs all the placement checks below with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        'triangle droit pour calcul !!!
        trg1 = 0
        ' The nine flags record, per attempt, whether the first contact (trg), the second edge
        ' (trd) and the third edge (trh) matched. They must start at 0 on every release because
        ' the later blocks and the final counter test read them.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece shows 1 on its g edge, 5 on its d edge and 8 on its h edge; every result row
        ' pairs one of these with the number on the touching edge of a neighbour.
        chiffre1g = 1
        chiffre1d = 5
        chiffre1h = 8
        '1 er étage !!!
        For a = 1 To 61
            ' Only names triangle<a>_<b> with a from 1 to 61 and odd b are built; a name with no
            ' matching control simply never hits. Each name costs a full pass over
            ' Panel1.Controls.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a placed piece. The height test allows
                        ' attaching only when this piece's Top is more than one piece height above
                        ' the base; with socle1.Top at 500 and triangle1_1.Height at 50, Top must
                        ' be less than 450.
                        If ctrl.Enabled = False And triangle11_6.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' "triangle3_5" gives "coul3_5d", the name of that piece's d edge. A
                            ' length of 12 exceeds any suffix built here, so the whole rest is
                            ' taken.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            Call couleur_triangle()
                            ' The snap window is 10 pixels each way around the spot 30 pixels
                            ' right of the placed piece at the same Top. With ctrl at Left 100,
                            ' Top 200, a drop with Left 120 to 140 and Top 190 to 210 qualifies
                            ' and is snapped to 130, 200.
                            If triangle11_6.Top - ctrl.Top <= 10 And triangle11_6.Top - ctrl.Top >= -10 And triangle11_6.Left - (ctrl.Left + 30) <= 10 And triangle11_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' The d edge accepts only colour 1 or 4. Any other colour rejects
                                ' the whole drop at once, and later candidates are not tried.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    ' chiffrage is given the same edge name through chiffre, and
                                    ' its d-edge result is read from chiffred; this value goes
                                    ' into the first result row against chiffre1g.
                                    chiffre2d = chiffred
                                    triangle11_6.Top = ctrl.Top
                                    triangle11_6.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed, the same marker this
                                    ' handler's scans use to recognise placed pieces. The loops
                                    ' keep running after a match, so another placed piece inside
                                    ' the window can still move or reject this one.
                                    triangle11_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejection here returns the piece to triangle11_1's position
                                    ' without touching Enabled or the counter.
                                    triangle11_6.Top = triangle11_1.Top
                                    triangle11_6.Left = triangle11_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'on enlève la gauche
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle11_6.Left + 30 = ctrl2.Left And triangle11_6.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' Stored for the second result row, where it is paired
                                        ' with this piece's chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' On a bad colour the piece is already snapped and
                                        ' disabled, so it is moved back and re-enabled before
                                        ' leaving, and no form opens.
                                        triangle11_6.Top = triangle11_1.Top
                                        triangle11_6.Left = triangle11_1.Left
                                        triangle11_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'on dessine le triangle bas !!!
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                Call couleur_triangle()
                                If triangle11_6.Top - 53 = ctrl3.Top And triangle11_6.Left = ctrl3.Left Then
                                    ' The b edge accepts only colour 3 or 4, so colour 4 is the
                                    ' one value every edge check in this handler accepts.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        Call chiffrage()
                                        ' Stored for the third result row, where it is paired with
                                        ' chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle11_6.Top = triangle11_1.Top
                                        triangle11_6.Left = triangle11_1.Left
                                        triangle11_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '2 ème étage !!!
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle11_6 is among the names built here (h 11, i 6), and once the
                            ' snap disables it, it would always match its own position; the name
                            ' test stops that.
                            If triangle11_6.Top = ctrl4.Top And triangle11_6.Left = ctrl4.Left And ctrl4.Name <> "triangle11_6" Then 'si le triangle bas est déjà dessiné
                                triangle11_6.Enabled = True
                                triangle11_6.Top = triangle11_1.Top
                                triangle11_6.Left = triangle11_1.Left
                                triangle11_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Success for the first attempt: a new calculseul form is shown and then filled, one row
        ' per matched edge, while Timer2 is started and valide is set to "1".
        If trg1 = 1 Then
            Dim calcul As New calculseul()
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' For operation 1 the neighbour's number comes first. For 2 and 4 the larger number
            ' comes first, so chiffre2d 3 against chiffre1g 1 shows 3 - 1. On a tie the Else
            ' branch puts this piece's number first, which shows the same pair.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2, picking the order of the two factors at random.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbour matched; otherwise it receives
            ' the "/" placeholders further down.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = ":"
                End If
            End If
            ' Row 3 is filled only when the upper neighbour matched, with the same ordering rules
            ' as the other rows.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If
            ' Unmatched rows show "/" and have their result boxes disabled, so a row's boxes stay
            ' usable only when its pair exists.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing, leaving the first
            ' row as the only calculation.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row's labels get nombrechiffre followed by "
            ' x"; rows left as "/" keep their labels as they are.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " x"
                calcul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " x"
                    calcul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " x"
                    calcul.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        'on calcul a gauche !!!
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle11_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' This uses the same 10-pixel window, centred 30 pixels left of
                                ' the placed piece. With ctrl at Left 100, Top 200, a drop with
                                ' Left 60 to 80 and Top 190 to 210 qualifies and is snapped to 70,
                                ' 200.
                                If triangle11_6.Top - ctrl.Top <= 10 And triangle11_6.Top - ctrl.Top >= -10 And triangle11_6.Left - (ctrl.Left - 30) <= 10 And triangle11_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' The neighbour's g number is paired with this piece's
                                        ' chiffre1d in the first row.
                                        chiffre2g = chiffreg
                                        triangle11_6.Top = ctrl.Top
                                        triangle11_6.Left = ctrl.Left - 30
                                        triangle11_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this attempt and is not read
                                        ' anywhere in this handler.
                                        gauche = 1
                                    Else
                                        ' Same early rejection as in the first attempt: the piece
                                        ' goes back without a change to Enabled or the counter.
                                        triangle11_6.Top = triangle11_1.Top
                                        triangle11_6.Left = triangle11_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'on enlève la droite
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle11_6.Left - 30 = ctrl2.Left And triangle11_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle11_6.Top = triangle11_1.Top
                                            triangle11_6.Left = triangle11_1.Left
                                            triangle11_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'on quitte le triangle bas !!!
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    Call couleur_triangle()
                                    If triangle11_6.Top - 53 = ctrl3.Top And triangle11_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            Call chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle11_6.Top = triangle11_1.Top
                                            triangle11_6.Left = triangle11_1.Left
                                            triangle11_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '2 ème étage !!!
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle11_6.Top = ctrl4.Top And triangle11_6.Left = ctrl4.Left And ctrl4.Name <> "triangle11_6" Then 'si le triangle bas est déjà dessiné
                                    triangle11_6.Enabled = True
                                    triangle11_6.Top = triangle11_1.Top
                                    triangle11_6.Left = triangle11_1.Left
                                    triangle11_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Form filling follows the first attempt's scheme with the pairs shifted: row 1 is
            ' chiffre2g with chiffre1d, row 2 is chiffre3d with chiffre1g, and row 3 is chiffre4b
            ' with chiffre1h.
            If trg2 = 1 Then
                Dim calcul As New calculseul()
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' The same random choice of factor order for the multiplication row.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = ":"
                End If
                ' Row 2 for this attempt comes from the left-hand neighbour's d edge.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                ' Row 3 for this attempt comes from the upper neighbour's b edge.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If
                ' The same "/" placeholders and disabled boxes as before, driven by trd2 and trh2.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                ' The same label prefixing, limited to the rows this attempt filled.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        'on calcul le triangle bas !!!
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle11_6.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                Call couleur_triangle()
                                ' The window is 10 pixels each way around the spot 53 pixels below
                                ' the placed piece at the same Left. With ctrl at Left 100, Top
                                ' 200, a drop with Top 243 to 263 and Left 90 to 110 qualifies and
                                ' is snapped to 100, 253.
                                If triangle11_6.Top - ctrl.Top - 53 <= 10 And triangle11_6.Top - ctrl.Top - 53 >= -10 And triangle11_6.Left - ctrl.Left <= 10 And triangle11_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        Call chiffrage()
                                        ' The upper neighbour's b number is paired with chiffre1h
                                        ' in the first row.
                                        chiffre2b = chiffreb
                                        triangle11_6.Top = ctrl.Top + 53
                                        triangle11_6.Left = ctrl.Left
                                        triangle11_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle11_6.Top = triangle11_1.Top
                                        triangle11_6.Left = triangle11_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'on enlève la droite
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle11_6.Left - 30 = ctrl2.Left And triangle11_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle11_6.Top = triangle11_1.Top
                                            triangle11_6.Left = triangle11_1.Left
                                            triangle11_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'on quitte le triangle bas !!!
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle11_6.Left + 30 = ctrl3.Left And triangle11_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle11_6.Top = triangle11_1.Top
                                            triangle11_6.Left = triangle11_1.Left
                                            triangle11_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '2 ème étage !!!
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle11_6.Top = ctrl4.Top And triangle11_6.Left = ctrl4.Left And ctrl4.Name <> "triangle11_6" Then 'si le triangle bas est déjà dessiné
                                    triangle11_6.Enabled = True
                                    triangle11_6.Top = triangle11_1.Top
                                    triangle11_6.Left = triangle11_1.Left
                                    triangle11_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Rows for this attempt: chiffre2b with chiffre1h, then chiffre3d with chiffre1g, then
            ' chiffre4g with chiffre1d, each ordered by the same rules as in the other two
            ' attempts.
            If trg3 = 1 Then
                Dim calcul As New calculseul()
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' The same random choice of factor order, applied to the first row.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = ":"
                End If
                ' Row 2 is present only when the left-hand neighbour matched.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul.chiffre3.Text = chiffre3d
                            calcul.chiffre4.Text = chiffre1g
                        Else
                            calcul.chiffre3.Text = chiffre1g
                            calcul.chiffre4.Text = chiffre3d
                        End If
                        calcul.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is present only when the right-hand neighbour matched.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul.chiffre5.Text = chiffre4g
                            calcul.chiffre6.Text = chiffre1d
                        Else
                            calcul.chiffre5.Text = chiffre1d
                            calcul.chiffre6.Text = chiffre4g
                        End If
                        calcul.signe3.Text = ":"
                    End If
                End If
                ' The same placeholders, driven by trd3 and trh3.
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = False
                End If
                ' As in the other attempts, the total box is disabled only when both extra rows
                ' are missing.
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                ' The same label prefixing for the rows this attempt filled.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No attempt attached the piece, for example because it was dropped below the height limit
        ' or outside every snap window, so it returns to triangle11_1's position with Enabled
        ' untouched.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle11_6.Top = triangle11_1.Top
            triangle11_6.Left = triangle11_1.Left
        End If
        ' Since at most one attempt can succeed, exactly one placement happened here. The counter
        ' rises by one and its integer value is written into compteur as text.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

    End Sub

End Class
