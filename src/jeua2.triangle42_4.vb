Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' This runs on every release over triangle42_4. After a left release it checks where the piece
    ''' landed against placed pieces, snaps it, and opens a calculseul window with one to three
    ''' operations built from the touching edge digits.
    ''' </summary>
    Private Sub triangle42_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle42_4.MouseUpEvent

        ' Button 2 is the right button and swaps in triangle42_5. The handler leaves here, so the
        ' snap search below does not run for triangle42_4 after the swap.
        If e.button = 2 Then
            triangle42_4.Visible = False
            triangle42_5.Visible = True
            triangle42_5.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown.
        If e.button = 1 Then
            _mouseDown = False
        End If

        trg1 = 0 : trd1 = 0 : trh1 = 0 : trg2 = 0 : trd2 = 0 : trh2 = 0 : trg3 = 0 : trd3 = 0 : trh3 = 0 'on remet à 0 les trois triangles pour éviter les erreurs de superposition
        ' This piece's own edge digits are fixed here, and every operation pairs one of them with
        ' a neighbour's digit.
        chiffre1g = 7 : chiffre1d = 3 : chiffre1h = 7

        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b

                ' Each name is found by scanning every control in Panel1, so the nested loops cost
                ' 61 × 3 names times the control count. The scan does not stop at a match, so a
                ' later fitting name runs the colour test again and can overwrite the stored digit
                ' and position.
                For Each ctrl In Panel1.Controls 'la boucle permet de trouver le premier triangle gauche collant
                    If ctrl.Name = triangle Then
                        ' Enabled = 0 matches only pieces that are already stuck, because every
                        ' snap sets Enabled to False. The piece must also be more than one piece
                        ' height above socle1. With socle1.Top at 500 and a height of 50, Top must
                        ' be under 450.
                        If ctrl.Enabled = 0 And triangle42_4.Top < socle1.Top - triangle1_1.Height Then 'si les 2 triangles ont des positions presques identique
                            ' "triangle" has eight letters, so Mid from position 9 keeps only the
                            ' suffix, and the length of 12 just reaches past the end. For example,
                            ' "triangle5_3" becomes "coul5_3d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" 'comme nous cherchons un triangle gauche collant : chiffred
                            ' couleur1 must be filled before this call, and couleur is read after
                            ' it, so the order of these two lines matters.
                            couleur_triangle()

                            ' The snap accepts a drop within 10 pixels either way of the spot 30
                            ' pixels right of the neighbour, at the same Top. A neighbour at Left
                            ' 100, Top 200 accepts Left 120 to 140 and Top 190 to 210, then moves
                            ' the piece to exactly 130, 200.
                            If triangle42_4.Top - ctrl.Top <= 10 And triangle42_4.Top - ctrl.Top >= -10 And triangle42_4.Left - (ctrl.Left + 30) <= 10 And triangle42_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only codes 2 and 4 from the neighbour's "d" edge allow this
                                ' snap.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre is set the same way before chiffrage, and the digit
                                    ' is read back on the next line.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred 'on donne au chiffredroitcollant  la valeur de chiffred
                                    triangle42_4.Top = ctrl.Top : triangle42_4.Left = ctrl.Left + 30 : triangle42_4.Enabled = False 'les 2 triangles se positionnent et se collent
                                    trg1 = 1
                                Else
                                    ' A colour mismatch on a neighbour in range ends the handler
                                    ' at once: the piece returns to triangle42_1's spot, no window
                                    ' opens and the counter does not move.
                                    triangle42_4.Top = triangle42_1.Top : triangle42_4.Left = triangle42_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next


        Next

        ' The follow-up searches run only once the piece has snapped on this path, because they
        ' compare against its final coordinates.
        If trg1 = 1 Then 'si dessus un triangle gauche collant on cherche un triangle droit collant
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls 'la boucle permet de trouver le premier triangle droit collant
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = 0 Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" 'comme nous cherchons un triangle droit collant on vérifie chiffreg
                                couleur_triangle()

                                ' After the snap the position is exact, so these searches use
                                ' strict equality instead of the 10-pixel window.
                                If triangle42_4.Left + 30 = ctrl2.Left And triangle42_4.Top = ctrl2.Top Then 'si les deux triangles sont à coté
                                    ' Codes 1 to 4 all pass on this edge; any other code sends the
                                    ' piece back.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then 'couleurs nécessaires pour pouvoir coller ce triangle
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Enabled goes back to True here because the first snap
                                        ' already disabled the piece. Without it, the returned
                                        ' piece would still pass the Enabled = 0 test as a placed
                                        ' piece.
                                        triangle42_4.Top = triangle42_1.Top : triangle42_4.Left = triangle42_1.Left : triangle42_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next


            Next
        End If

        If trg1 = 1 Then 'si dessus un triangle gauche collant on cherche un triangle bas collant
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls 'la boucle permet de trouver le premier triangle bas collant
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = 0 Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b" 'comme nous cherchons un triangle bas collant on vérifie chiffreb
                                couleur_triangle()

                                ' A neighbour counts only at exactly 53 pixels higher and the same
                                ' Left, so a piece at Top 253 needs one at Top 200.
                                If triangle42_4.Top - 53 = ctrl3.Top And triangle42_4.Left = ctrl3.Left Then 'si les deux triangles sont à coté
                                    ' Only codes 1 and 4 pass on a "b" edge.
                                    If couleur = 1 Or couleur = 4 Then 'couleurs nécessaires pour pouvoir coller ce triangle
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle42_4.Top = triangle42_1.Top : triangle42_4.Left = triangle42_1.Left : triangle42_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next


            Next
        End If

        ' This check looks at even-suffix names, while the snap searches above look only at odd
        ' suffixes. If a placed piece sits at exactly the same spot, the drop is cancelled: the
        ' piece goes back to triangle42_1's spot, re-enabled, and no window or count follows.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls 'la boucle permet de trouver le premier triangle haut collant
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = 0 Then
                            ' The name test stops the piece from matching itself, since it always
                            ' sits at its own position.
                            If triangle42_4.Top = ctrl4.Top And triangle42_4.Left = ctrl4.Left And ctrl4.Name <> "triangle42_4" Then
                                triangle42_4.Enabled = 1
                                triangle42_4.Top = triangle42_1.Top : triangle42_4.Left = triangle42_1.Left : triangle42_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' At most one window opens per drop, because the second and third strategies run only when
        ' the earlier ones found nothing.
        If trg1 = 1 Then 'pop up calculseul
            Dim f As New calculseul
            ' Show is modeless, so this handler carries on and fills the labels straight after the
            ' form appears.
            f.Show()

            If operation = 1 Then
                ' Row 1 pairs the neighbour's "d" digit with this piece's own left digit 7.
                f.chiffre1.Text = chiffre2d : f.chiffre2.Text = chiffre1g : f.signe1.Text = "+" 'on transfert au form nouveau les bons chiffres
            ElseIf operation = 2 Then
                ' For subtraction the larger digit goes first, so the answer is never negative. A
                ' neighbour digit of 3 gives "7 - 3". On a tie the piece's own digit is written
                ' first, which shows the same numbers.
                If chiffre2d > chiffre1g Then
                    f.chiffre1.Text = chiffre2d : f.chiffre2.Text = chiffre1g : f.signe1.Text = "-" 'on transfert au form nouveau les bons chiffres
                Else
                    f.chiffre1.Text = chiffre1g : f.chiffre2.Text = chiffre2d : f.signe1.Text = "-" 'on transfert au form nouveau les bons chiffres
                End If

            ElseIf operation = 3 Then
                ' Rnd is in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with equal chance, and it only
                ' picks the order of the two factors. Randomize reseeds from the system timer
                ' before each draw.
                Randomize() : mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    f.chiffre1.Text = chiffre2d : f.chiffre2.Text = chiffre1g : f.signe1.Text = "x" 'on transfert au form nouveau les bons chiffres
                Else
                    f.chiffre1.Text = chiffre1g : f.chiffre2.Text = chiffre2d : f.signe1.Text = "x" 'on transfert au form nouveau les bons chiffres

                End If
            ElseIf operation = 4 Then
                ' Division also puts the larger digit first, for example 7 : 3 for a neighbour
                ' digit of 3.
                If chiffre2d > chiffre1g Then
                    f.chiffre1.Text = chiffre2d : f.chiffre2.Text = chiffre1g : f.signe1.Text = ":" 'on transfert au form nouveau les bons chiffres
                Else
                    f.chiffre1.Text = chiffre1g : f.chiffre2.Text = chiffre2d : f.signe1.Text = ":" 'on transfert au form nouveau les bons chiffres
                End If
            End If

            If trd1 = 1 Then
                If operation = 1 Then
                    ' Row 2 pairs the right neighbour's "g" digit with this piece's digit 3, using
                    ' the same order rules as row 1.
                    f.chiffre3.Text = chiffre3g : f.chiffre4.Text = chiffre1d : f.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        f.chiffre3.Text = chiffre3g : f.chiffre4.Text = chiffre1d : f.signe2.Text = "-"
                    Else
                        f.chiffre3.Text = chiffre1d : f.chiffre4.Text = chiffre3g : f.signe2.Text = "-"
                    End If

                ElseIf operation = 3 Then
                    Randomize() : mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        f.chiffre3.Text = chiffre3g : f.chiffre4.Text = chiffre1d : f.signe2.Text = "x"
                    Else
                        f.chiffre3.Text = chiffre1d : f.chiffre4.Text = chiffre3g : f.signe2.Text = "x"
                    End If
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        f.chiffre3.Text = chiffre3g : f.chiffre4.Text = chiffre1d : f.signe2.Text = ":"
                    Else
                        f.chiffre3.Text = chiffre1d : f.chiffre4.Text = chiffre3g : f.signe2.Text = ":"
                    End If
                End If
            End If

            If trh1 = 1 Then
                If operation = 1 Then
                    ' Row 3 pairs the upper neighbour's "b" digit with this piece's digit 7.
                    f.chiffre5.Text = chiffre4b : f.chiffre6.Text = chiffre1h : f.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        f.chiffre5.Text = chiffre4b : f.chiffre6.Text = chiffre1h : f.signe3.Text = "-"
                    Else
                        f.chiffre5.Text = chiffre1h : f.chiffre6.Text = chiffre4b : f.signe3.Text = "-"
                    End If

                ElseIf operation = 3 Then
                    Randomize() : mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        f.chiffre5.Text = chiffre4b : f.chiffre6.Text = chiffre1h : f.signe3.Text = "x"
                    Else
                        f.chiffre5.Text = chiffre1h : f.chiffre6.Text = chiffre4b : f.signe3.Text = "x"
                    End If
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        f.chiffre5.Text = chiffre4b : f.chiffre6.Text = chiffre1h : f.signe3.Text = ":"
                    Else
                        f.chiffre5.Text = chiffre1h : f.chiffre6.Text = chiffre4b : f.signe3.Text = ":"
                    End If
                End If
            End If

            ' A row with no neighbour shows "/" and its answer box is disabled, so only rows with
            ' real numbers can be filled in.
            If trd1 = 0 Then
                f.chiffre3.Text = "/" : f.chiffre4.Text = "/" : f.resultat2.Text = "/" : f.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                f.chiffre5.Text = "/" : f.chiffre6.Text = "/" : f.resultat3.Text = "/" : f.resultat3.Enabled = False
            End If

            ' With only row 1 there is nothing to add up, so the total box is disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                f.total.Text = "/" : f.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label gets nombrechiffre and " x" in front,
            ' so a nombrechiffre of 10 shows "10 x". m3 to m6 are filled only for rows that exist.
            If chiffremultiple = 1 Then
                f.m1.Text = nombrechiffre & " x" : f.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    f.m3.Text = nombrechiffre & " x" : f.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    f.m5.Text = nombrechiffre & " x" : f.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' This second strategy is tried only when nothing matched above. The piece snaps 30 pixels
        ' left of a placed piece, checked on that piece's "g" edge with codes 1 to 4.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls 'la boucle permet de trouver le premier triangle gauche collant
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And triangle42_4.Top < socle1.Top - triangle1_1.Height Then 'si les 2 triangles ont des positions presques identique
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" 'comme nous cherchons un triangle gauche collant on vérifie chiffreg
                                couleur_triangle()

                                ' This is the same 10-pixel window, centred 30 pixels left of the
                                ' neighbour. A neighbour at Left 100 accepts 60 to 80 and places
                                ' the piece at 70.
                                If triangle42_4.Top - ctrl.Top <= 10 And triangle42_4.Top - ctrl.Top >= -10 And triangle42_4.Left - (ctrl.Left - 30) <= 10 And triangle42_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then 'couleurs nécessaires pour pouvoir coller ce triangle
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg 'on donne au chiffregauchecollant  la valeur de chiffreg
                                        triangle42_4.Top = ctrl.Top : triangle42_4.Left = ctrl.Left - 30 : triangle42_4.Enabled = False 'les 2 triangles se positionnent et se collent
                                        trg2 = 1
                                        ' gauche is set to 1 only on this path in this handler.
                                        gauche = 1
                                    Else
                                        triangle42_4.Top = triangle42_1.Top : triangle42_4.Left = triangle42_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next


            Next

            If trg2 = 1 Then 'si dessus un triangle gauche collant on cherche un triangle droit collant
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls 'la boucle permet de trouver le premier triangle droit collant
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'comme nous cherchons un triangle droit collant on vérifie chiffred
                                    couleur_triangle()

                                    ' This search needs a placed piece exactly 30 pixels further
                                    ' left, read on its "d" edge.
                                    If triangle42_4.Left - 30 = ctrl2.Left And triangle42_4.Top = ctrl2.Top Then 'si les deux triangles sont à coté
                                        If couleur = 2 Or couleur = 4 Then 'couleurs nécessaires pour pouvoir coller ce triangle
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle42_4.Top = triangle42_1.Top : triangle42_4.Left = triangle42_1.Left : triangle42_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next


                Next
            End If

            If trg2 = 1 Then 'si dessus un triangle gauche collant on cherche un triangle bas collant
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls 'la boucle permet de trouver le premier triangle bas collant
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b" 'comme nous cherchons un triangle bas collant on vérifie chiffreb
                                    couleur_triangle()

                                    If triangle42_4.Top - 53 = ctrl3.Top And triangle42_4.Left = ctrl3.Left Then 'si les deux triangles sont à coté
                                        If couleur = 1 Or couleur = 4 Then 'couleurs nécessaires pour pouvoir coller ce triangle
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle42_4.Top = triangle42_1.Top : triangle42_4.Left = triangle42_1.Left : triangle42_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next


                Next
            End If

            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls 'la boucle permet de trouver le premier triangle haut collant
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then
                                If triangle42_4.Top = ctrl4.Top And triangle42_4.Left = ctrl4.Left And ctrl4.Name <> "triangle42_4" Then
                                    triangle42_4.Enabled = 1
                                    triangle42_4.Top = triangle42_1.Top : triangle42_4.Left = triangle42_1.Left : triangle42_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            If trg2 = 1 Then 'pop up calculseul
                Dim f As New calculseul
                f.Show()

                If operation = 1 Then
                    ' Here the neighbour's "g" digit meets this piece's digit 3, the reverse of
                    ' the first strategy.
                    f.chiffre1.Text = chiffre2g : f.chiffre2.Text = chiffre1d : f.signe1.Text = "+" 'on transfert au form nouveau les bons chiffres
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        f.chiffre1.Text = chiffre2g : f.chiffre2.Text = chiffre1d : f.signe1.Text = "-" 'on transfert au form nouveau les bons chiffres
                    Else
                        f.chiffre1.Text = chiffre1d : f.chiffre2.Text = chiffre2g : f.signe1.Text = "-" 'on transfert au form nouveau les bons chiffres
                    End If

                ElseIf operation = 3 Then
                    Randomize() : mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        f.chiffre1.Text = chiffre2g : f.chiffre2.Text = chiffre1d : f.signe1.Text = "x" 'on transfert au form nouveau les bons chiffres

                    Else
                        f.chiffre1.Text = chiffre1d : f.chiffre2.Text = chiffre2g : f.signe1.Text = "x" 'on transfert au form nouveau les bons chiffres
                    End If
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        f.chiffre1.Text = chiffre2g : f.chiffre2.Text = chiffre1d : f.signe1.Text = ":" 'on transfert au form nouveau les bons chiffres

                    Else
                        f.chiffre1.Text = chiffre1d : f.chiffre2.Text = chiffre2g : f.signe1.Text = ":" 'on transfert au form nouveau les bons chiffres
                    End If
                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        ' Row 2 pairs the second neighbour's "d" digit with this piece's digit 7.
                        f.chiffre3.Text = chiffre3d : f.chiffre4.Text = chiffre1g : f.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            f.chiffre3.Text = chiffre3d : f.chiffre4.Text = chiffre1g : f.signe2.Text = "-"
                        Else
                            f.chiffre3.Text = chiffre1g : f.chiffre4.Text = chiffre3d : f.signe2.Text = "-"
                        End If

                    ElseIf operation = 3 Then
                        Randomize() : mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            f.chiffre3.Text = chiffre3d : f.chiffre4.Text = chiffre1g : f.signe2.Text = "x"
                        Else
                            f.chiffre3.Text = chiffre1g : f.chiffre4.Text = chiffre3d : f.signe2.Text = "x"
                        End If
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            f.chiffre3.Text = chiffre3d : f.chiffre4.Text = chiffre1g : f.signe2.Text = ":"
                        Else
                            f.chiffre3.Text = chiffre1g : f.chiffre4.Text = chiffre3d : f.signe2.Text = ":"
                        End If
                    End If
                End If

                If trh2 = 1 Then
                    If operation = 1 Then
                        f.chiffre5.Text = chiffre4b : f.chiffre6.Text = chiffre1h : f.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            f.chiffre5.Text = chiffre4b : f.chiffre6.Text = chiffre1h : f.signe3.Text = "-"
                        Else
                            f.chiffre5.Text = chiffre1h : f.chiffre6.Text = chiffre4b : f.signe3.Text = "-"
                        End If

                    ElseIf operation = 3 Then
                        Randomize() : mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            f.chiffre5.Text = chiffre4b : f.chiffre6.Text = chiffre1h : f.signe3.Text = "x"
                        Else
                            f.chiffre5.Text = chiffre1h : f.chiffre6.Text = chiffre4b : f.signe3.Text = "x"
                        End If
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            f.chiffre5.Text = chiffre4b : f.chiffre6.Text = chiffre1h : f.signe3.Text = ":"
                        Else
                            f.chiffre5.Text = chiffre1h : f.chiffre6.Text = chiffre4b : f.signe3.Text = ":"
                        End If
                    End If
                End If

                If trd2 = 0 Then
                    f.chiffre3.Text = "/" : f.chiffre4.Text = "/" : f.resultat2.Text = "/" : f.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    f.chiffre5.Text = "/" : f.chiffre6.Text = "/" : f.resultat3.Text = "/" : f.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    f.total.Text = "/" : f.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    f.m1.Text = nombrechiffre & " x" : f.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        f.m3.Text = nombrechiffre & " x" : f.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        f.m5.Text = nombrechiffre & " x" : f.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' This third strategy is tried only when neither side snap matched. The piece hangs 53
        ' pixels below a placed piece, checked on that piece's "b" edge with codes 1 and 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls 'la boucle permet de trouver le premier triangle bas collant
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And triangle42_4.Top < socle1.Top - triangle1_1.Height Then 'si les 2 triangles ont des positions presques identique
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b" 'comme nous cherchons un triangle bas collant on vérifie chiffreb
                                couleur_triangle()

                                ' The window is centred 53 pixels below the neighbour. A neighbour
                                ' at Left 100, Top 200 accepts Top 243 to 263 and Left 90 to 110,
                                ' then places the piece at 100, 253.
                                If triangle42_4.Top - ctrl.Top - 53 <= 10 And triangle42_4.Top - ctrl.Top - 53 >= -10 And triangle42_4.Left - ctrl.Left <= 10 And triangle42_4.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then 'couleurs nécessaires pour pouvoir coller ce triangle
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb 'on donne au chiffrebascollant  la valeur de chiffreb
                                        triangle42_4.Top = ctrl.Top + 53 : triangle42_4.Left = ctrl.Left : triangle42_4.Enabled = False 'les 2 triangles se positionnent et se collent
                                        trg3 = 1
                                    Else
                                        triangle42_4.Top = triangle42_1.Top : triangle42_4.Left = triangle42_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next


            Next

            ' The test below needs the neighbour exactly 30 pixels to the left, read on its "d"
            ' edge.
            If trg3 = 1 Then 'si dessus un triangle bas collant on cherche un triangle droit collant
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls 'la boucle permet de trouver le premier triangle droit collant
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'comme nous cherchons un triangle droit collant on vérifie chiffred
                                    couleur_triangle()

                                    If triangle42_4.Left - 30 = ctrl2.Left And triangle42_4.Top = ctrl2.Top Then 'si les deux triangles sont à coté
                                        If couleur = 2 Or couleur = 4 Then 'couleurs nécessaires pour pouvoir coller ce triangle
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle42_4.Top = triangle42_1.Top : triangle42_4.Left = triangle42_1.Left : triangle42_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next


                Next
            End If

            ' The test below needs the neighbour exactly 30 pixels to the right, read on its "g"
            ' edge, with codes 1 to 4.
            If trg3 = 1 Then 'si dessus un triangle bas collant on cherche un triangle gauche collant
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls 'la boucle permet de trouver le premier triangle gauche collant
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g" 'comme nous cherchons un triangle gauche collant on vérifie chiffreg
                                    couleur_triangle()

                                    If triangle42_4.Left + 30 = ctrl3.Left And triangle42_4.Top = ctrl3.Top Then 'si les deux triangles sont à coté
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then 'couleurs nécessaires pour pouvoir coller ce triangle
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle42_4.Top = triangle42_1.Top : triangle42_4.Left = triangle42_1.Left : triangle42_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next


                Next
            End If

            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls 'la boucle permet de trouver le premier triangle haut collant
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then
                                If triangle42_4.Top = ctrl4.Top And triangle42_4.Left = ctrl4.Left And ctrl4.Name <> "triangle42_4" Then
                                    triangle42_4.Enabled = 1
                                    triangle42_4.Top = triangle42_1.Top : triangle42_4.Left = triangle42_1.Left : triangle42_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            If trg3 = 1 Then 'pop up calculseul
                Dim f As New calculseul
                f.Show()

                If operation = 1 Then
                    ' Row 1 here pairs the upper neighbour's "b" digit with this piece's digit 7.
                    f.chiffre1.Text = chiffre2b : f.chiffre2.Text = chiffre1h : f.signe1.Text = "+" 'on transfert au form nouveau les bons chiffres
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        f.chiffre1.Text = chiffre2b : f.chiffre2.Text = chiffre1h : f.signe1.Text = "-" 'on transfert au form nouveau les bons chiffres
                    Else
                        f.chiffre1.Text = chiffre1h : f.chiffre2.Text = chiffre2b : f.signe1.Text = "-" 'on transfert au form nouveau les bons chiffres
                    End If

                ElseIf operation = 3 Then
                    Randomize() : mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        f.chiffre1.Text = chiffre2b : f.chiffre2.Text = chiffre1h : f.signe1.Text = "x" 'on transfert au form nouveau les bons chiffres
                    Else
                        f.chiffre1.Text = chiffre1h : f.chiffre2.Text = chiffre2b : f.signe1.Text = "x" 'on transfert au form nouveau les bons chiffres
                    End If
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        f.chiffre1.Text = chiffre2b : f.chiffre2.Text = chiffre1h : f.signe1.Text = ":" 'on transfert au form nouveau les bons chiffres
                    Else
                        f.chiffre1.Text = chiffre1h : f.chiffre2.Text = chiffre2b : f.signe1.Text = ":" 'on transfert au form nouveau les bons chiffres
                    End If
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        f.chiffre3.Text = chiffre3d : f.chiffre4.Text = chiffre1g : f.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            f.chiffre3.Text = chiffre3d : f.chiffre4.Text = chiffre1g : f.signe2.Text = "-"
                        Else
                            f.chiffre3.Text = chiffre1g : f.chiffre4.Text = chiffre3d : f.signe2.Text = "-"
                        End If

                    ElseIf operation = 3 Then
                        Randomize() : mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            f.chiffre3.Text = chiffre3d : f.chiffre4.Text = chiffre1g : f.signe2.Text = "x"
                        Else
                            f.chiffre3.Text = chiffre1g : f.chiffre4.Text = chiffre3d : f.signe2.Text = "x"
                        End If
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            f.chiffre3.Text = chiffre3d : f.chiffre4.Text = chiffre1g : f.signe2.Text = ":"
                        Else
                            f.chiffre3.Text = chiffre1g : f.chiffre4.Text = chiffre3d : f.signe2.Text = ":"
                        End If
                    End If
                End If

                If trh3 = 1 Then
                    If operation = 1 Then
                        ' Row 3 pairs the right neighbour's "g" digit with this piece's digit 3.
                        f.chiffre5.Text = chiffre4g : f.chiffre6.Text = chiffre1d : f.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            f.chiffre5.Text = chiffre4g : f.chiffre6.Text = chiffre1d : f.signe3.Text = "-"
                        Else
                            f.chiffre5.Text = chiffre1d : f.chiffre6.Text = chiffre4g : f.signe3.Text = "-"
                        End If

                    ElseIf operation = 3 Then
                        Randomize() : mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            f.chiffre5.Text = chiffre4g : f.chiffre6.Text = chiffre1d : f.signe3.Text = "x"
                        Else
                            f.chiffre5.Text = chiffre1d : f.chiffre6.Text = chiffre4g : f.signe3.Text = "x"
                        End If
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            f.chiffre5.Text = chiffre4g : f.chiffre6.Text = chiffre1d : f.signe3.Text = ":"
                        Else
                            f.chiffre5.Text = chiffre1d : f.chiffre6.Text = chiffre4g : f.signe3.Text = ":"
                        End If
                    End If
                End If

                If trd3 = 0 Then
                    f.chiffre3.Text = "/" : f.chiffre4.Text = "/" : f.resultat2.Text = "/" : f.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    f.chiffre5.Text = "/" : f.chiffre6.Text = "/" : f.resultat3.Text = "/" : f.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    f.total.Text = "/" : f.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    f.m1.Text = nombrechiffre & " x" : f.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        f.m3.Text = nombrechiffre & " x" : f.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        f.m5.Text = nombrechiffre & " x" : f.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If


        ' No strategy matched, so the piece goes back to triangle42_1's spot and its Enabled state
        ' is left as it is.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle42_4.Top = triangle42_1.Top : triangle42_4.Left = triangle42_1.Left
        End If

        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' The counter moves once per drop that snapped and passed every check, because each
            ' rejection leaves through Exit Sub before this point.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
