' Handles the mouse release of the draggable piece triangle22_6 on Panel1. It tries to lock the
' piece against an already placed odd-suffixed piece in three layouts: to the right of it, then to
' the left of it, then below it. The second and third layouts are tried only when the earlier ones
' did not snap. Each candidate side is accepted through shared fields: the code sets couleur1,
' calls couleur_triangle and tests couleur, then sets chiffre, calls chiffrage and reads chiffreg,
' chiffred or chiffreb. A successful snap looks for up to two more exact neighbours, rejects
' overlap with placed even-suffixed pieces, opens a calculseul form with one to three operand
' pairs, and increments the piece counter; rejected drops go back to triangle22_1's Top/Left.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Everything rests on a fixed grid: side-by-side pieces are 30 px apart on Left with equal
    ''' Top, and stacked pieces are 53 px apart on Top with equal Left. The trg*, trd* and trh*
    ''' flags record, per layout (1 = right of anchor, 2 = left of anchor, 3 = below anchor),
    ''' whether the anchor, the second neighbour and the third neighbour were found.
    ''' </summary>
    Private Sub triangle22_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle22_6.MouseUpEvent
        ' A right-button release swaps this piece for triangle22_1, whose Top/Left is also the
        ' spot every rejected drop returns to. The placement checks below do not run afterwards.
        If e.button = 2 Then
            triangle22_6.Visible = False
            triangle22_1.Visible = True
            ' BringToFront keeps the swapped-in piece drawn above any overlapping control in the
            ' panel.
            triangle22_1.BringToFront()
            Exit Sub
        End If

        ' Only the left button clears the drag flag; a release from any other button except the
        ' right one still runs all the placement checks below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are not declared in this method, so they keep their values between events;
        ' clearing them here stops a previous drop's neighbours from leaking into this drop's
        ' calculation form.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The piece's own three side values. Each is paired with the facing value of a neighbour:
        ' chiffre1g with a "d" value, chiffre1d with a "g" value, and chiffre1h with a "b" value.
        ' For example, in layout 1 the anchor's chiffre2d meets this piece's 5.
        chiffre1g = 5
        chiffre1d = 6
        chiffre1h = 2
        ' Candidate anchors are only the names triangle1_1 through triangle61_5 with an odd suffix
        ' (1, 3, 5). For each generated name, the whole Panel1.Controls collection is walked to
        ' find the control carrying it.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls 'on cherche le triangle que l’on pose
                    If ctrl.Name = triangle Then
                        ' A disabled piece is one already fixed on the board, so only those can
                        ' serve as anchors. The height test means a drop whose top lies within one
                        ' piece height of socle1 (the base area) never matches and ends in the
                        ' reset near the end of the method.
                        If ctrl.Enabled = False And triangle22_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 strips the eight letters of "triangle", so a
                            ' name such as triangle7_3 yields coul7_3d; the suffix selects which
                            ' side of the anchor is looked up.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The tolerance is a 21 px window around the anchor's right-hand slot.
                            ' Example: anchor at Left 200, Top 100, piece dropped at Left 236, Top
                            ' 95 gives 236 - 230 = 6 and 95 - 100 = -5, both within ±10, so it
                            ' snaps to Left 230, Top 100.
                            If triangle22_6.Top - ctrl.Top <= 10 And triangle22_6.Top - ctrl.Top >= -10 And triangle22_6.Left - (ctrl.Left + 30) <= 10 And triangle22_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Value 4 is accepted on every side in every scan of this method;
                                ' otherwise this side needs 2, the "g" sides need 1 and the "b"
                                ' sides need 3.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage reports "d"-suffixed lookups through chiffred,
                                    ' which the next chiffrage call may overwrite, so the value is
                                    ' copied at once.
                                    chiffre2d = chiffred
                                    ' Snapping to the exact slot matters because the neighbour
                                    ' scans that follow compare Top and Left with strict equality,
                                    ' not with the ±10 tolerance.
                                    triangle22_6.Top = ctrl.Top
                                    triangle22_6.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as placed, so later drops of other
                                    ' pieces can use it as an anchor and it is not treated as
                                    ' free.
                                    triangle22_6.Enabled = False
                                    trg1 = 1
                                Else
                                    'le triangle n’est pas validé on le replace sur le socle
                                    triangle22_6.Top = triangle22_1.Top
                                    triangle22_6.Left = triangle22_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next
        ' With the piece snapped, a second placed piece exactly 30 px to its right shares an edge
        ' with its chiffre1d side.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The neighbour's left side is read, hence the "g" suffix, and it
                                ' must report 1 or 4.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: the piece snapped at Left 230, Top 100 matches a placed
                                ' piece at exactly Left 260, Top 100.
                                If triangle22_6.Left + 30 = ctrl2.Left And triangle22_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' Kept for the second operand row of the calculation form.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        'le triangle n’est pas validé on le replace sur le socle
                                        triangle22_6.Top = triangle22_1.Top
                                        triangle22_6.Left = triangle22_1.Left
                                        triangle22_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Looks for a placed piece exactly 53 px above, whose "b" side faces this piece's
        ' chiffre1h side.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: the piece at Top 153, Left 230 matches a placed piece
                                ' at Top 100, Left 230.
                                If triangle22_6.Top - 53 = ctrl3.Top And triangle22_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        'le triangle n’est pas validé on le replace sur le socle
                                        triangle22_6.Top = triangle22_1.Top
                                        triangle22_6.Left = triangle22_1.Left
                                        triangle22_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard: the even-suffixed pieces (2, 4, 6) are checked for an exact Top/Left
        ' match. It runs whether or not the piece snapped, but when nothing snapped it only fires
        ' if the raw drop position equals a placed piece's position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle22_6 has an even suffix and is disabled once snapped, so
                            ' without the name test it would always collide with itself.
                            If triangle22_6.Top = ctrl4.Top And triangle22_6.Left = ctrl4.Left And ctrl4.Name <> "triangle22_6" Then
                                ' Sending the piece back here also skips the calculation form and
                                ' the counter increment, because the method exits before reaching
                                ' them.
                                triangle22_6.Enabled = True
                                triangle22_6.Top = triangle22_1.Top
                                triangle22_6.Left = triangle22_1.Left
                                triangle22_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        If trg1 = 1 Then
            ' A new calculseul form is created for every successful drop and shown before its
            ' fields are filled; the handler keeps running after Show.
            Dim calc As New calculseul
            calc.Show()
            ' operation selects the sign: 1 addition, 2 subtraction, 3 multiplication, 4 division.
            ' Any other value leaves these three boxes untouched.
            If operation = 1 Then
                calc.chiffre1.Text = chiffre2d
                calc.chiffre2.Text = chiffre1g
                calc.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The greater value goes first. With equal values the piece's own value is written
                ' first, which shows the same text either way.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2; for example, Rnd
                ' = 0.7 gives Int(2.4) = 2. Randomize reseeds from the system timer before each
                ' draw.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Like subtraction, division puts the greater value first, so the first operand is
                ' not the smaller one.
                If chiffre2d > chiffre1g Then
                    calc.chiffre1.Text = chiffre2d
                    calc.chiffre2.Text = chiffre1g
                Else
                    calc.chiffre1.Text = chiffre1g
                    calc.chiffre2.Text = chiffre2d
                End If
                calc.signe1.Text = ":"
            End If
            'et pareil pour les autres elements du calcul s'ils existent
            If trd1 = 1 Then
                ' The second row pairs the right neighbour's chiffre3g with this piece's
                ' chiffre1d, using the same per-operation ordering rules as the first row.
                If operation = 1 Then
                    calc.chiffre3.Text = chiffre3g
                    calc.chiffre4.Text = chiffre1d
                    calc.signe2.Text = "+"
                ElseIf operation = 2 Then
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
                    mul = Int((2 * Rnd()) + 1)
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

            ' The third row pairs the upper neighbour's chiffre4b with this piece's chiffre1h.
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
                    mul = Int((2 * Rnd()) + 1)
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

            ' Without a right neighbour, the second row is shown as "/" and its result box is
            ' disabled, so only existing pairs can be answered.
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
            ' The total box is disabled only when the first row is the only pair, since a total
            ' has nothing to combine.
            If trd1 = 0 And trh1 = 0 Then
                calc.total.Text = "/"
                calc.total.Enabled = False
            End If

            If chiffremultiple = 1 Then 'jeu avec le chiffre multiple commun
                ' In the common-multiplier game, each operand label gets the "nombrechiffre x"
                ' prefix. m1 and m2 are always set, and the other labels only for rows that exist.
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

        'même schéma pour tous les cas
        If trg1 = 0 Then
            ' Reached only when the right-of-anchor layout failed without rejection; now the piece
            ' is tried immediately to the left of an odd-suffixed placed piece.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle22_6.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's left side faces this piece's chiffre1d side, so the
                                ' "g" value is looked up and must be 1 or 4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same ±10 window, centred on ctrl.Left - 30. Example: anchor at
                                ' Left 200, Top 100, piece at Left 163, Top 104 gives 163 - 170 =
                                ' -7 and 4, so it snaps to Left 170, Top 100.
                                If triangle22_6.Top - ctrl.Top <= 10 And triangle22_6.Top - ctrl.Top >= -10 And triangle22_6.Left - (ctrl.Left - 30) <= 10 And triangle22_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle22_6.Top = ctrl.Top
                                        triangle22_6.Left = ctrl.Left - 30
                                        triangle22_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this layout and is not read
                                        ' anywhere in this method.
                                        gauche = 1
                                    Else
                                        'le triangle n’est pas validé on le replace sur le socle
                                        triangle22_6.Top = triangle22_1.Top
                                        triangle22_6.Left = triangle22_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' A second neighbour exactly 30 px to the left of the snapped piece faces its
            ' chiffre1g side with its "d" side.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle22_6.Left - 30 = ctrl2.Left And triangle22_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            'le triangle n’est pas validé on le replace sur le socle
                                            triangle22_6.Top = triangle22_1.Top
                                            triangle22_6.Left = triangle22_1.Left
                                            triangle22_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' As in the first layout, a placed piece exactly 53 px above contributes its "b" value
            ' for the third row.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle22_6.Top - 53 = ctrl3.Top And triangle22_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            'le triangle n’est pas validé on le replace sur le socle
                                            triangle22_6.Top = triangle22_1.Top
                                            triangle22_6.Left = triangle22_1.Left
                                            triangle22_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same even-suffix overlap guard, now applied to the left-of-anchor placement.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle22_6.Top = ctrl4.Top And triangle22_6.Left = ctrl4.Left And ctrl4.Name <> "triangle22_6" Then
                                    triangle22_6.Enabled = True
                                    triangle22_6.Top = triangle22_1.Top
                                    triangle22_6.Left = triangle22_1.Left
                                    triangle22_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg2 = 1 Then
                Dim calc As New calculseul
                calc.Show()
                If operation = 1 Then
                    ' First row pairs the anchor's chiffre2g with this piece's chiffre1d.
                    calc.chiffre1.Text = chiffre2g
                    calc.chiffre2.Text = chiffre1d
                    calc.signe1.Text = "+"
                ElseIf operation = 2 Then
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
                    mul = Int((2 * Rnd()) + 1)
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
                'et pareil pour les autres elements du calcul s'ils existent
                If trd2 = 1 Then
                    If operation = 1 Then
                        ' Second row pairs the left neighbour's chiffre3d with this piece's
                        ' chiffre1g.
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
                        mul = Int((2 * Rnd()) + 1)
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

                If trh2 = 1 Then
                    If operation = 1 Then
                        ' Third row again pairs the upper neighbour's chiffre4b with chiffre1h,
                        ' the same fields the first layout uses.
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
                        mul = Int((2 * Rnd()) + 1)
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

                ' The empty-row handling matches the first layout, driven by trd2 and trh2.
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

                If chiffremultiple = 1 Then 'jeu avec le chiffre multiple commun
                    ' Labels follow the same rule: m1/m2 always, m3–m6 only for rows present in
                    ' this layout.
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

        If trg1 = 0 And trg2 = 0 Then
            ' Last layout, tried only if both side-by-side layouts failed: the piece sits directly
            ' under an odd-suffixed placed piece.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle22_6.Top < socle1.Top - triangle1_1.Height Then
                                ' The anchor's "b" side faces this piece's chiffre1h side and must
                                ' report 3 or 4.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is centred on ctrl.Top + 53. Example: anchor at Top
                                ' 100, Left 200, piece at Top 158, Left 204 gives 158 - 100 - 53 =
                                ' 5 and 4, so it snaps to Top 153, Left 200.
                                If triangle22_6.Top - ctrl.Top - 53 <= 10 And triangle22_6.Top - ctrl.Top - 53 >= -10 And triangle22_6.Left - ctrl.Left <= 10 And triangle22_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle22_6.Top = ctrl.Top + 53
                                        triangle22_6.Left = ctrl.Left
                                        triangle22_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        'le triangle n’est pas validé on le replace sur le socle
                                        triangle22_6.Top = triangle22_1.Top
                                        triangle22_6.Left = triangle22_1.Left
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
                                    ' Below the anchor, a placed piece exactly 30 px to the left
                                    ' faces chiffre1g with its "d" side.
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle22_6.Left - 30 = ctrl2.Left And triangle22_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            'le triangle n’est pas validé on le replace sur le socle
                                            triangle22_6.Top = triangle22_1.Top
                                            triangle22_6.Left = triangle22_1.Left
                                            triangle22_6.Enabled = True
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
                                    ' A placed piece exactly 30 px to the right faces chiffre1d
                                    ' with its "g" side; its value is stored in chiffre4g and
                                    ' flagged by trh3, which feeds the third row.
                                    If triangle22_6.Left + 30 = ctrl3.Left And triangle22_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            'le triangle n’est pas validé on le replace sur le socle
                                            triangle22_6.Top = triangle22_1.Top
                                            triangle22_6.Left = triangle22_1.Left
                                            triangle22_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Same even-suffix overlap guard, for the below-anchor placement.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle22_6.Top = ctrl4.Top And triangle22_6.Left = ctrl4.Left And ctrl4.Name <> "triangle22_6" Then
                                    triangle22_6.Enabled = True
                                    triangle22_6.Top = triangle22_1.Top
                                    triangle22_6.Left = triangle22_1.Left
                                    triangle22_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            If trg3 = 1 Then
                Dim calc As New calculseul
                calc.Show()
                If operation = 1 Then
                    ' First row pairs the anchor's chiffre2b with this piece's chiffre1h.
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
                    mul = Int((2 * Rnd()) + 1)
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
                'et pareil pour les autres elements du calcul s'ils existent
                If trd3 = 1 Then
                    If operation = 1 Then
                        ' Second row pairs the left neighbour's chiffre3d with chiffre1g.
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
                        mul = Int((2 * Rnd()) + 1)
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

                If trh3 = 1 Then
                    If operation = 1 Then
                        ' Third row pairs the right neighbour's chiffre4g with chiffre1d, unlike
                        ' the other layouts, where this row holds the upper neighbour.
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
                        mul = Int((2 * Rnd()) + 1)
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

                ' Empty rows are marked and disabled exactly as in the other two layouts, here via
                ' trd3 and trh3.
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

                If chiffremultiple = 1 Then 'jeu avec le chiffre multiple commun
                    ' The common-multiplier prefix follows the same row rules, driven by trd3 and
                    ' trh3.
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

        ' Covers a drop in the base area, a drop where no anchor lay within the ±10 window, and a
        ' drop in no snap layout; all of them go back to triangle22_1's position without changing
        ' Enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            'le triangle n’est pas validé on le replace sur le socle
            triangle22_6.Top = triangle22_1.Top
            triangle22_6.Left = triangle22_1.Left
        End If

        ' At most one layout can succeed per drop, so each accepted placement adds exactly one to
        ' the counter, which is echoed in the compteur label.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
