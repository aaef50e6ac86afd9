' Handles releasing the draggable piece triangle44_2 on Panel1: it snaps the piece next to an
' already placed (disabled) triangle, checks the colours of the sides it touches, and opens a
' calculseul window with one arithmetic row per matching contact. Placement is tried in three
' orientations in a fixed order: to the right of a target's "d" side, to the left of a target's
' "g" side, and below a target's "b" side. Each later orientation runs only if no earlier one
' snapped (trg1, trg2 and trg3 act as the guards). The side keys go through
' couleur1/couleur_triangle and chiffre/chiffrage, and the window's layout depends on the shared
' operation, chiffremultiple and nombrechiffre values. A rejected contact or an overlap puts the
' piece back at triangle44_1 and leaves early; only a finished placement adds one to
' compteurtriangle.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Button 2 never reaches the placement logic. Button 1 and any other button value run the full
    ''' snap-and-check sequence below, but only button 1 clears _mouseDown.
    ''' </summary>
    Private Sub triangle44_2_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle44_2.MouseUpEvent
        ' The right button swaps triangle44_2 for triangle44_3 and brings it to the front. The rest
        ' of the handler does not run afterwards, positioned by triangle44_2.
        If e.button = 2 Then
            triangle44_2.Visible = False
            triangle44_3.Visible = True
            triangle44_3.BringToFront()
            Exit Sub
        End If


        ' Est ce qu'il pose le triangle du bas dans une case de alvatra ? haut/bas/gauche/droite/etc... (boucles)
        ' Si oui quelle opération cherche t'il



        If e.button = 1 Then
            ' Only the left button clears the drag flag; the scans below run whatever the button
            ' value was, as long as it is not 2.
            _mouseDown = False
        End If


        ' These flags are class-level state, so they must be cleared on every release. Otherwise a
        ' success left over from an earlier drop would skip the later orientations and open a
        ' calculation window for a contact that no longer exists.
        trg1 = 0                         'Ici je met a 0 les 3 triangles du bas  (Droite/Bas/Gauche)
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers on the piece's own left (g), right (d) and top (h) faces.
        ' Each one is the second operand paired with the number read from the neighbour side it
        ' touches: g with a neighbour's d, d with a neighbour's g, and h with a neighbour's b.
        chiffre1g = 6
        chiffre1d = 3
        chiffre1h = 2
        ' First orientation: the piece sits just right of a placed triangle. Only names with an
        ' odd second index (_1, _3, _5) are tested as anchors, covering triangle1_1 through
        ' triangle61_5.
        For a = 1 To 61

            For b = 1 To 5 Step 2
                ' For example, a=12 and b=3 give "triangle12_3"; the inner loop then searches
                ' every control of Panel1 for that exact name.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Me.Panel1.Controls        'Ici je r¿alise une boucle qui parcous tous les panels et triangles du formulaires
                    If ctrl.Name = triangle Then
                        ' Disabled triangles count as already placed. The piece must also be
                        ' dropped above the line at socle1.Top minus one triangle height,
                        ' otherwise no anchor matches and the piece falls through to the reset at
                        ' the end.
                        If ctrl.Enabled = False And triangle44_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid starting at character 9 skips the eight letters of "triangle",
                            ' so "triangle12_3" becomes "coul12_3d", the key for the anchor's d
                            ' side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read right after this call, which takes its key from
                            ' couleur1. The call runs for every disabled anchor, even when the
                            ' distance test below then fails.
                            couleur_triangle()
                            ' The drop counts if it lies within 10 pixels of the anchor's Top and
                            ' of its Left plus 30. Example: an anchor at Left 100, Top 200 and a
                            ' drop at Left 135, Top 195 give offsets 5 and -5, so the piece snaps
                            ' to Left 130, Top 200.
                            If triangle44_2.Top - ctrl.Top <= 10 And triangle44_2.Top - ctrl.Top >= -10 And triangle44_2.Left - (ctrl.Left + 30) <= 10 And triangle44_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's d side must have colour 1 or 4. Any other colour
                                ' sends the piece back to triangle44_1 and stops the handler.
                                ' Enabled is not changed there because the piece has not been
                                ' disabled yet in this path.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage takes its key from chiffre, and the d-side number
                                    ' is read from chiffred just after. It is stored as chiffre2d
                                    ' for the first row of the calculation.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap puts the piece on exact grid coordinates, which the
                                    ' neighbour checks below compare with strict equality.
                                    ' Disabling the piece marks it as placed, just like the
                                    ' anchors scanned here.
                                    triangle44_2.Top = ctrl.Top : triangle44_2.Left = ctrl.Left + 30
                                    triangle44_2.Enabled = False
                                    trg1 = 1
                                Else : triangle44_2.Top = triangle44_1.Top : triangle44_2.Left = triangle44_1.Left : Exit Sub
                                End If

                            End If
                        End If
                    End If

                Next

            Next

        Next
        ' Droite
        If trg1 = 1 Then
            ' With the piece snapped, this looks for a placed triangle exactly 30 pixels to its
            ' right at the same Top. That triangle's g side must be colour 2 or 4. A wrong colour
            ' re-enables the piece, sends it back and exits, so no window opens and the counter is
            ' not increased.
            For c = 1 To 61

                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Me.Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle44_2.Left + 30 = ctrl2.Left And triangle44_2.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's g-side number becomes the first operand
                                        ' of the second row, paired later with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else : triangle44_2.Top = triangle44_1.Top : triangle44_2.Left = triangle44_1.Left : triangle44_2.Enabled = True : Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next

            Next
        End If


        ' This checks the row above: a placed triangle whose Top is exactly 53 pixels higher at
        ' the same Left. For example, a piece at Top 200 is compared with a triangle at Top 147.
        ' Its b side is accepted for any colour from 1 to 4, and any other value rejects the drop.
        If trg1 = 1 Then
            For f = 1 To 61

                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Me.Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle44_2.Top - 53 = ctrl3.Top And triangle44_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' The upper neighbour's b-side number feeds the third row,
                                        ' paired with chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else : triangle44_2.Top = triangle44_1.Top : triangle44_2.Left = triangle44_1.Left : triangle44_2.Enabled = True : Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next

                Next

            Next
        End If
        ' Overlap guard: if a placed triangle with an even second index (_2, _4, _6) already
        ' occupies the exact spot, the drop is undone. The piece excludes itself by name because
        ' it is now disabled at that same spot.
        For h = 1 To 61

            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Me.Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle44_2.Top = ctrl4.Top And triangle44_2.Left = ctrl4.Left And ctrl4.Name <> "triangle44_2" Then
                                triangle44_2.Enabled = True : triangle44_2.Top = triangle44_1.Top : triangle44_2.Left = triangle44_1.Left : triangle44_2.Enabled = True : Exit Sub
                            End If


                        End If
                    End If
                Next

            Next


        Next

        ' A successful first-orientation placement opens a new, non-modal calculseul window. The
        ' window is shown first and its labels are filled afterwards. Each row holds neighbour
        ' number, sign, then piece number, and the order depends on operation.
        If trg1 = 1 Then
            Dim calcul As calculseul
            calcul = New calculseul
            calcul.Show()
            ' Operation 1 is addition, with the neighbour's number always first.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first. For example, chiffre2d 4 and
                ' chiffre1g 6 give "6 - 4". When the two are equal, the else branch puts the
                ' piece's number first, which gives the same values.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For multiplication the order is random. Randomize reseeds the generator, and
                ' Int(2 * Rnd() + 1) gives 1 or 2 because Rnd returns values in [0, 1).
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
                ' Division uses the same larger-first rule as subtraction, so the dividend is
                ' never the smaller operand.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' The second row is filled only when the right-hand neighbour was found. Otherwise it
            ' is blanked further down.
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
            ' The third row is filled only when the neighbour above was found.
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
                    mul = Int(2 * Rnd() + 1)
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
            ' A row with no contact has its operands and its result box set to "/", and the result
            ' box is disabled, so only real contacts can be answered.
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
            ' When neither extra row exists, the total box is blanked and disabled as well,
            ' leaving only the first row active.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' With chiffremultiple set to 1, every active operand label gets the prefix
            ' nombrechiffre followed by " x". For example, nombrechiffre 3 shows "3 x" before each
            ' number. Rows without a contact keep their labels unchanged.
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

        ' Second orientation, tried only when the first one did not snap: the piece sits just left
        ' of a placed triangle. This uses the anchor's g side with colour 2 or 4, and the piece
        ' snaps to the anchor's Left minus 30.
        If trg1 = 0 Then
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls        'Ici je r¿alise une boucle qui parcous tous les panels et triangles du formulaires
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle44_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This uses the same 10-pixel tolerance as the first orientation,
                                ' but the target spot is 30 pixels to the left of the anchor.
                                ' Example: an anchor at Left 100 and a drop at Left 64 gives 64 -
                                ' 70 = -6, so the piece snaps to Left 70.
                                If triangle44_2.Top - ctrl.Top <= 10 And triangle44_2.Top - ctrl.Top >= -10 And triangle44_2.Left - (ctrl.Left - 30) <= 10 And triangle44_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's g-side number becomes the first operand,
                                        ' paired with chiffre1d. gauche is set to 1 only in this
                                        ' orientation.
                                        chiffre2g = chiffreg
                                        triangle44_2.Top = ctrl.Top : triangle44_2.Left = ctrl.Left - 30
                                        triangle44_2.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else : triangle44_2.Top = triangle44_1.Top : triangle44_2.Left = triangle44_1.Left : Exit Sub
                                    End If

                                End If
                            End If
                        End If

                    Next

                Next

            Next


            ' Droite
            If trg2 = 1 Then
                ' In this orientation the side contact is on the left. A placed triangle exactly
                ' 30 pixels to the left must show colour 1 or 4 on its d side, and that number is
                ' paired with chiffre1g.
                For c = 1 To 61

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle44_2.Left - 30 = ctrl2.Left And triangle44_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else : triangle44_2.Top = triangle44_1.Top : triangle44_2.Left = triangle44_1.Left : triangle44_2.Enabled = True : Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If


            ' The check above the piece works as in the first orientation: exactly 53 pixels
            ' higher, any colour from 1 to 4 on the b side. It overwrites chiffre4b and sets trh2.
            If trg2 = 1 Then
                For f = 1 To 61

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle44_2.Top - 53 = ctrl3.Top And triangle44_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else : triangle44_2.Top = triangle44_1.Top : triangle44_2.Left = triangle44_1.Left : triangle44_2.Enabled = True : Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If
            ' The same overlap guard as before; a placed even-index triangle at the exact spot
            ' undoes the drop before any window opens.
            For h = 1 To 61

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle44_2.Top = ctrl4.Top And triangle44_2.Left = ctrl4.Left And ctrl4.Name <> "triangle44_2" Then
                                    triangle44_2.Enabled = True : triangle44_2.Top = triangle44_1.Top : triangle44_2.Left = triangle44_1.Left : triangle44_2.Enabled = True : Exit Sub
                                End If


                            End If
                        End If
                    Next

                Next


            Next

            ' The window for the second orientation pairs chiffre2g with chiffre1d, chiffre3d with
            ' chiffre1g, and chiffre4b with chiffre1h. It uses the same ordering rules per
            ' operation as the first window.
            If trg2 = 1 Then
                Dim calcul As calculseul
                calcul = New calculseul
                calcul.Show()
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

                ' The second row appears only if the left-hand neighbour's d side was accepted.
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Missing rows are blanked and disabled, exactly as in the first window.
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
                ' The multiplier prefix is applied only to the rows that exist in this placement.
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
        ' Third orientation, tried only when neither side placement snapped: the piece sits under
        ' a placed triangle. The offset is Top minus anchor Top minus 53, within 10 pixels, with
        ' Left within 10 pixels. Example: an anchor at Top 100, Left 50 and a drop at Top 150,
        ' Left 55 give -3 and 5, so the piece snaps to Top 153, Left 50.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Me.Panel1.Controls        'Ici je r¿alise une boucle qui parcous tous les panels et triangles du formulaires
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle44_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                If triangle44_2.Top - ctrl.Top - 53 <= 10 And triangle44_2.Top - ctrl.Top - 53 >= -10 And triangle44_2.Left - ctrl.Left <= 10 And triangle44_2.Left - ctrl.Left >= -10 Then
                                    ' Any colour from 1 to 4 on the anchor's b side is accepted.
                                    ' That number is stored as chiffre2b and paired with the
                                    ' piece's top value chiffre1h.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle44_2.Top = ctrl.Top + 53 : triangle44_2.Left = ctrl.Left
                                        triangle44_2.Enabled = False
                                        trg3 = 1
                                    Else : triangle44_2.Top = triangle44_1.Top : triangle44_2.Left = triangle44_1.Left : Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next

                Next

            Next

            ' Droite
            If trg3 = 1 Then
                ' After snapping below, a placed triangle exactly 30 pixels to the left must show
                ' colour 1 or 4 on its d side. Its number goes into chiffre3d for the second row.
                For c = 1 To 61

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Me.Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle44_2.Left - 30 = ctrl2.Left And triangle44_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else : triangle44_2.Top = triangle44_1.Top : triangle44_2.Left = triangle44_1.Left : triangle44_2.Enabled = True : Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If


            ' In this orientation the third row comes from the right-hand neighbour, not from
            ' above. A triangle exactly 30 pixels to the right must show colour 2 or 4 on its g
            ' side, and its number becomes chiffre4g, paired with chiffre1d.
            If trg3 = 1 Then
                For f = 1 To 61

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Me.Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle44_2.Left + 30 = ctrl3.Left And triangle44_2.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else : triangle44_2.Top = triangle44_1.Top : triangle44_2.Left = triangle44_1.Left : triangle44_2.Enabled = True : Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If
            ' This is the final overlap guard for the under-placement; it works like the two
            ' earlier guards.
            For h = 1 To 61

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Me.Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle44_2.Top = ctrl4.Top And triangle44_2.Left = ctrl4.Left And ctrl4.Name <> "triangle44_2" Then
                                    triangle44_2.Enabled = True : triangle44_2.Top = triangle44_1.Top : triangle44_2.Left = triangle44_1.Left : triangle44_2.Enabled = True : Exit Sub
                                End If


                            End If
                        End If
                    Next

                Next


            Next

            ' The window for the third orientation pairs chiffre2b with chiffre1h, chiffre3d with
            ' chiffre1g, and chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul As calculseul
                calcul = New calculseul
                calcul.Show()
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
                    mul = Int(2 * Rnd() + 1)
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
                ' The third row is driven by trh3, which only the right-hand check of this
                ' orientation sets.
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
                        mul = Int(2 * Rnd() + 1)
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
                ' Rows without a contact are blanked and disabled, as in the other two windows.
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
                ' The multiplier prefix goes only on rows that were actually filled.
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
        ' When no orientation snapped, for example after a drop below the socle line or far from
        ' every anchor, the piece returns to the spot of triangle44_1 and stays enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle44_2.Top = triangle44_1.Top
            triangle44_2.Left = triangle44_1.Left
        End If
        ' The counter rises by one per completed placement and is shown in compteur. Rejected
        ' contacts and overlaps exit earlier, so they never reach this step.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
