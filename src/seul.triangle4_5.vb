' Handles the mouse release on the triangle4_5 piece in Panel1. The right button swaps it for
' triangle4_6. Otherwise three snap attempts run in order: the piece is dropped to the right of a
' fixed piece, to its left, or above it. Only the first attempt that fixes the piece (trg1, trg2
' or trg3) is carried on. Each attempt reads neighbour edge colours through couleur1 and
' couleur_triangle, and edge numbers through chiffre and chiffrage, and sends the piece back to
' triangle4_2's position on any colour mismatch or overlap. On success it opens a calculseul form
' with up to three sums built from the piece's own edge numbers and its neighbours' numbers, then
' increases compteurtriangle.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every Exit Sub after the right-button branch leaves the piece at triangle4_2's position and
    ''' skips both the calculseul form and the counter. A button other than 1 or 2 still runs every
    ''' check but leaves _mouseDown unchanged.
    ''' </summary>
    Private Sub triangle4_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle4_5.MouseUpEvent
        ' The right button swaps this piece for triangle4_6. The rest of the handler does not run
        ' for triangle4_5.
        If e.button = 2 Then
            ' BringToFront makes the replacement piece draw above the other controls in its
            ' container.
            triangle4_5.Visible = False
            triangle4_6.Visible = True
            triangle4_6.BringToFront()
            Exit Sub

        End If
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are cleared first. trg1, trg2 and trg3 record which attempt fixed the
        ' piece. The trd and trh flags record the extra neighbours found after that, and each one
        ' decides whether a row of the calculation form is filled or shown as "/".
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' These are the numbers on this piece's own edges: left (g) 6, right (d) 8, bottom (b) 1.
        ' They are paired with neighbour numbers in the sums, so a left neighbour showing 3 under
        ' operation 1 gives 3 + 6.
        chiffre1g = 6
        chiffre1d = 8
        chiffre1b = 1

        ' First attempt: the piece was dropped just right of a fixed even-numbered piece. The
        ' names triangle1_2 to triangle61_6 are built in turn and searched for in Panel1. A name
        ' with no control never matches and is simply passed over.
        For a = 1 To 61
            For b = 2 To 6 Step 2 'vérification si annulation d'un triangle de 4 jaune
                triangle = "triangle" + CStr(a) + "_" + CStr(b)


                ' Each built name is compared with every control in Panel1, so one pass makes 183
                ' names (61 × 3) times the number of controls comparisons.
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' Enabled = False marks a piece as fixed. Only fixed pieces whose Top lies
                        ' above socle1.Top minus triangle1_1.Height are snap targets here, so
                        ' pieces lower than that are ignored.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the a_b suffix, so triangle12_4 gives coul12_4d, the key for that
                            ' piece's right (d) edge. couleur is read right after couleur_triangle
                            ' runs, so couleur1 has to be set before the call.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' This is a ±10 window around the spot 30 to the right of the fixed
                            ' piece. Example: fixed piece at Left 100, Top 200, drop at Left 125,
                            ' Top 205. Then 125 − 130 = −5 and 205 − 200 = 5, both inside the
                            ' window, so the piece snaps to Left 130, Top 200.
                            If (triangle4_5.Top - ctrl.Top <= 10 And triangle4_5.Top - ctrl.Top >= -10) And (triangle4_5.Left - (ctrl.Left + 30) <= 10 And triangle4_5.Left - (ctrl.Left + 30) >= -10) Then

                                ' The neighbour's right edge must be colour 2 or 4, and 4 is
                                ' accepted on every side in this handler. On a mismatch the piece
                                ' goes back to triangle4_2 and the handler ends before the
                                ' calculation form or the counter.
                                If couleur = 2 Or couleur = 4 Then
                                    ' The same key is passed through chiffre to chiffrage. For a d
                                    ' key the number is then read from chiffred; the g and h
                                    ' lookups below read chiffreg and chiffreh instead.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()

                                    chiffre2d = chiffred
                                    ' The piece snaps onto exact coordinates and is disabled so it
                                    ' counts as fixed. The neighbour and overlap passes below
                                    ' compare these coordinates with plain equality.
                                    triangle4_5.Top = ctrl.Top

                                    triangle4_5.Left = ctrl.Left + 30
                                    triangle4_5.Enabled = False
                                    trg1 = 1

                                Else
                                    triangle4_5.Top = triangle4_2.Top
                                    triangle4_5.Left = triangle4_2.Left
                                    Exit Sub

                                End If

                            End If
                        End If

                    End If
                Next
            Next
        Next
        ' With the piece fixed, look for a fixed piece exactly 30 to its right at the same Top. No
        ' tolerance is needed because the piece's Left and Top were just set from a fixed piece.
        If trg1 = 1 Then
            For c = 1 To 61

                For d = 2 To 6 Step 2 'vérification si annulation d'un triangle de 4 jaune
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)


                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                ' That neighbour's left (g) edge faces this piece's right edge, so
                                ' it must be colour 1 or 4. Its number is stored in chiffre3g for
                                ' row two.
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"

                                couleur_triangle()

                                If triangle4_5.Left + 30 = ctrl2.Left And triangle4_5.Top = ctrl2.Top Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()

                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch undoes the placement. The position goes back
                                        ' to triangle4_2 and Enabled is restored, because the
                                        ' first pass had disabled the piece.
                                        triangle4_5.Top = triangle4_2.Top
                                        triangle4_5.Left = triangle4_2.Left
                                        triangle4_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' The same scheme checks for a fixed piece directly below: same Left and a Top 53 greater.
        ' Its h edge must be colour 3 or 4, and its number goes to chiffre4h for row three.
        If trg1 = 1 Then
            For f = 1 To 61

                For g = 2 To 6 Step 2 'vérification si annulation d'un triangle de 4 jaune
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)


                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"

                                couleur_triangle()

                                If triangle4_5.Top + 53 = ctrl3.Top And triangle4_5.Left = ctrl3.Left Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                        chiffrage()


                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle4_5.Top = triangle4_2.Top
                                        triangle4_5.Left = triangle4_2.Left
                                        triangle4_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check against odd-numbered pieces (_1, _3, _5) sitting at exactly this position.
        ' triangle4_5 is in this set itself and may now be disabled, so its own name is excluded;
        ' without that it would match itself and always be sent back. This check runs whatever
        ' trg1 holds.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)


                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            If triangle4_5.Top = ctrl4.Top And triangle4_5.Left = ctrl4.Left And ctrl4.Name <> "triangle4_5" Then
                                ' Enabled is restored before the piece moves away, so it no longer
                                ' counts as fixed at the spot it is leaving.
                                triangle4_5.Enabled = True
                                triangle4_5.Top = triangle4_2.Top
                                triangle4_5.Left = triangle4_2.Left
                                triangle4_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The first attempt succeeded. A calculseul form is opened, Timer2 is started and valide
        ' is set to "1". Row one pairs the left neighbour's right-edge number chiffre2d with this
        ' piece's left number 6.
        If trg1 = 1 Then
            Dim calcul As calculseul
            calcul = New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation selects the sign: 1 gives +, 2 gives −, 3 gives x and 4 gives ":". For −
            ' and ":" the value that compares greater is shown first. For example, chiffre2d 9
            ' against 6 shows 9 − 6, while 4 against 6 shows 6 − 4.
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
                ' Randomize reseeds the generator, and Rnd returns a value in [0, 1). So Int(2 *
                ' Rnd() + 1) is 1 or 2, and the two operands of a product appear in either order
                ' with equal chance.
                Randomize()
                mul = Int(2 * Rnd() + 1)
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

            ' Row two is filled only when a right neighbour matched. It pairs that neighbour's
            ' left-edge number chiffre3g with this piece's right number 8.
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
                    ' Each row draws its own random order, so rows of the same product form can
                    ' show their operands in different orders.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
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

            ' Row three is filled only when a piece below matched. It pairs chiffre4h with this
            ' piece's bottom number 1.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If
            ' A row with no neighbour shows "/" and its answer box, resultat2 or resultat3, is
            ' disabled. When both rows are missing the total box is disabled too, which leaves
            ' only row one to answer.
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
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the labels of each filled row get nombrechiffre followed
            ' by " x". Row one always gets them; rows two and three get them only when their
            ' neighbour was found.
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


        ' Second attempt, run only if the first did not fix the piece: the piece was dropped
        ' within ±10 of the spot 30 left of a fixed even piece. Example: fixed piece at Left 100,
        ' drop at Left 65. Then 65 − 70 = −5, so the piece snaps to Left 70.
        If trg1 = 0 Then
            For a = 1 To 61 'triangle toucher à droite
                For b = 2 To 6 Step 2 'triangle de 4
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)


                    For Each ctrl In Me.Panel1.Controls 'vérification enabled ou non
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' Here the fixed piece's left (g) edge is the one touching, so
                                ' colour 1 or 4 is required. Its number goes to chiffre2g.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                If (triangle4_5.Top - ctrl.Top <= 10 And triangle4_5.Top - ctrl.Top >= -10) And (triangle4_5.Left - (ctrl.Left - 30) <= 10 And triangle4_5.Left - (ctrl.Left - 30) >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()

                                        chiffre2g = chiffreg
                                        triangle4_5.Top = ctrl.Top
                                        triangle4_5.Left = ctrl.Left - 30
                                        triangle4_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 on this path only. The handler does
                                        ' not read it.
                                        gauche = 1
                                    Else
                                        triangle4_5.Top = triangle4_2.Top
                                        triangle4_5.Left = triangle4_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Now the other side of the piece: a fixed piece exactly 30 to its left. Its right (d)
            ' edge must be colour 2 or 4; its number goes to chiffre3d and trd2 is set.
            If trg2 = 1 Then
                For c = 1 To 61

                    For d = 2 To 6 Step 2 'vérification si annulation d'un triangle de 4 jaune
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)


                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"

                                    couleur_triangle()

                                    If triangle4_5.Left - 30 = ctrl2.Left And triangle4_5.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle4_5.Top = triangle4_2.Top
                                            triangle4_5.Left = triangle4_2.Left
                                            triangle4_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The piece below uses the same rule as in the first attempt: same Left, Top 53
            ' greater, h colour 3 or 4. A match sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61

                    For g = 2 To 6 Step 2 'vérification si annulation d'un triangle de 4 jaune
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)

                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "h"

                                    couleur_triangle()

                                    If triangle4_5.Top + 53 = ctrl3.Top And triangle4_5.Left = ctrl3.Left Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "h"
                                            chiffrage()

                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle4_5.Top = triangle4_2.Top
                                            triangle4_5.Left = triangle4_2.Left
                                            triangle4_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is repeated here because this attempt may have moved the piece to
            ' a new spot.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)


                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle4_5.Top = ctrl4.Top And triangle4_5.Left = ctrl4.Left And ctrl4.Name <> "triangle4_5" Then
                                    triangle4_5.Enabled = True
                                    triangle4_5.Top = triangle4_2.Top
                                    triangle4_5.Left = triangle4_2.Left
                                    triangle4_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one now pairs chiffre2g with this piece's right number 8, since the join is on
            ' its right edge. Row two pairs the left neighbour's chiffre3d with the left number 6.
            If trg2 = 1 Then
                Dim calcul As calculseul
                calcul = New calculseul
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
                    mul = Int(2 * Rnd() + 1)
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
                        mul = Int(2 * Rnd() + 1)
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
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = ":"
                    End If

                End If
                ' Missing rows and multiplier labels follow the same rules as in the first
                ' attempt, using the trd2 and trh2 flags.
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


        ' Third attempt, run only if neither side join worked: the piece was dropped about 53
        ' above a fixed even piece. The test keeps Top − ctrl.Top + 53 within ±10. With ctrl.Top
        ' 300 and a drop at Top 250, 250 − 300 + 53 = 3, so the piece snaps to Top 247 at the same
        ' Left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2 'triangle de 4
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)


                    For Each ctrl In Me.Panel1.Controls 'vérification enabled ou non
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The fixed piece below touches this piece with its h edge, so
                                ' colour 3 or 4 is required. Its number goes to chiffre2h.
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "h"

                                couleur_triangle()
                                If (triangle4_5.Top - ctrl.Top + 53 <= 10 And triangle4_5.Top - ctrl.Top + 53 >= -10) And (triangle4_5.Left - ctrl.Left <= 10 And triangle4_5.Left - ctrl.Left >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "h"
                                        chiffrage()

                                        chiffre2h = chiffreh
                                        triangle4_5.Top = ctrl.Top - 53
                                        triangle4_5.Left = ctrl.Left
                                        triangle4_5.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle4_5.Top = triangle4_2.Top
                                        triangle4_5.Left = triangle4_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side neighbours at the new position. A fixed piece 30 to the left must show colour 2
            ' or 4 on its d edge; its number goes to chiffre3d and trd3 is set.
            If trg3 = 1 Then
                For c = 1 To 61

                    For d = 2 To 6 Step 2 'vérification si annulation d'un triangle de 4 jaune
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)


                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"

                                    couleur_triangle()

                                    If triangle4_5.Left - 30 = ctrl2.Left And triangle4_5.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()

                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle4_5.Top = triangle4_2.Top
                                            triangle4_5.Left = triangle4_2.Left
                                            triangle4_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' A fixed piece 30 to the right must show colour 1 or 4 on its g edge. A match stores
            ' chiffre3g and also sets trd3.
            If trg3 = 1 Then
                For f = 1 To 61

                    For g = 2 To 6 Step 2 'vérification si annulation d'un triangle de 4 jaune
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)


                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"

                                    couleur_triangle()

                                    If triangle4_5.Left + 30 = ctrl3.Left And triangle4_5.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()

                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle4_5.Top = triangle4_2.Top
                                            triangle4_5.Left = triangle4_2.Left
                                            triangle4_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap check is run once more, for the position this attempt chose.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)


                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle4_5.Top = ctrl4.Top And triangle4_5.Left = ctrl4.Left And ctrl4.Name <> "triangle4_5" Then
                                    triangle4_5.Enabled = True
                                    triangle4_5.Top = triangle4_2.Top
                                    triangle4_5.Left = triangle4_2.Left
                                    triangle4_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row one pairs the lower piece's chiffre2h with this piece's bottom number 1. Row two
            ' pairs chiffre3d with the left number 6 when trd3 is 1.
            If trg3 = 1 Then
                Dim calcul As calculseul
                calcul = New calculseul
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = ":"
                End If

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
                        mul = Int(2 * Rnd() + 1)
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
                ' Row three depends on trh3. This handler clears trh3 at the start, and none of
                ' the passes in this attempt look for a piece below.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If
                        calcul.signe3.Text = ":"
                    End If

                End If
                ' Missing rows and multiplier labels follow the same rules as in the first two
                ' attempts, using trd3 and trh3.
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
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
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

        ' No attempt succeeded, so the drop was not close enough to a usable fixed piece and the
        ' piece returns to triangle4_2's position. Drops that were rejected for a mismatch or an
        ' overlap already left through Exit Sub.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle4_5.Top = triangle4_2.Top
            triangle4_5.Left = triangle4_2.Left
        End If

        ' Each successful placement adds one to compteurtriangle and shows the new value in
        ' compteur. Rejected drops exit earlier and never reach this point, so they are not
        ' counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
