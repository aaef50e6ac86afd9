Partial Public Class jeua4
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Runs on every mouse release over triangle23_2. Because the three placement branches are
    ''' guarded by trg1 and trg2, at most one calculseul form is opened per release. Every early
    ''' Exit Sub returns the piece to triangle23_1's position without a form and without touching
    ''' the counter.
    ''' </summary>
    Private Sub triangle23_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle23_2.MouseUpEvent
        ' w, x and y belong to the right-snap, left-snap and below-snap branches respectively;
        ' only the branch that succeeds creates its form.
        Dim w As calculseul
        Dim x As calculseul
        Dim y As calculseul
        ' The right button hides this piece and shows triangle23_3 in front, and the snap search
        ' below does not run for triangle23_2.
        If e.button = 2 Then
            triangle23_2.Visible = False
            triangle23_3.Visible = True
            triangle23_3.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears the shared _mouseDown flag, but any button other than the
        ' right one still goes on to the snap search below.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These are form-level fields, so they keep values from the previous release; they must be
        ' zeroed here or the branch choices at the trg1/trg2 tests further down would follow stale
        ' results.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These fixed numbers for this piece's sides are paired with the neighbours' numbers in
        ' the calculation forms: chiffre1g with a right neighbour's value, chiffre1d with a left
        ' neighbour's, chiffre1h with the piece above.
        chiffre1g = 3
        chiffre1d = 8
        chiffre1h = 7
        'Il regarde si deux triangles sont côtes à côtes 
        For a = 1 To 61
            ' Only odd-suffixed names (_1, _3, _5) are tried as neighbours here, for rows 1 to 61,
            ' so triangle23_2 itself is never matched; even suffixes are checked later only for
            ' overlap.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' The whole Panel1 control list is scanned once for every candidate name, so each
                ' pass costs 61 × 3 full scans of the panel.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False marks a piece that has already been snapped, as this
                        ' handler does below. The drop must also be higher than the socle by more
                        ' than one piece height: with socle1.Top = 400 and triangle1_1.Height =
                        ' 53, Top must be below 347.
                        If ctrl.Enabled = False And triangle23_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the 8-letter prefix "triangle", so for
                            ' triangle23_1 this yields "coul23_1d", naming the neighbour's side
                            ' that faces this piece.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle is given couleur1, and the shared couleur field is
                            ' what the tests below read after the call.
                            couleur_triangle()
                            ' Accepts a drop within ±10 px of the spot 30 px right of the
                            ' neighbour. Example: neighbour at (100, 200) and piece at (135, 195)
                            ' give offsets 135 − 130 = 5 and 195 − 200 = −5, so both pass and the
                            ' piece snaps to (130, 200).
                            If ((triangle23_2.Top - ctrl.Top) <= 10 And (triangle23_2.Top - ctrl.Top >= -10) And ((triangle23_2.Left - (ctrl.Left + 30) <= 10 And (triangle23_2.Left - (ctrl.Left + 30) >= -10)))) Then
                                ' The neighbour's facing side must have colour code 1 or 4; any
                                ' other value sends the piece back home and ends the handler.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the name in chiffre, and its result is taken
                                    ' from chiffred, which is copied into chiffre2d for the form.
                                    chiffrage()
                                    'Il fait deux chiffres supplémentaires
                                    chiffre2d = chiffred
                                    ' The piece is moved exactly onto the grid spot, so the
                                    ' exact-equality tests in the next two scans can match.
                                    triangle23_2.Top = ctrl.Top
                                    triangle23_2.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, so later releases of
                                    ' other pieces treat it as a neighbour.
                                    triangle23_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Enabled is not reset on this path because the piece has not
                                    ' been disabled in this branch yet.
                                    triangle23_2.Top = triangle23_1.Top
                                    triangle23_2.Left = triangle23_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'à partir d'ici je cherche toujours dans trg1
        If trg1 = 1 Then
            ' The second scan runs only after a snap and compares exact coordinates, because the
            ' piece now sits on the grid.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Looks for a placed piece exactly 30 px to the right at the same
                                ' Top; its left-facing ("g") colour is what gets tested.
                                If (triangle23_2.Left + 30) = ctrl2.Left And triangle23_2.Top = ctrl2.Top Then
                                    ' A right-hand neighbour must show colour 3 or 4. On a
                                    ' mismatch the whole snap is undone, including the first
                                    ' neighbour, because the method exits before any form is
                                    ' built.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        'Il fait 2 chiffres supplémentaires
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Enabled is restored here because the first scan already
                                        ' disabled the piece when it snapped.
                                        triangle23_2.Top = triangle23_1.Top
                                        triangle23_2.Left = triangle23_1.Left
                                        triangle23_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Third scan: a placed piece exactly 53 px higher at the same Left, tested on its "b" side
        ' with colour 2 or 4. Example: piece at (130, 200) matches a piece at (130, 147).
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If (triangle23_2.Top - 53) = ctrl3.Top And triangle23_2.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        'Il fait deux chiffres supplémentaires
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle23_2.Top = triangle23_1.Top
                                        triangle23_2.Left = triangle23_1.Left
                                        triangle23_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'à partir d'ici je cherche un triangle qui communiquera un nouveau tableau de calcul je cherche toujours si triangle23_2 est caché derrière d'autres triangles 
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps triangle23_2, which has an even suffix and may
                            ' now be disabled, from counting as overlapping itself.
                            If triangle23_2.Top = ctrl4.Top And triangle23_2.Left = ctrl4.Left And ctrl4.Name <> "triangle23_2" Then
                                ' Re-enabling undoes the Enabled = False set by a snap, so the
                                ' piece can be dragged again.
                                triangle23_2.Enabled = True
                                triangle23_2.Top = triangle23_1.Top
                                triangle23_2.Left = triangle23_1.Left
                                triangle23_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'il affiche le tableau de multiplication
        If trg1 = 1 Then
            ' The form is shown before its fields are filled, so the values appear as soon as they
            ' are assigned.
            w = New calculseul
            w.Show()
            ' operation picks the sign and operand order: 1 is addition, 2 subtraction, 3
            ' multiplication and 4 division, and any other value leaves the first row unfilled.
            If operation = 1 Then
                w.chiffre1.Text = chiffre2d
                w.chiffre2.Text = chiffre1g
                w.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first. When the two are equal the Else branch
                ' runs, so chiffre1g comes first.
                If chiffre2d > chiffre1g Then
                    w.chiffre1.Text = chiffre2d
                    w.chiffre2.Text = chiffre1g
                Else
                    w.chiffre1.Text = chiffre1g
                    w.chiffre2.Text = chiffre2d
                End If
                w.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Int(2 * Rnd() + 1) is 1 or 2 because Rnd is in [0, 1); e.g. Rnd = 0.7 gives
                ' Int(2.4) = 2, which puts chiffre1g first. Randomize reseeds before each draw.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    w.chiffre1.Text = chiffre2d
                    w.chiffre2.Text = chiffre1g
                Else
                    w.chiffre1.Text = chiffre1g
                    w.chiffre2.Text = chiffre2d
                End If
                w.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, with the same tie
                ' rule.
                If chiffre2d > chiffre1g Then
                    w.chiffre1.Text = chiffre2d
                    w.chiffre2.Text = chiffre1g
                Else
                    w.chiffre1.Text = chiffre1g
                    w.chiffre2.Text = chiffre2d
                End If
                w.signe1.Text = ":"
            End If
            ' The second row is filled only if the right-hand neighbour matched, pairing chiffre3g
            ' with this piece's chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then
                    w.chiffre3.Text = chiffre3g
                    w.chiffre4.Text = chiffre1d
                    w.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        w.chiffre3.Text = chiffre3g
                        w.chiffre4.Text = chiffre1d
                    Else
                        w.chiffre3.Text = chiffre1d
                        w.chiffre4.Text = chiffre3g
                    End If
                    w.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        w.chiffre3.Text = chiffre3g
                        w.chiffre4.Text = chiffre1d
                    Else
                        w.chiffre3.Text = chiffre1d
                        w.chiffre4.Text = chiffre3g
                    End If
                    w.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        w.chiffre3.Text = chiffre3g
                        w.chiffre4.Text = chiffre1d
                    Else
                        w.chiffre3.Text = chiffre1d
                        w.chiffre4.Text = chiffre3g
                    End If
                    w.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the value of the piece above (chiffre4b) with chiffre1h, under
            ' the same operation rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    w.chiffre5.Text = chiffre4b
                    w.chiffre6.Text = chiffre1h
                    w.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        w.chiffre5.Text = chiffre4b
                        w.chiffre6.Text = chiffre1h
                    Else
                        w.chiffre5.Text = chiffre1h
                        w.chiffre6.Text = chiffre4b
                    End If
                    w.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        w.chiffre5.Text = chiffre4b
                        w.chiffre6.Text = chiffre1h
                    Else
                        w.chiffre5.Text = chiffre1h
                        w.chiffre6.Text = chiffre4b
                    End If
                    w.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        w.chiffre5.Text = chiffre4b
                        w.chiffre6.Text = chiffre1h
                    Else
                        w.chiffre5.Text = chiffre1h
                        w.chiffre6.Text = chiffre4b
                    End If
                    w.signe3.Text = ":"
                End If
            End If
            ' Rows with no neighbour are shown as "/" and their result box is disabled, so only
            ' real pairs can be answered.
            If trd1 = 0 Then
                w.chiffre3.Text = "/"
                w.chiffre4.Text = "/"
                w.resultat2.Text = "/"
                w.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                w.chiffre5.Text = "/"
                w.chiffre6.Text = "/"
                w.resultat3.Text = "/"
                w.resultat3.Enabled = False
            End If
            ' The total box is disabled only when both extra rows are missing; with at least one
            ' extra row it stays usable.
            If trd1 = 0 And trh1 = 0 Then
                w.total.Text = "/"
                w.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand of the rows in use gets nombrechiffre and "
            ' x" in front of it; the labels of unused rows keep their text.
            If chiffremultiple = 1 Then
                w.m1.Text = nombrechiffre & " x"
                w.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    w.m3.Text = nombrechiffre & " x"
                    w.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    w.m5.Text = nombrechiffre & " x"
                    w.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' The left-snap search runs only when no right-side snap happened. The guards below make
        ' these three searches exclusive, so one release never opens more than one form.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle23_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target here is 30 px left of the neighbour. Example:
                                ' neighbour at (100, 200) and piece at (72, 206) give offsets 72 −
                                ' 70 = 2 and 6, so the piece snaps to (70, 200).
                                If ((triangle23_2.Top - ctrl.Top) <= 10 And (triangle23_2.Top - ctrl.Top) >= -10 And ((triangle23_2.Left - (ctrl.Left - 30)) <= 10 And (triangle23_2.Left - (ctrl.Left - 30) >= -10))) Then
                                    ' The neighbour's left-facing ("g") side must have colour 3 or
                                    ' 4; its number goes into chiffre2g.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        'Il fait deux chiffres supplémentaires
                                        chiffre2g = chiffreg
                                        triangle23_2.Top = ctrl.Top
                                        triangle23_2.Left = ctrl.Left - 30
                                        triangle23_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this left-snap path and is not
                                        ' reset at the start of the handler, so it keeps its value
                                        ' across releases.
                                        gauche = 1
                                    Else
                                        triangle23_2.Top = triangle23_1.Top
                                        triangle23_2.Left = triangle23_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After the left snap, this looks for a placed piece a further 30 px to the left,
            ' tested on its "d" side with colour 1 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Exact match: with triangle23_2 at Left 70, only a piece at
                                    ' Left 40 and the same Top qualifies.
                                    If (triangle23_2.Left - 30) = ctrl2.Left And triangle23_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            'Il fait deux chiffres supplémentaires
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle23_2.Top = triangle23_1.Top
                                            triangle23_2.Left = triangle23_1.Left
                                            triangle23_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The piece above is found exactly 53 px higher, as in the right-snap branch, and
            ' fills chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If (triangle23_2.Top - 53) = ctrl3.Top And triangle23_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            'Il fait deux chiffres supplémentaires
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle23_2.Top = triangle23_1.Top
                                            triangle23_2.Left = triangle23_1.Left
                                            triangle23_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap check is repeated because the left snap may have moved the piece
            ' onto a spot held by an even-suffixed piece.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle23_2.Top = ctrl4.Top And triangle23_2.Left = ctrl4.Left And ctrl4.Name <> "triangle23_2" Then
                                    triangle23_2.Enabled = True
                                    triangle23_2.Top = triangle23_1.Top
                                    triangle23_2.Left = triangle23_1.Left
                                    triangle23_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In the left-snap form the neighbour's value chiffre2g is paired with chiffre1d, the
            ' constant for the side that faces it.
            If trg2 = 1 Then
                x = New calculseul
                x.Show()
                ' The sign and ordering rules are the same as in the first form; on equal values
                ' this piece's constant comes first for subtraction and division.
                If operation = 1 Then
                    x.chiffre1.Text = chiffre2g
                    x.chiffre2.Text = chiffre1d
                    x.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        x.chiffre1.Text = chiffre2g
                        x.chiffre2.Text = chiffre1d
                    Else
                        x.chiffre1.Text = chiffre1d
                        x.chiffre2.Text = chiffre2g
                    End If
                    x.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        x.chiffre1.Text = chiffre2g
                        x.chiffre2.Text = chiffre1d
                    Else
                        x.chiffre1.Text = chiffre1d
                        x.chiffre2.Text = chiffre2g
                    End If
                    x.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        x.chiffre1.Text = chiffre2g
                        x.chiffre2.Text = chiffre1d
                    Else
                        x.chiffre1.Text = chiffre1d
                        x.chiffre2.Text = chiffre2g
                    End If
                    x.signe1.Text = ":"
                End If
                ' The second row pairs the far-left piece's chiffre3d with chiffre1g.
                If trd2 = 1 Then
                    If operation = 1 Then
                        x.chiffre3.Text = chiffre3d
                        x.chiffre4.Text = chiffre1g
                        x.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            x.chiffre3.Text = chiffre3d
                            x.chiffre4.Text = chiffre1g
                        Else
                            x.chiffre3.Text = chiffre1g
                            x.chiffre4.Text = chiffre3d
                        End If
                        x.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            x.chiffre3.Text = chiffre3d
                            x.chiffre4.Text = chiffre1g
                        Else
                            x.chiffre3.Text = chiffre1g
                            x.chiffre4.Text = chiffre3d
                        End If
                        x.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            x.chiffre3.Text = chiffre3d
                            x.chiffre4.Text = chiffre1g
                        Else
                            x.chiffre3.Text = chiffre1g
                            x.chiffre4.Text = chiffre3d
                        End If
                        x.signe2.Text = ":"
                    End If
                End If
                ' The third row pairs chiffre4b with chiffre1h, as in the right-snap form.
                If trh2 = 1 Then
                    If operation = 1 Then
                        x.chiffre5.Text = chiffre4b
                        x.chiffre6.Text = chiffre1h
                        x.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            x.chiffre5.Text = chiffre4b
                            x.chiffre6.Text = chiffre1h
                        Else
                            x.chiffre5.Text = chiffre1h
                            x.chiffre6.Text = chiffre4b
                        End If
                        x.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            x.chiffre5.Text = chiffre4b
                            x.chiffre6.Text = chiffre1h
                        Else
                            x.chiffre5.Text = chiffre1h
                            x.chiffre6.Text = chiffre4b
                        End If
                        x.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            x.chiffre5.Text = chiffre4b
                            x.chiffre6.Text = chiffre1h
                        Else
                            x.chiffre5.Text = chiffre1h
                            x.chiffre6.Text = chiffre4b
                        End If
                        x.signe3.Text = ":"
                    End If
                End If
                ' Missing rows get "/" and a disabled result box, and the total is disabled only
                ' when both are missing.
                If trd2 = 0 Then
                    x.chiffre3.Text = "/"
                    x.chiffre4.Text = "/"
                    x.resultat2.Text = "/"
                    x.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    x.chiffre5.Text = "/"
                    x.chiffre6.Text = "/"
                    x.resultat3.Text = "/"
                    x.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    x.total.Text = "/"
                    x.total.Enabled = False
                End If
                ' The multiple prefix is applied only to the rows that have a neighbour.
                If chiffremultiple = 1 Then
                    x.m1.Text = nombrechiffre & " x"
                    x.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        x.m3.Text = nombrechiffre & " x"
                        x.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        x.m5.Text = nombrechiffre & " x"
                        x.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' The below-snap search runs only when neither side snap happened.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle23_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target is 53 px below the neighbour at the same Left.
                                ' Example: neighbour at (100, 147) and piece at (104, 195) give
                                ' offsets 195 − 147 − 53 = −5 and 4, so the piece snaps to (100,
                                ' 200).
                                If ((triangle23_2.Top - ctrl.Top - 53) <= 10 And (triangle23_2.Top - ctrl.Top - 53) >= -10 And ((triangle23_2.Left - ctrl.Left) <= 10 And (triangle23_2.Left - ctrl.Left) >= -10)) Then
                                    ' The upper neighbour's "b" side must have colour 2 or 4; its
                                    ' number becomes chiffre2b.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        'Il fait deux chiffres supplémentaires
                                        chiffre2b = chiffreb
                                        ' The piece is placed exactly 53 px under the neighbour so
                                        ' the exact side checks that follow can match.
                                        triangle23_2.Top = ctrl.Top + 53
                                        triangle23_2.Left = ctrl.Left
                                        triangle23_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle23_2.Top = triangle23_1.Top
                                        triangle23_2.Left = triangle23_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After the below snap, this checks for a piece exactly 30 px to the left ("d" side,
            ' colour 1 or 4), which fills chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If (triangle23_2.Left - 30) = ctrl2.Left And triangle23_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            'il faut que l'on mettent ces chiffres dans des tableaux de calcul
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle23_2.Top = triangle23_1.Top
                                            triangle23_2.Left = triangle23_1.Left
                                            triangle23_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This then checks for a piece exactly 30 px to the right ("g" side, colour 3 or 4),
            ' which fills chiffre4g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If (triangle23_2.Left + 30) = ctrl3.Left And triangle23_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            'Il fait deux chiffres supplémentaires
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle23_2.Top = triangle23_1.Top
                                            triangle23_2.Left = triangle23_1.Left
                                            triangle23_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap check is repeated for the below-snap position, with the same undo on an
            ' exact match.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle23_2.Top = ctrl4.Top And triangle23_2.Left = ctrl4.Left And ctrl4.Name <> "triangle23_2" Then
                                    triangle23_2.Enabled = True
                                    triangle23_2.Top = triangle23_1.Top
                                    triangle23_2.Left = triangle23_1.Left
                                    triangle23_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'on a 3 chiffres dans 3 tableaux différents
            If trg3 = 1 Then
                ' The below-snap form pairs chiffre2b with chiffre1h in its first row.
                y = New calculseul
                y.Show()
                ' The same operation codes apply; for subtraction and division the larger of
                ' chiffre2b and chiffre1h comes first, and on a tie chiffre1h does.
                If operation = 1 Then
                    y.chiffre1.Text = chiffre2b
                    y.chiffre2.Text = chiffre1h
                    y.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        y.chiffre1.Text = chiffre2b
                        y.chiffre2.Text = chiffre1h
                    Else
                        y.chiffre1.Text = chiffre1h
                        y.chiffre2.Text = chiffre2b
                    End If
                    y.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        y.chiffre1.Text = chiffre2b
                        y.chiffre2.Text = chiffre1h
                    Else
                        y.chiffre1.Text = chiffre1h
                        y.chiffre2.Text = chiffre2b
                    End If
                    y.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        y.chiffre1.Text = chiffre2b
                        y.chiffre2.Text = chiffre1h
                    Else
                        y.chiffre1.Text = chiffre1h
                        y.chiffre2.Text = chiffre2b
                    End If
                    y.signe1.Text = ":"
                End If
                ' The second row pairs the left piece's chiffre3d with chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        y.chiffre3.Text = chiffre3d
                        y.chiffre4.Text = chiffre1g
                        y.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            y.chiffre3.Text = chiffre3d
                            y.chiffre4.Text = chiffre1g
                        Else
                            y.chiffre3.Text = chiffre1g
                            y.chiffre4.Text = chiffre3d
                        End If
                        y.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            y.chiffre3.Text = chiffre3d
                            y.chiffre4.Text = chiffre1g
                        Else
                            y.chiffre3.Text = chiffre1g
                            y.chiffre4.Text = chiffre3d
                        End If
                        y.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            y.chiffre3.Text = chiffre3d
                            y.chiffre4.Text = chiffre1g
                        Else
                            y.chiffre3.Text = chiffre1g
                            y.chiffre4.Text = chiffre3d
                        End If
                        y.signe2.Text = ":"
                    End If
                End If
                ' The third row pairs the right piece's chiffre4g with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        y.chiffre5.Text = chiffre4g
                        y.chiffre6.Text = chiffre1d
                        y.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            y.chiffre5.Text = chiffre4g
                            y.chiffre6.Text = chiffre1d
                        Else
                            y.chiffre5.Text = chiffre1d
                            y.chiffre6.Text = chiffre4g
                        End If
                        y.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            y.chiffre5.Text = chiffre4g
                            y.chiffre6.Text = chiffre1d
                        Else
                            y.chiffre5.Text = chiffre1d
                            y.chiffre6.Text = chiffre4g
                        End If
                        y.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            y.chiffre5.Text = chiffre4g
                            y.chiffre6.Text = chiffre1d
                        Else
                            y.chiffre5.Text = chiffre1d
                            y.chiffre6.Text = chiffre4g
                        End If
                        y.signe3.Text = ":"
                    End If
                End If
                ' Missing rows are filled with "/" as in the other forms, and the total is
                ' disabled only if both are absent.
                If trd3 = 0 Then
                    y.chiffre3.Text = "/"
                    y.chiffre4.Text = "/"
                    y.resultat2.Text = "/"
                    y.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    y.chiffre5.Text = "/"
                    y.chiffre6.Text = "/"
                    y.resultat3.Text = "/"
                    y.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    y.total.Text = "/"
                    y.total.Enabled = False
                End If
                ' The nombrechiffre prefix is used on the first row and on each extra row that has
                ' a neighbour.
                If chiffremultiple = 1 Then
                    y.m1.Text = nombrechiffre & " x"
                    y.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        y.m3.Text = nombrechiffre & " x"
                        y.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        y.m5.Text = nombrechiffre & " x"
                        y.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Nothing snapped, including a drop at or below the socle line, so the piece returns to
        ' triangle23_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle23_2.Top = triangle23_1.Top
            triangle23_2.Left = triangle23_1.Left
        End If
        ' The counter goes up by one per successful release, whatever the number of sides matched,
        ' and compteur shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
