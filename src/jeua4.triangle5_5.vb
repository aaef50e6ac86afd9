' Handles the release of the triangle5_5 puzzle piece in Panel1. A right release swaps it for its
' twin triangle5_6; any other release tries to snap it beside a piece that is already placed.
' Three placement modes are tried in order, each only if the earlier ones found no anchor: to the
' right of a placed piece, to its left, or 53 pixels above it. After a snap, exact-position
' searches collect the numbers of other touching sides, and an overlap check can still send the
' piece back to triangle5_2's position. A new calculseul form then gets one operation row per
' matched side. Results pass through shared fields such as couleur, chiffre, chiffred/g/h and the
' tr flags, so couleur1 or chiffre must be set before each call to couleur_triangle or chiffrage.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    Private Sub triangle5_5_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle5_5.MouseUpEvent
        ' Button 2 is the right button. The piece is replaced by its flipped twin triangle5_6,
        ' which is shown and brought in front of overlapping pieces. The placement search below does
        ' not run after a right release.
        If e.button = 2 Then 'bouton droit
            triangle5_5.Visible = False
            triangle5_6.Visible = True
            triangle5_6.BringToFront()
            Exit Sub
        End If
        If e.button = 1 Then 'bouton gauche
            ' Only the left button clears _mouseDown. Buttons other than 1 and 2 leave it
            ' unchanged but still run the whole placement search below.
            _mouseDown = False
        End If

        ' Clears the nine match flags on every release, because each later branch is chosen by
        ' testing them. The letter after tr names the side found (g, d or h); the digit names the
        ' placement mode: 1 to the right of an anchor, 2 to the left of one, 3 above one.
        trg1 = 0 : trd1 = 0 : trh1 = 0
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0
        ' The piece's own numbers for its three sides. Each calculation row pairs one of them with
        ' a number read from a touching neighbour: chiffre1g with a neighbour's d side, chiffre1d
        ' with a g side, and chiffre1b with an h side.
        chiffre1g = 6 : chiffre1d = 7 : chiffre1b = 8
        'recherche triangle de direction gauche
        For a = 1 To 61
            ' b takes 2, 4 and 6, so only names with an even second index can serve as anchors,
            ' and triangle5_5 itself is never one. That makes 61 x 3 = 183 names per scan, each
            ' compared with every control in Panel1.
            For b = 2 To 6 Step 2
                ' Names that exist in no Panel1 control just produce no match in the inner loop.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' An anchor must already be fixed (Enabled False, as a snapped piece is
                        ' set below). It must also sit higher than socle1's top minus one piece
                        ' height, so pieces still lying in the lower area are ignored. The
                        ' exact-position neighbour searches later do not apply this height limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest, so triangle12_4 gives couleur1 = "coul12_4d". The suffix
                            ' selects the side being looked up. couleur_triangle takes no
                            ' arguments, so couleur1 must be set before the call, and couleur is
                            ' what gets tested afterwards.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window of 10 pixels each way around the slot 30 pixels right of
                            ' the anchor. Example: anchor at Left 100, Top 200, piece released at
                            ' Left 137, Top 195. That gives 137 - 130 = 7 and 195 - 200 = -5, both
                            ' inside the window, so the piece moves to 130, 200.
                            If triangle5_5.Top - ctrl.Top <= 10 And triangle5_5.Top - ctrl.Top >= -10 And triangle5_5.Left - (ctrl.Left + 30) <= 10 And triangle5_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 3 or 4 accepts a piece on the anchor's d side. Any
                                ' other value inside the window rejects the drop.
                                If couleur = 3 Or couleur = 4 Then 'triangle droit
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage also takes its input through the shared chiffre
                                    ' and answers in chiffred. The answer is copied at once
                                    ' because the searches that follow call chiffrage again.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle5_5.Top = ctrl.Top
                                    triangle5_5.Left = ctrl.Left + 30
                                    ' Enabled False marks the piece as placed. The loops keep
                                    ' running after a match, so the position set here is what the
                                    ' following exact-position searches measure from.
                                    triangle5_5.Enabled = False
                                    ' trg1 = 1 turns on the neighbour searches and the first form,
                                    ' and keeps modes 2 and 3 from running.
                                    trg1 = 1
                                Else
                                    ' A rejection puts the piece on triangle5_2's position and
                                    ' leaves before any form is shown or the counter changes.
                                    triangle5_5.Top = triangle5_2.Top
                                    triangle5_5.Left = triangle5_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'recherche triangle de direction droit
        If trg1 = 1 Then
            ' Runs only after a snap, because it measures from the final position. A fixed
            ' neighbour whose Left is exactly 30 more at the same Top touches the piece's right
            ' edge. No tolerance applies here, so only exact alignment counts.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact match only. With the piece at 130, 200, the neighbour must
                                ' be at Left 160, Top 200.
                                If triangle5_5.Left + 30 = ctrl2.Left And triangle5_5.Top = ctrl2.Top Then
                                    ' A g side with couleur 1 or 4 adds row 2. Any other value
                                    ' undoes the snap, sets Enabled back to True so the piece can
                                    ' be dragged again, and exits without a form.
                                    If couleur = 1 Or couleur = 4 Then 'triangle gauche
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        ' trd1 = 1 later fills row 2 instead of the "/"
                                        ' placeholders.
                                        trd1 = 1
                                    Else
                                        triangle5_5.Top = triangle5_2.Top
                                        triangle5_5.Left = triangle5_2.Left
                                        triangle5_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If

                    Next
                Next
            Next
        End If

        'recherche triangle de direction haut
        If trg1 = 1 Then
            ' Looks for a fixed piece exactly 53 pixels lower at the same Left; its h side is read
            ' here.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle5_5.Top + 53 = ctrl3.Top And triangle5_5.Left = ctrl3.Left Then
                                    ' couleur 2 or 4 accepts the lower neighbour. Any other value
                                    ' undoes the drop in the same way as the right-side search.
                                    If couleur = 2 Or couleur = 4 Then 'triangle haut
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        ' trh1 = 1 later fills row 3 of the first form.
                                        trh1 = 1
                                    Else
                                        triangle5_5.Top = triangle5_2.Top
                                        triangle5_5.Left = triangle5_2.Left
                                        triangle5_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next
                Next
            Next
        End If

        'recherche triangle de direction bas
        For h = 1 To 61
            ' Overlap check over names with odd second index 1, 3 and 5. If any fixed piece sits
            ' at exactly the same Top and Left, the drop is undone. This runs whether or not a
            ' snap happened, and before any form is created, so an undone drop opens no form.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle5_5 itself has an odd index and was disabled by a snap
                            ' above. The name test keeps it from matching its own position.
                            If triangle5_5.Top = ctrl4.Top And triangle5_5.Left = ctrl4.Left And ctrl4.Name <> "triangle5_5" Then
                                triangle5_5.Enabled = True
                                triangle5_5.Top = triangle5_2.Top
                                triangle5_5.Left = triangle5_2.Left
                                triangle5_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next


        'affichage calculs triangle de direction gauche
        If trg1 = 1 Then
            ' A new calculseul form is created for each accepted drop in this mode. It is shown
            ' first and its labels are filled afterwards. Row 1 holds the anchor's number with the
            ' piece's own, row 2 (chiffre3/chiffre4) the right neighbour, and row 3
            ' (chiffre5/chiffre6) the lower neighbour.
            Dim calcul1 As New calculseul
            calcul1.Show()
            ' operation is shared state set outside this handler. Values 1 to 4 pick the sign; any
            ' other value leaves row 1's operands and sign as the form already had them.
            If operation = 1 Then 'addition
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then 'soustraction
                ' For subtraction the larger number goes first, so the shown difference is never
                ' negative. With chiffre2d = 3 and chiffre1g = 6 the row reads 6 - 3. Equal values
                ' take the Else branch, which writes the same text either way.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then 'multiplication
                ' Randomize reseeds from the system timer. Rnd lies in [0, 1), so Int(2 * Rnd() +
                ' 1) is 1 or 2 with equal chance and only decides which operand is written first.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then 'division
                ' Division also puts the larger number first, so the dividend is never the smaller
                ' of the two.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If
            ' Row 2 follows the same per-operation rules, pairing the right neighbour's g number
            ' with the piece's own chiffre1d.
            If trd1 = 1 Then
                If operation = 1 Then 'addition
                    calcul1.chiffre3.Text = chiffre3g
                    calcul1.chiffre4.Text = chiffre1d
                    calcul1.signe2.Text = "+"
                ElseIf operation = 2 Then 'soustraction
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "-"
                ElseIf operation = 3 Then 'multiplication
                    ' A fresh 1-or-2 draw is made for each multiplication row, so the rows can
                    ' come out in different orders.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = "x"
                ElseIf operation = 4 Then 'division
                    If chiffre3g > chiffre1d Then
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs the lower neighbour's h number with chiffre1b under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then 'addition
                    calcul1.chiffre5.Text = chiffre4h
                    calcul1.chiffre6.Text = chiffre1b
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then 'soustraction
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then 'multiplication
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then 'division
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If
            ' A row with no matching neighbour shows "/" in both operands and its result, and its
            ' result field is disabled.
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
            ' total is disabled only when both extra rows are missing. With one or two extra rows
            ' present it stays active.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, the m labels of each row in use are prefixed with
            ' nombrechiffre followed by " x". Rows 2 and 3 get them only when their neighbour was
            ' found.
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


        'recherche triangle de direction droit
        If trg1 = 0 Then
            ' Second mode, reached only when no anchor took the piece on its right. It uses the
            ' same anchor filters, but the slot is 30 pixels left of the anchor. Example: an
            ' anchor at Left 100 snaps the piece to Left 70.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle5_5.Top - ctrl.Top <= 10 And triangle5_5.Top - ctrl.Top >= -10 And triangle5_5.Left - (ctrl.Left - 30) <= 10 And triangle5_5.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Here the anchor's g side must accept the piece, with couleur
                                    ' 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then 'triangle gauche
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's g number becomes the row 1 operand for this
                                        ' mode.
                                        chiffre2g = chiffreg
                                        triangle5_5.Top = ctrl.Top
                                        triangle5_5.Left = ctrl.Left - 30
                                        triangle5_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is a shared flag set only in this mode; nothing
                                        ' in this handler resets or reads it.
                                        gauche = 1
                                    Else
                                        triangle5_5.Top = triangle5_2.Top
                                        triangle5_5.Left = triangle5_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' With the piece now on the anchor's left, the neighbour at its own left edge sits
            ' exactly 30 pixels further left. That neighbour's d side (couleur 3 or 4) supplies
            ' chiffre3d for row 2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle5_5.Left - 30 = ctrl2.Left And triangle5_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then 'triangle droit
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle5_5.Top = triangle5_2.Top
                                            triangle5_5.Left = triangle5_2.Left
                                            triangle5_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            'recherche triangle de direction haut
            If trg2 = 1 Then
                ' The lower-neighbour search is the same as in the first mode and reuses the
                ' shared chiffre4h.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle5_5.Top + 53 = ctrl3.Top And triangle5_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then 'triangle haut
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle5_5.Top = triangle5_2.Top
                                            triangle5_5.Left = triangle5_2.Left
                                            triangle5_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'recherche triangle de direction bas
            For h = 1 To 61
                ' The overlap check is repeated here because this mode moved the piece to a new
                ' position.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle5_5.Top = ctrl4.Top And triangle5_5.Left = ctrl4.Left And ctrl4.Name <> "triangle5_5" Then
                                    triangle5_5.Enabled = True
                                    triangle5_5.Top = triangle5_2.Top
                                    triangle5_5.Left = triangle5_2.Left
                                    triangle5_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            'affichage calculs triangle de direction droit
            If trg2 = 1 Then
                ' Form for the second mode. Row 1 pairs the anchor's g number with chiffre1d, row
                ' 2 pairs the left neighbour's d number with chiffre1g, and row 3 pairs the lower
                ' neighbour with chiffre1b. The operation rules match the first form.
                Dim calcul2 As New calculseul
                calcul2.Show()
                If operation = 1 Then 'addition
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then 'soustraction
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then 'multiplication

                    ' Same equal-chance choice of operand order as in the first form.
                    Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre1.Text = chiffre2g
                            calcul2.chiffre2.Text = chiffre1d
                        Else
                            calcul2.chiffre1.Text = chiffre1d
                            calcul2.chiffre2.Text = chiffre2g
                        End If

                    calcul2.signe1.Text = "x"
                ElseIf operation = 4 Then 'division
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If
                ' trd2 decides whether row 2 gets real operands or the "/" placeholders further
                ' down.
                If trd2 = 1 Then
                    If operation = 1 Then 'addition
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"
                    ElseIf operation = 2 Then 'soustraction
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then 'multiplication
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
                    ElseIf operation = 4 Then 'division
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
                ' Row 3 uses the shared chiffre4h, which only the mode 2 lower search can have set
                ' on this release.
                If trh2 = 1 Then
                    If operation = 1 Then 'addition
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then 'soustraction
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then 'multiplication
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "x"
                    ElseIf operation = 4 Then 'division
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = ":"
                    End If
                End If
                ' The placeholders follow trd2 and trh2 for this mode.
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
                ' The m label prefixes follow the same rule as in the first form, using this
                ' mode's flags.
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


        'recherche triangle de direction haut 
        If trg1 = 0 And trg2 = 0 Then
            ' Third mode, reached only when neither side snap happened: the slot is 53 pixels
            ' above the anchor. With anchor Top 300 and release Top 250, 250 - 300 + 53 = 3 is
            ' inside the window, so the piece moves to Top 247 at the anchor's Left.
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                If triangle5_5.Top - ctrl.Top + 53 <= 10 And triangle5_5.Top - ctrl.Top + 53 >= -10 And triangle5_5.Left - ctrl.Left <= 10 And triangle5_5.Left - ctrl.Left >= -10 Then
                                    ' The anchor's h side must show couleur 2 or 4.
                                    If couleur = 2 Or couleur = 4 Then 'triangle haut
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        ' Top is placed exactly 53 above the anchor and Left is
                                        ' aligned to it with no offset.
                                        triangle5_5.Top = ctrl.Top - 53
                                        triangle5_5.Left = ctrl.Left
                                        triangle5_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle5_5.Top = triangle5_2.Top
                                        triangle5_5.Left = triangle5_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The raised piece is then checked on both edges with exact positions: 30 pixels to
            ' its left for a d side, and 30 pixels to its right for a g side. Both searches set
            ' trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle5_5.Left - 30 = ctrl2.Left And triangle5_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then 'triangle droit
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle5_5.Top = triangle5_2.Top
                                            triangle5_5.Left = triangle5_2.Left
                                            triangle5_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            'recherche triangle de direction gauche
            If trg3 = 1 Then
                ' Right-edge neighbour of the raised piece. A g side with couleur 1 or 4 counts;
                ' any other value undoes the drop.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle5_5.Left + 30 = ctrl3.Left And triangle5_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then 'triangle gauche
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle5_5.Top = triangle5_2.Top
                                            triangle5_5.Left = triangle5_2.Left
                                            triangle5_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'recherche triangle de direction bas
            For h = 1 To 61
                ' The overlap check is repeated for the raised position.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle5_5.Top = ctrl4.Top And triangle5_5.Left = ctrl4.Left And ctrl4.Name <> "triangle5_5" Then
                                    triangle5_5.Enabled = True
                                    triangle5_5.Top = triangle5_2.Top
                                    triangle5_5.Left = triangle5_2.Left
                                    triangle5_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            'affichage calculs triangle de direction haut
            If trg3 = 1 Then
                ' Form for the third mode. Row 1 pairs the anchor's h number with chiffre1b, and
                ' row 2 pairs chiffre3d with chiffre1g. Rows with no match are handled by the
                ' placeholder code below.
                Dim calcul3 As New calculseul
                calcul3.Show()
                If operation = 1 Then 'addition
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then 'soustraction
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then 'multiplication
                    ' Same random operand order for multiplication as in the other forms.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "x"
                ElseIf operation = 4 Then 'division
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then 'addition
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"
                    ElseIf operation = 2 Then 'soustraction
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then 'multiplication
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "x"
                    ElseIf operation = 4 Then 'division
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If
                ' Row 3 is filled only when trh3 is 1 and shows chiffre4h with chiffre1b.
                If trh3 = 1 Then
                    If operation = 1 Then 'addition
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then 'soustraction
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then 'multiplication
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "x"
                    ElseIf operation = 4 Then 'division
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = ":"
                    End If
                End If
                ' The placeholders and disabled result fields follow trd3 and trh3.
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
                ' The m label prefixes follow chiffremultiple with this mode's flags.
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

        ' If no mode snapped, the piece returns to triangle5_2's position. Its Enabled state is
        ' left unchanged, since no snap touched it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle5_5.Top = triangle5_2.Top
            triangle5_5.Left = triangle5_2.Left
        End If
        ' Each accepted placement adds one to compteurtriangle and shows it in compteur. Drops
        ' that exited early above never reach this line, so rejected or overlapping drops are not
        ' counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
