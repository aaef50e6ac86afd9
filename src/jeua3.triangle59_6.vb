' Handles the release of one draggable triangle picture on Panel1: a right click swaps it for
' triangle59_1, and a drop tries to attach it to a triangle already fixed on the board. Up to
' three attempts run in order: as the right-hand neighbour of a fixed piece, then as its left-hand
' neighbour, then directly below it. Each later attempt runs only if the earlier ones found no
' partner, and the first match snaps the piece into place, disables it and looks for further
' touching sides. couleur_triangle and chiffrage take no arguments: the code sets couleur1 or
' chiffre just before each call and reads the outcome from couleur, chiffred, chiffreg or
' chiffreb. A successful placement opens a calculseul form with one row per touching side and
' raises the placed-piece counter, while a refused side or an overlap sends the piece back to
' triangle59_1's spot.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' The handler can end early through Exit Sub on a right click, on a refused side value or on
    ''' an overlap with a fixed even-suffixed piece. In each of those cases no calculseul form is
    ''' opened and compteurtriangle is left unchanged.
    ''' </summary>
    Private Sub triangle59_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle59_6.MouseUpEvent
        Dim calcul As calculseul
        Dim calcul1 As calculseul
        Dim calcul2 As calculseul
        'Verifier si la position du triangle correspond a une place libre qui n'a pas deja recu un triangle


        If e.button = 2 Then
            ' A right click (button 2) swaps this piece for triangle59_1: this one is hidden and
            ' the other is shown in front, and no placement logic runs.
            triangle59_6.Visible = False
            triangle59_1.Visible = True
            triangle59_1.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then
            ' Only a left release clears _mouseDown; a release of any other button except 2 still
            ' goes through placement with the flag untouched.
            _mouseDown = False
        End If
        ' trg1, trg2 and trg3 record which attempt attached the piece: right of, left of or below
        ' a fixed piece. Because of the guards further down, at most one of them ends up at 1.
        trg1 = 0 'Pour eviter de placer un triangle quand tout les cases sont rem

        ' trd1 and trh1 mark a second and a third contact found after attempt one succeeded; each
        ' one switches on one extra row of the calculseul form.
        trd1 = 0
        trh1 = 0

        ' trd2 and trh2 do the same for attempt two, which places the piece on the left of a fixed
        ' piece.
        trg2 = 0 'Pour eviter de placer le triangle dans la case libre d'a coté
        trd2 = 0
        trh2 = 0

        ' trd3 and trh3 do the same for attempt three, which places the piece below a fixed piece.
        trg3 = 0 'Pour eviter de placer le triangle dans la case libre d'a coté
        trd3 = 0
        trh3 = 0

        ' These are this piece's own numbers: 1 on its g side, 9 on its d side and 3 on the side
        ' paired with a piece above. They are the fixed second operand in every calculseul row
        ' built below.
        chiffre1g = 1 'initialisations
        chiffre1d = 9
        chiffre1h = 3

        'case a gauche
        For a = 1 To 61
            ' Only odd suffixes 1, 3 and 5 are tried as partners here. Each built name is matched
            ' against every control on Panel1, so the nested loops make 61 × 3 = 183 full passes
            ' over Panel1.Controls.
            For b = 1 To 5 Step 2
                ' For example, a = 12 and b = 3 give "triangle12_3".
                triangle = "triangle" & CStr(a) & "_" & CStr(b)

                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate counts only if it is already fixed (disabled) and the drop
                        ' lies higher than socle1's top minus one triangle height. A drop lower
                        ' down never attaches in this attempt.
                        If ctrl.Enabled = False And triangle59_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid starting at position 9 skips the eight letters of "triangle", so
                            ' "triangle12_3" becomes "coul12_3d", the d side of that candidate.
                            ' couleur_triangle runs for every fixed candidate, even one that is
                            ' out of reach.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop is accepted within 10 pixels either way of the spot 30
                            ' pixels right of the candidate, on the same row. A candidate at Left
                            ' 200, Top 100 takes drops with Left 220 to 240 and Top 90 to 110.
                            If triangle59_6.Top - ctrl.Top <= 10 And triangle59_6.Top - ctrl.Top >= -10 And triangle59_6.Left - (ctrl.Left + 30) <= 10 And triangle59_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' For a d side, any couleur from 1 to 4 allows contact. Any other
                                ' value rejects the drop as soon as it falls inside the window.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffrage gets the same side name through chiffre and leaves
                                    ' the candidate's d-side number in chiffred. That number is
                                    ' copied to chiffre2d for the first form row, paired with
                                    ' chiffre1g.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset lets the neighbour scans below
                                    ' compare positions with plain equality instead of a
                                    ' tolerance. Disabling marks the piece as fixed, so later
                                    ' drops can use it as a partner.
                                    triangle59_6.Top = ctrl.Top
                                    triangle59_6.Left = ctrl.Left + 30
                                    triangle59_6.Enabled = False
                                    trg1 = 1
                                Else

                                    ' On a refused value the piece jumps back to where
                                    ' triangle59_1 sits and the handler stops. No form opens and
                                    ' the counter does not move.
                                    triangle59_6.Top = triangle59_1.Top
                                    triangle59_6.Left = triangle59_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next

        Next
        'triangles restants a droite
        If trg1 = 1 Then
            ' Once the piece is snapped, look for a fixed piece exactly 30 pixels further right on
            ' the same row, whose g side would then touch this piece.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & CStr(c) & "_" & CStr(d)

                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Equality is exact because the piece was just snapped. With this
                                ' piece at Left 230, only a candidate at Left 260 with the same
                                ' Top qualifies.
                                If triangle59_6.Left + 30 = ctrl2.Left And triangle59_6.Top = ctrl2.Top Then
                                    ' A g side accepts only couleur 2 or 4. Any other value undoes
                                    ' the placement made above: the piece is re-enabled, returned
                                    ' to triangle59_1's spot, and the handler ends.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the first operand of row 2, paired
                                        ' with this piece's chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else

                                        triangle59_6.Top = triangle59_1.Top
                                        triangle59_6.Left = triangle59_1.Left
                                        triangle59_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next

            Next
        End If
        'triangles restants en haut
        If trg1 = 1 Then
            ' Look for a fixed piece exactly 53 pixels higher at the same Left, whose b side faces
            ' this piece. With this piece at Top 300, only a candidate at Top 247 qualifies.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & CStr(f) & "_" & CStr(g)

                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle59_6.Top - 53 = ctrl3.Top And triangle59_6.Left = ctrl3.Left Then
                                    ' A b side accepts only couleur 3 or 4. chiffre4b then goes to
                                    ' row 3, paired with chiffre1h.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else

                                        triangle59_6.Top = triangle59_1.Top
                                        triangle59_6.Left = triangle59_1.Left
                                        triangle59_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next

            Next
        End If
        'verifier si une case libre a collé un triangle qu'il ne faut pas tourner
        For h = 1 To 61
            ' Even suffixes 2, 4 and 6 are checked here. If another fixed piece already sits at
            ' exactly this spot, the place is taken, so the piece is freed and sent back to
            ' triangle59_1's spot. This check also runs when trg1 is 0, and then it compares the
            ' unsnapped drop position.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test keeps this piece, whose own suffix 6 is in the scanned
                            ' range, from being found as its own overlap.
                            If triangle59_6.Top = ctrl4.Top And triangle59_6.Left = ctrl4.Left And ctrl4.Name <> "triangle59_6" Then
                                triangle59_6.Enabled = True
                                triangle59_6.Top = triangle59_1.Top
                                triangle59_6.Left = triangle59_1.Left
                                triangle59_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next

        Next
        ' One calculseul form is opened per successful placement, and operation picks the sign: 1
        ' gives "+", 2 gives "-", 3 gives "x" and 4 gives ":". Any other value leaves row 1's
        ' operands and sign unset.
        If trg1 = 1 Then
            calcul = New calculseul
            calcul.Show()
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' For "-" the operand that compares greater is written first. With chiffre2d at 7
                ' and chiffre1g at 1 the row reads 7 - 1; with chiffre2d at 0 it reads 1 - 0.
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
                ' Rnd returns a value from 0 up to but not including 1, so Int(2 × Rnd() + 1) is 1
                ' or 2 with about even odds. For "x" it only decides which operand comes first,
                ' and Randomize reseeds from the system timer each time.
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
                ' ":" uses the same greater-first order as "-".
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row 2 is filled only when a piece was found on the right. It pairs that piece's
            ' g-side number chiffre3g with this piece's chiffre1d under the same sign rules.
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


            ' Row 3 is filled only when a piece was found above. It pairs chiffre4b with
            ' chiffre1h.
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
            ' A row with no contact shows "/" in both operands and in its result box, and the box
            ' is disabled so it cannot be answered.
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
            ' With neither extra contact, total is blanked and disabled too, which leaves row 1 as
            ' the only question.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, every operand of each filled row gets a label made of
            ' nombrechiffre followed by " x". Labels m3 to m6 are written only for rows that had a
            ' contact.
            If chiffremultiple = 1 Then
                calcul.m1.Text = CStr(nombrechiffre) & " x"
                calcul.m2.Text = CStr(nombrechiffre) & " x"
                If trd1 = 1 Then
                    calcul.m3.Text = CStr(nombrechiffre) & " x"
                    calcul.m4.Text = CStr(nombrechiffre) & " x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = CStr(nombrechiffre) & " x"
                    calcul.m6.Text = CStr(nombrechiffre) & " x"
                End If
            End If
        End If
        ' Attempt two runs only if no right-hand attachment happened. It tries the piece as the
        ' left-hand neighbour of a fixed piece, touching that piece's g side.
        If trg1 = 0 Then
            'case a gauche 
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle59_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window now sits 30 pixels left of the candidate. A candidate
                                ' at Left 200, Top 100 takes drops with Left 160 to 180 and Top 90
                                ' to 110, and the piece snaps to Left 170.
                                If triangle59_6.Top - ctrl.Top <= 10 And triangle59_6.Top - ctrl.Top >= -10 And triangle59_6.Left - (ctrl.Left - 30) <= 10 And triangle59_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' A g side accepts only couleur 2 or 4, and chiffreg becomes
                                    ' chiffre2g, the row 1 operand paired with chiffre1d.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle59_6.Top = ctrl.Top
                                        triangle59_6.Left = ctrl.Left - 30
                                        triangle59_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this left-hand attachment and is
                                        ' not read anywhere in this handler.
                                        gauche = 1

                                    Else
                                        triangle59_6.Top = triangle59_1.Top
                                        triangle59_6.Left = triangle59_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' The piece now touches its first partner on its right. This scan looks exactly 30
            ' pixels to the left for a second fixed piece whose d side faces it.
            If trg2 = 1 Then
                'triangles restants a droite 
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle59_6.Left - 30 = ctrl2.Left And triangle59_6.Top = ctrl2.Top Then
                                        ' Any couleur from 1 to 4 allows the d side. chiffre3d
                                        ' then goes to row 2, paired with chiffre1g.
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle59_6.Top = triangle59_1.Top
                                            triangle59_6.Left = triangle59_1.Left
                                            triangle59_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' The check for a piece exactly 53 pixels above is the same as in attempt one and
            ' fills chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle59_6.Top - 53 = ctrl3.Top And triangle59_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle59_6.Top = triangle59_1.Top
                                            triangle59_6.Left = triangle59_1.Left
                                            triangle59_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next


                    Next
                Next
            End If

            'verifier si une case libre a collé un triangle qu'il ne faut pas tourner
            For h = 1 To 61
                ' Same overlap test as before, run against the position this attempt has just
                ' snapped to.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle59_6.Top = ctrl4.Top And triangle59_6.Left = ctrl4.Left And ctrl4.Name <> "triangle59_6" Then
                                    triangle59_6.Enabled = True
                                    triangle59_6.Top = triangle59_1.Top
                                    triangle59_6.Left = triangle59_1.Left
                                    triangle59_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' calcul1 pairs chiffre2g with chiffre1d on row 1, chiffre3d with chiffre1g on row 2
            ' and chiffre4b with chiffre1h on row 3.
            If trg2 = 1 Then
                calcul1 = New calculseul
                calcul1.Show()

                If operation = 1 Then
                    calcul1.chiffre1.Text = chiffre2g
                    calcul1.chiffre2.Text = chiffre1d
                    calcul1.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d

                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d
                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul1.chiffre1.Text = chiffre2g
                        calcul1.chiffre2.Text = chiffre1d

                    Else
                        calcul1.chiffre1.Text = chiffre1d
                        calcul1.chiffre2.Text = chiffre2g
                    End If
                    calcul1.signe1.Text = ":"
                End If

                ' Row 2 is filled only if a d side was found on the left.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul1.chiffre3.Text = chiffre3d
                        calcul1.chiffre4.Text = chiffre1g
                        calcul1.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g

                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g
                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul1.chiffre3.Text = chiffre3d
                            calcul1.chiffre4.Text = chiffre1g

                        Else
                            calcul1.chiffre3.Text = chiffre1g
                            calcul1.chiffre4.Text = chiffre3d
                        End If
                        calcul1.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is filled only if a b side was found above.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul1.chiffre5.Text = chiffre4b
                        calcul1.chiffre6.Text = chiffre1h
                        calcul1.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul1.chiffre5.Text = chiffre4b
                            calcul1.chiffre6.Text = chiffre1h

                        Else
                            calcul1.chiffre5.Text = chiffre1h
                            calcul1.chiffre6.Text = chiffre4b
                        End If
                        calcul1.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul1.chiffre5.Text = chiffre4b
                            calcul1.chiffre6.Text = chiffre1h
                        Else
                            calcul1.chiffre5.Text = chiffre1h
                            calcul1.chiffre6.Text = chiffre4b
                        End If
                        calcul1.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul1.chiffre5.Text = chiffre4b
                            calcul1.chiffre6.Text = chiffre1h

                        Else
                            calcul1.chiffre5.Text = chiffre1h
                            calcul1.chiffre6.Text = chiffre4b
                        End If
                        calcul1.signe3.Text = ":"
                    End If
                End If
                ' As on the first form, rows without a contact are blanked with "/" and their
                ' result boxes disabled.
                If trd2 = 0 Then
                    calcul1.chiffre3.Text = "/"
                    calcul1.chiffre4.Text = "/"
                    calcul1.resultat2.Text = "/"
                    calcul1.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calcul1.chiffre5.Text = "/"
                    calcul1.chiffre6.Text = "/"
                    calcul1.resultat3.Text = "/"
                    calcul1.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calcul1.total.Text = "/"
                    calcul1.total.Enabled = False
                End If

                ' Multiple labels follow the same rule as on the first form: rows 2 and 3 get them
                ' only when their contact exists.
                If chiffremultiple = 1 Then
                    calcul1.m1.Text = CStr(nombrechiffre) & " x"
                    calcul1.m2.Text = CStr(nombrechiffre) & " x"
                    If trd2 = 1 Then
                        calcul1.m3.Text = CStr(nombrechiffre) & " x"
                        calcul1.m4.Text = CStr(nombrechiffre) & " x"
                    End If
                    If trh2 = 1 Then
                        calcul1.m5.Text = CStr(nombrechiffre) & " x"
                        calcul1.m6.Text = CStr(nombrechiffre) & " x"
                    End If
                End If
            End If
        End If

        ' Attempt three runs only when both side attachments failed. It tries the piece directly
        ' beneath a fixed piece, touching that piece's b side.
        If trg1 = 0 And trg2 = 0 Then
            'case a gauche
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & CStr(a) & "_" & CStr(b)
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle59_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is centred 53 pixels below the candidate at the same
                                ' Left. With the candidate at Top 100, Left 200, drops with Top
                                ' 143 to 163 and Left 190 to 210 are accepted and snap to Top 153,
                                ' Left 200.
                                If triangle59_6.Top - ctrl.Top - 53 <= 10 And triangle59_6.Top - ctrl.Top - 53 >= -10 And triangle59_6.Left - ctrl.Left <= 10 And triangle59_6.Left - ctrl.Left >= -10 Then
                                    ' A b side accepts only couleur 3 or 4, and chiffreb becomes
                                    ' chiffre2b, the row 1 operand paired with chiffre1h.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle59_6.Top = ctrl.Top + 53
                                        triangle59_6.Left = ctrl.Left
                                        triangle59_6.Enabled = False
                                        trg3 = 1

                                    Else
                                        ' A refused b side sends the piece back without running
                                        ' any further scan.
                                        triangle59_6.Top = triangle59_1.Top
                                        triangle59_6.Left = triangle59_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' Look exactly 30 pixels to the left for a fixed piece whose d side faces this one. It
            ' fills chiffre3d and trd3 for row 2, paired with chiffre1g.
            If trg3 = 1 Then
                'triangles restants a droite 
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & CStr(c) & "_" & CStr(d)
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle59_6.Left - 30 = ctrl2.Left And triangle59_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle59_6.Top = triangle59_1.Top
                                            triangle59_6.Left = triangle59_1.Left
                                            triangle59_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next
                Next
            End If
            ' In this attempt the third row does not come from a piece above. The scan looks
            ' exactly 30 pixels to the right for a fixed piece's g side, and trh3 with chiffre4g
            ' carry it to row 3, paired with chiffre1d.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & CStr(f) & "_" & CStr(g)
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle59_6.Left + 30 = ctrl3.Left And triangle59_6.Top = ctrl3.Top Then
                                        ' A g side accepts only couleur 2 or 4, as in the other
                                        ' attempts.
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle59_6.Top = triangle59_1.Top
                                            triangle59_6.Left = triangle59_1.Left
                                            triangle59_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next


                    Next
                Next
            End If

            'verifier si une case libre a collé un triangle qu'il ne faut pas tourner
            For h = 1 To 61
                ' The overlap test again uses the snapped spot and excludes this piece by name.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & CStr(h) & "_" & CStr(i)
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle59_6.Top = ctrl4.Top And triangle59_6.Left = ctrl4.Left And ctrl4.Name <> "triangle59_6" Then
                                    triangle59_6.Enabled = True
                                    triangle59_6.Top = triangle59_1.Top
                                    triangle59_6.Left = triangle59_1.Left
                                    triangle59_6.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            ' calcul2 pairs chiffre2b with chiffre1h on row 1, chiffre3d with chiffre1g on row 2
            ' and chiffre4g with chiffre1d on row 3.
            If trg3 = 1 Then
                calcul2 = New calculseul
                calcul2.Show()

                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2b
                    calcul2.chiffre2.Text = chiffre1h
                    calcul2.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul2.chiffre1.Text = chiffre2b
                        calcul2.chiffre2.Text = chiffre1h

                    Else
                        calcul2.chiffre1.Text = chiffre1h
                        calcul2.chiffre2.Text = chiffre2b
                    End If
                    calcul2.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2b
                        calcul2.chiffre2.Text = chiffre1h
                    Else
                        calcul2.chiffre1.Text = chiffre1h
                        calcul2.chiffre2.Text = chiffre2b
                    End If
                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul2.chiffre1.Text = chiffre2b
                        calcul2.chiffre2.Text = chiffre1h

                    Else
                        calcul2.chiffre1.Text = chiffre1h
                        calcul2.chiffre2.Text = chiffre2b
                    End If
                    calcul2.signe1.Text = ":"
                End If

                ' Row 2 is filled only if a d side was found to the left.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g

                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g

                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is filled only if a g side was found to the right.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4g
                        calcul2.chiffre6.Text = chiffre1d
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul2.chiffre5.Text = chiffre4g
                            calcul2.chiffre6.Text = chiffre1d

                        Else
                            calcul2.chiffre5.Text = chiffre1d
                            calcul2.chiffre6.Text = chiffre4g
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4g
                            calcul2.chiffre6.Text = chiffre1d
                        Else
                            calcul2.chiffre5.Text = chiffre1d
                            calcul2.chiffre6.Text = chiffre4g
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul2.chiffre5.Text = chiffre4g
                            calcul2.chiffre6.Text = chiffre1d

                        Else
                            calcul2.chiffre5.Text = chiffre1d
                            calcul2.chiffre6.Text = chiffre4g
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If

                ' Rows with no contact are blanked and disabled, as on the other two forms.
                If trd3 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If
                ' Multiple labels are set as on the other forms.
                If chiffremultiple = 1 Then
                    calcul2.m1.Text = CStr(nombrechiffre) & " x"
                    calcul2.m2.Text = CStr(nombrechiffre) & " x"
                    If trd3 = 1 Then
                        calcul2.m3.Text = CStr(nombrechiffre) & " x"
                        calcul2.m4.Text = CStr(nombrechiffre) & " x"
                    End If
                    If trh3 = 1 Then
                        calcul2.m5.Text = CStr(nombrechiffre) & " x"
                        calcul2.m6.Text = CStr(nombrechiffre) & " x"
                    End If
                End If
            End If
        End If
        ' If no attempt matched because the drop landed near no fixed piece, the piece returns to
        ' triangle59_1's spot. No attempt disabled it, so it can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle59_6.Top = triangle59_1.Top
            triangle59_6.Left = triangle59_1.Left
        End If


        ' Only one of the three flags can be 1, so each successful drop raises compteurtriangle by
        ' exactly one, and compteur shows the new total.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

    End Sub
End Class
