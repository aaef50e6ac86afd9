' Handles the release of the draggable piece triangle8_2 on the board in Panel1. A right-click
' swaps it for triangle8_3; any other release tries to snap it next to a placed piece, meaning a
' control that is disabled and whose name ends in _1, _3 or _5. Three anchorings are tried in
' order: with the anchor on the left, then on the right, then above. The first that matches also
' checks the piece's two other sides for exact neighbours. Colour codes read through
' couleur_triangle must agree, or the piece goes back to triangle8_1's position. Values read
' through chiffrage fill a new calculseul form with one to three operations, and each successful
' placement adds one to the compteur display.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Does all the placement work for triangle8_2 when the mouse is released. It leans on shared
    ''' variables (the tr flags, couleur1/couleur, chiffre and the chiffre values, operation, mul),
    ''' so the order of the steps below matters. Every early Exit Sub leaves the piece at
    ''' triangle8_1's position and skips both the calculation form and the counter update at the
    ''' end.
    ''' </summary>
    Private Sub triangle8_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle8_2.MouseUpEvent


        ' Right button swaps this piece for triangle8_3. BringToFront makes the swapped piece draw
        ' over any control it overlaps. The rest of the handler does not run.
        If e.button = 2 Then
            triangle8_2.Visible = False
            triangle8_3.Visible = True
            triangle8_3.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown. A release with any button other than the
        ' right one still runs all the placement logic below.
        If e.button = 1 Then _mouseDown = False

        ' The nine flags record which sides matched, with suffix 1, 2 or 3 for the three anchoring
        ' phases. They are cleared on every release because they are shared state, and the final
        ' reset and counter steps test them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed values of this piece. In every phase, chiffre1g is paired in the form with the
        ' value read from a neighbour on its left, chiffre1d with one on its right, and chiffre1h
        ' with one directly above.
        chiffre1g = 7
        chiffre1d = 2
        chiffre1h = 1


        'si carré gauche
        For a = 1 To 61

            ' Phase 1 scans the 183 names triangle1_1 to triangle61_5 whose second index is odd
            ' (1, 3, 5). For each name it walks all of Panel1's controls looking for that name; a
            ' name with no control is simply never matched.
            For b = 1 To 5 Step 2
                ' Example: a = 12 and b = 3 give "triangle12_3".
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed pieces (Enabled = False) can anchor, and only while this
                        ' piece's Top is less than socle1.Top minus triangle1_1's height. A drop
                        ' at or below that line matches in no phase and ends at the reset near the
                        ' end, unless the overlap check sends it back first.
                        If ctrl.Enabled = False And triangle8_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' "triangle12_3" becomes "coul12_3d". The last letter depends on where
                            ' the other piece sits: d for a piece on the left, g for one on the
                            ' right, b for one above.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 has to be set before this call, because the code tests
                            ' couleur right after it returns.
                            couleur_triangle()
                            ' Snap window: Top must be within 10 of the anchor's Top, and Left
                            ' within 10 of the anchor's Left + 30. Example: an anchor at Left 100,
                            ' Top 200 and a drop at Left 136, Top 195 give differences of 6 and
                            ' -5, so the piece snaps to Left 130, Top 200.
                            If triangle8_2.Top - ctrl.Top <= 10 And triangle8_2.Top - ctrl.Top >= -10 And triangle8_2.Left - (ctrl.Left + 30) <= 10 And triangle8_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Codes 1 and 4 are accepted for an anchor on the left. Any other
                                ' code sends the piece back and ends the handler at once, so
                                ' phases 2 and 3 are never tried after a colour mismatch here.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre names the same entry as couleur1. The value
                                    ' chiffrage leaves in chiffred is kept as chiffre2d, the first
                                    ' operand of the form's first line.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Aligning exactly with the anchor lets the neighbour tests
                                    ' below use exact equality instead of the 10-pixel window.
                                    ' Disabling the piece marks it as placed, which is why the
                                    ' overlap check further down must exclude its own name.
                                    triangle8_2.Top = ctrl.Top
                                    triangle8_2.Left = ctrl.Left + 30
                                    triangle8_2.Enabled = False
                                    ' The loops keep running after a snap, so any later candidate
                                    ' is tested against the already snapped position.
                                    trg1 = 1

                                Else
                                    ' On this path the piece has not been disabled yet, so only
                                    ' its position is restored.
                                    triangle8_2.Top = triangle8_1.Top
                                    triangle8_2.Left = triangle8_1.Left

                                    Exit Sub


                                End If

                            End If

                        End If
                    End If
                Next
            Next
        Next
        ' Right-neighbour check, run only after a phase-1 snap. It needs Left + 30 and the same
        ' Top exactly. Example: a piece snapped at Left 130, Top 200 matches a placed piece at
        ' Left 160, Top 200.
        If trg1 = 1 Then
            'si carré droit
            For c = 1 To 61

                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Suffix g is used for a piece on this piece's right.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle8_2.Left + 30 = ctrl2.Left And triangle8_2.Top = ctrl2.Top Then
                                    ' Codes 3 and 4 are accepted on the right. A mismatch undoes
                                    ' the snap and re-enables the piece, since phase 1 disabled
                                    ' it.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' Kept as chiffre3g. trd1 = 1 then fills the form's second
                                        ' line instead of blanking it.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle8_2.Top = triangle8_1.Top
                                        triangle8_2.Left = triangle8_1.Left
                                        triangle8_2.Enabled = True
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Neighbour-above check, also run only after a phase-1 snap. The placed piece must be
        ' exactly 53 higher at the same Left. Example: this piece at Top 253 matches one at Top
        ' 200.
        If trg1 = 1 Then
            'si carré en haut
            For f = 1 To 61

                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle8_2.Top - 53 = ctrl3.Top And triangle8_2.Left = ctrl3.Left Then
                                    ' Codes 2 and 4 are accepted above. Phases 1 and 2 both store
                                    ' this neighbour's value in chiffre4b.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle8_2.Top = triangle8_1.Top
                                        triangle8_2.Left = triangle8_1.Left
                                        triangle8_2.Enabled = True
                                        Exit Sub


                                    End If
                                End If
                            End If
                        End If
                    Next


                Next
            Next
        End If


        ' Overlap check over the names whose second index is even (_2, _4, _6). If a placed one
        ' sits at exactly this piece's position, the piece is sent back and re-enabled, and the
        ' handler ends. Because this runs after the neighbour checks but before the form is built,
        ' such a drop shows no form and does not count.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        ' triangle8_2 itself falls in this even-numbered range and was just
                        ' disabled by the snap. The name test on the next line keeps it from
                        ' matching its own position, which would otherwise reject every snap.
                        If ctrl4.Enabled = False Then
                            'et si maintenant, je veux que triangle8 se réinitialise à sa place, je dois faire ceci
                            If triangle8_2.Top = ctrl4.Top And triangle8_2.Left = ctrl4.Left And ctrl4.Name <> "triangle8_2" Then
                                triangle8_2.Enabled = True
                                triangle8_2.Top = triangle8_1.Top
                                triangle8_2.Left = triangle8_1.Left

                                triangle8_2.Enabled = True

                                Exit Sub

                            End If

                        End If
                    End If
                Next

            Next
        Next
        ' A phase-1 snap opens a new calculseul form on each successful release. The form is shown
        ' first and then filled. Line one pairs the left anchor's chiffre2d with chiffre1g.
        If trg1 = 1 Then
            Dim calcul1 As New calculseul
            calcul1.Show()

            ' operation selects the sign. With 1, '+' keeps the neighbour's value first. With 2,
            ' '-', and with 4, ':', the larger value goes first. With 3, 'x', the order is random.
            ' Example: chiffre2d = 3 and chiffre1g = 7 under operation 2 fail the 3 > 7 test, so
            ' the form shows 7 - 3.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d                                                                           'on vérifie
                calcul1.chiffre2.Text = chiffre1g

                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' On a tie the Else branch runs, and it shows the same two figures.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d                                                                        'on vérifie
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d

                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2 with equal odds. Randomize reseeds the generator from the system timer
                ' first. The result goes into the shared mul.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d

                End If

                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, for example 7 : 2
                ' rather than 2 : 7.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d                                               'On vérifie
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If


                calcul1.signe1.Text = ":"
            End If


            ' The second line applies the same operation rules to the right neighbour, pairing
            ' chiffre3g with chiffre1d. It is filled only when trd1 was set above.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g

                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g

                    End If

                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g   'On vérifie
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If


                    calcul1.signe2.Text = ":"
                End If
            End If


            ' The third line handles the neighbour above, pairing chiffre4b with chiffre1h under
            ' the same rules.
            If trh1 = 1 Then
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
                    mul = Int(2 * Rnd() + 1)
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
            ' A side with no neighbour shows "/" in its operands and result, and its result box is
            ' disabled so it cannot be filled.
            If trd1 = 0 Then
                calcul1.chiffre3.Text = "/"
                calcul1.chiffre4.Text = "/"
                calcul1.resultat2.Text = "/"
                calcul1.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calcul1.chiffre5.Text = "/"
                calcul1.chiffre6.Text = "/"
                calcul1.resultat3.Text = "/"
                calcul1.resultat3.Enabled = False
            End If

            ' When only the first line is present, the total box is blanked and disabled the same
            ' way.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand gets the prefix nombrechiffre followed by "
            ' x". m1/m2 always get it, while m3/m4 and m5/m6 get it only when their line was
            ' filled. Example: nombrechiffre = 3 gives "3 x".
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre & " x"
                calcul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre & " x"
                    calcul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre & " x"
                    calcul1.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If

        ' Phase 2 runs only when phase 1 made no snap. The anchor must be on the right, with this
        ' piece's Left within 10 of the anchor's Left - 30. Example: an anchor at Left 130 targets
        ' 100, and a drop at Left 92 gives -8, so it snaps to 100.
        If trg1 = 0 Then                                            'si il n'y a pas de chiffre dans grand carré gauche

            'si carré droit
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle8_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle8_2.Top - ctrl.Top <= 10 And triangle8_2.Top - ctrl.Top >= -10 And triangle8_2.Left - (ctrl.Left - 30) <= 10 And triangle8_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Codes 3 and 4 are accepted for an anchor on the right, the
                                    ' same pair phase 1 accepts for its right neighbour. A
                                    ' mismatch ends the handler before phase 3.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' Kept as chiffre2g. It is paired with chiffre1d in the
                                        ' form's first line.
                                        chiffre2g = chiffreg
                                        triangle8_2.Top = ctrl.Top
                                        triangle8_2.Left = ctrl.Left - 30
                                        triangle8_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle8_2.Top = triangle8_1.Top
                                        triangle8_2.Left = triangle8_1.Left

                                        Exit Sub


                                    End If

                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Left-neighbour check after a phase-2 snap. It needs exactly Left - 30 and the same
            ' Top, and accepts codes 1 and 4.
            If trg2 = 1 Then
                'si carré gauche
                For c = 1 To 61

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Example: a piece snapped at Left 100, Top 200 matches a
                                    ' placed piece at Left 70, Top 200.
                                    If triangle8_2.Left - 30 = ctrl2.Left And triangle8_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            ' Kept as chiffre3d for the form's second line, next
                                            ' to chiffre1g.
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle8_2.Top = triangle8_1.Top
                                            triangle8_2.Left = triangle8_1.Left
                                            triangle8_2.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Neighbour above, exactly 53 higher at the same Left, with codes 2 and 4, as in phase
            ' 1.
            If trg2 = 1 Then
                'si carré en haut
                For f = 1 To 61

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle8_2.Top - 53 = ctrl3.Top And triangle8_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle8_2.Top = triangle8_1.Top
                                            triangle8_2.Left = triangle8_1.Left
                                            triangle8_2.Enabled = True
                                            Exit Sub


                                        End If
                                    End If
                                End If
                            End If
                        Next


                    Next
                Next
            End If

            ' The same overlap check as after phase 1, including the exclusion of this piece's own
            ' name.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                'et si maintenant, je veux que triangle8 se réinitialise à sa place, je dois faire ceci
                                If triangle8_2.Top = ctrl4.Top And triangle8_2.Left = ctrl4.Left And ctrl4.Name <> "triangle8_2" Then
                                    triangle8_2.Enabled = True
                                    triangle8_2.Top = triangle8_1.Top
                                    triangle8_2.Left = triangle8_1.Left

                                    triangle8_2.Enabled = True

                                    Exit Sub

                                End If

                            End If
                        End If
                    Next

                Next
            Next
            ' The same form-filling rules as phase 1, with chiffre2g paired with chiffre1d,
            ' chiffre3d with chiffre1g, and chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim calcul2 As New calculseul
                calcul2.Show()

                ' With operation 1 and chiffre2g = 4, the first line reads 4 + 2, since chiffre1d
                ' is 2.
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g                                                                           'on vérifie
                    calcul2.chiffre2.Text = chiffre1d

                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g                                                                        'on vérifie
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g

                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g

                    End If

                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g                                               'On vérifie
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If


                    calcul2.signe1.Text = ":"
                End If


                If trd2 = 1 Then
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
                        mul = Int(2 * Rnd() + 1)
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
                            calcul2.chiffre3.Text = chiffre3d   'On vérifie
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If


                        calcul2.signe2.Text = ":"
                    End If
                End If


                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b

                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b

                        End If

                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If


                        calcul2.signe3.Text = ":"
                    End If


                End If

                If trd2 = 0 Then
                    calcul2.chiffre3.Text = "/"
                    calcul2.chiffre4.Text = "/"
                    calcul2.resultat2.Text = "/"
                    calcul2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calcul2.chiffre5.Text = "/"
                    calcul2.chiffre6.Text = "/"
                    calcul2.resultat3.Text = "/"
                    calcul2.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calcul2.total.Text = "/"
                    calcul2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul2.m1.Text = nombrechiffre & " x"
                    calcul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre & " x"
                        calcul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre & " x"
                        calcul2.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If


        End If


        ' Phase 3 runs only when neither side anchoring snapped. Here the anchor is above: the
        ' target Top is the anchor's Top + 53 and the target Left is the anchor's Left, each
        ' within 10. Example: an anchor at Top 200 and a drop at Top 258 give 258 - 200 - 53 = 5,
        ' so the piece snaps to Top 253.
        If trg1 = 0 And trg2 = 0 Then
            'aucun calcul n'a été fait alors il doit chercher les autres carrés(tout cas possible)

            'si carré en haut
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle8_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                If triangle8_2.Top - ctrl.Top - 53 <= 10 And triangle8_2.Top - ctrl.Top - 53 >= -10 And triangle8_2.Left - ctrl.Left <= 10 And triangle8_2.Left - ctrl.Left >= -10 Then
                                    ' Codes 2 and 4 are accepted, the same pair the other phases
                                    ' accept for a neighbour above.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' Kept as chiffre2b. It is paired with chiffre1h in the
                                        ' first line.
                                        chiffre2b = chiffreb
                                        triangle8_2.Top = ctrl.Top + 53
                                        triangle8_2.Left = ctrl.Left
                                        triangle8_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle8_2.Top = triangle8_1.Top
                                        triangle8_2.Left = triangle8_1.Left

                                        Exit Sub


                                    End If

                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' With the anchor above, both sides are checked with exact positions. First the left
            ' side, at Left - 30 with codes 1 and 4, stored in chiffre3d. Then the right side, at
            ' Left + 30 with codes 3 and 4, stored in chiffre4g.
            If trg3 = 1 Then
                'si carré gauche
                For c = 1 To 61

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle8_2.Left - 30 = ctrl2.Left And triangle8_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle8_2.Top = triangle8_1.Top
                                            triangle8_2.Left = triangle8_1.Left
                                            triangle8_2.Enabled = True
                                            Exit Sub

                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Here the right neighbour feeds trh3 and the form's third line, which the other
            ' phases use for the neighbour above.
            If trg3 = 1 Then
                'si carré droit
                For f = 1 To 61

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle8_2.Left + 30 = ctrl3.Left And triangle8_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle8_2.Top = triangle8_1.Top
                                            triangle8_2.Left = triangle8_1.Left
                                            triangle8_2.Enabled = True
                                            Exit Sub


                                        End If
                                    End If
                                End If
                            End If
                        Next


                    Next
                Next
            End If

            ' The same overlap check again. It runs after the phase-3 neighbour tests and before
            ' the form is shown.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                'et si maintenant, je veux que triangle8 se réinitialise à sa place, je dois faire ceci
                                If triangle8_2.Top = ctrl4.Top And triangle8_2.Left = ctrl4.Left And ctrl4.Name <> "triangle8_2" Then
                                    triangle8_2.Enabled = True
                                    triangle8_2.Top = triangle8_1.Top
                                    triangle8_2.Left = triangle8_1.Left

                                    triangle8_2.Enabled = True

                                    Exit Sub

                                End If

                            End If
                        End If
                    Next

                Next
            Next
            ' The same form-filling rules, pairing chiffre2b with chiffre1h, chiffre3d with
            ' chiffre1g, and chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()

                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b                                                                           'on vérifie
                    calcul3.chiffre2.Text = chiffre1h

                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b                                                                        'on vérifie
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b

                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b

                    End If

                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b                                               'On vérifie
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If


                    calcul3.signe1.Text = ":"
                End If


                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d

                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d

                        End If

                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d   'On vérifie
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If


                        calcul3.signe2.Text = ":"
                    End If
                End If


                ' Example under operation 3: when mul is 2, the third line shows chiffre1d (2)
                ' before chiffre4g.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g

                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g

                        End If

                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If


                        calcul3.signe3.Text = ":"
                    End If


                End If

                ' Lines without a neighbour are blanked with "/" as in the other phases.
                If trd3 = 0 Then
                    calcul3.chiffre3.Text = "/"
                    calcul3.chiffre4.Text = "/"
                    calcul3.resultat2.Text = "/"
                    calcul3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calcul3.chiffre5.Text = "/"
                    calcul3.chiffre6.Text = "/"
                    calcul3.resultat3.Text = "/"
                    calcul3.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calcul3.total.Text = "/"
                    calcul3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    calcul3.m1.Text = nombrechiffre & " x"
                    calcul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre & " x"
                        calcul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre & " x"
                        calcul3.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If

        End If

        ' No phase snapped: the drop was at or below the socle1 limit, or no placed piece was
        ' within the window. The piece returns to triangle8_1's position and stays enabled,
        ' because this handler disables it only on a snap.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            'on remet à sa place
            triangle8_2.Top = triangle8_1.Top
            triangle8_2.Left = triangle8_1.Left

        End If

        ' Only releases that end with a snap reach this point with a flag set, since every
        ' rejection exits earlier. The running total is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
