' Handles the release of a dragged triangle tile, triangle33_2, on Panel1. It either swaps the
' tile for triangle33_3, snaps it beside a placed tile whose touching edge has an accepted colour
' code, or sends it back to where triangle33_1 sits. Placed tiles are recognised by being
' disabled, and a snap disables triangle33_2, so later drops of other tiles treat it as placed.
' After a snap, the tile's two other edges are checked against exact grid neighbours, and an
' overlap scan rejects an occupied cell; only then does one calculseul window open. Its rows pair
' each neighbour's edge number, obtained through couleur_triangle and chiffrage via shared fields,
' with this tile's fixed edge numbers, laid out by the shared operation setting.
Partial Public Class seul
    Inherits Form


    ''' <summary>
    ''' Drop handler for triangle33_2. A right click swaps it for triangle33_3. Otherwise the tile
    ''' is tried in three positions, in fixed order: right of a placed tile, left of one, below one.
    ''' The first position that matches wins. Its free neighbours are checked, and a calculseul
    ''' window opens with one row per matched edge. A colour mismatch or an overlap sends the tile
    ''' back to triangle33_1's position and ends the handler.
    ''' </summary>
    Private Sub triangle33_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle33_2.MouseUpEvent
        ' Only one of these three ever gets a window in a call: calcul2 is reached only when trg1
        ' stayed 0, and calcul3 only when trg1 and trg2 both stayed 0.
        Dim calcul1 As calculseul
        Dim calcul2 As calculseul
        Dim calcul3 As calculseul

        ' Button 2 is the right button. The handler leaves here, so the placement tests below do not
        ' run after a right click.
        If e.button = 2 Then
            ' The swap changes only visibility and stacking order; no position is copied between
            ' the two controls here.
            triangle33_2.Visible = False
            triangle33_3.Visible = True
            triangle33_3.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A button that is neither 1 nor 2 leaves
        ' _mouseDown as it was, but still goes through all the placement tests below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags are not declared in this method, so they keep whatever the previous drop
        ' left. Resetting them stops, for example, a stale trg1 of 1 from skipping the left and
        ' below tests and opening a window for a tile that touched nothing. The digit names the
        ' position branch: 1 right of a tile, 2 left, 3 below. In each branch trg marks the snap
        ' itself, and the other two flags mark extra neighbours found.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own edge numbers: 9 on its g edge, 6 on its d edge and 9 on its h
        ' edge. Every calculation row pairs one of them with the number read from the neighbour
        ' edge that touches it.
        chiffre1g = 9
        chiffre1d = 6
        chiffre1h = 9

        ' Scans every candidate name from triangle1_1 to triangle61_5 with odd suffixes 1, 3 and
        ' 5, which makes 183 names. For each name it walks all of Panel1's controls, so names with
        ' no control simply never match.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" + a.ToString() + "_" + b.ToString()
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A placed tile is one that is disabled. The second test accepts only
                        ' drops whose Top is above socle1's Top by more than one tile height. With
                        ' socle1.Top at 500 and a height of 60, a Top of 439 passes and 440 does
                        ' not, so a tile released near the socle is never snapped by this scan.
                        If ctrl.Enabled = False And triangle33_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle" and keeps
                            ' the rest. For triangle12_3, couleur1 becomes "coul12_3d", the key
                            ' for that tile's d edge. The length 12 is more than the at most four
                            ' characters that remain.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' The drop counts when it lies within 10 pixels, on each axis, of the
                            ' cell 30 pixels right of the placed tile. Example: a placed tile at
                            ' Left 100, Top 50 gives a target of Left 130, Top 50. A drop at Left
                            ' 137, Top 45 has offsets 7 and -5, so it snaps.
                            If triangle33_2.Top - ctrl.Top <= 10 And triangle33_2.Top - ctrl.Top >= -10 And triangle33_2.Left - (ctrl.Left + 30) <= 10 And triangle33_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' couleur is read after couleur_triangle has run on couleur1. On a
                                ' d edge, 2 and 4 are accepted. Any other value ends the whole
                                ' handler at once, so no further placed tile is tried.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage gets the same key. For a d edge its answer is read
                                    ' from chiffred into chiffre2d, the neighbour operand of the
                                    ' first row.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap must land on the exact cell, because the neighbour
                                    ' and overlap checks below compare coordinates with = and
                                    ' would miss by a single pixel. Disabling the tile marks it as
                                    ' placed for later drops. The loop does not stop here: a later
                                    ' placed tile in scan order that is also in range can snap the
                                    ' tile again and overwrite chiffre2d.
                                    triangle33_2.Top = ctrl.Top
                                    triangle33_2.Left = ctrl.Left + 30
                                    triangle33_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Sends the tile back to triangle33_1's current position and
                                    ' skips every later test, including the overlap scan and the
                                    ' counter.
                                    triangle33_2.Top = triangle33_1.Top
                                    triangle33_2.Left = triangle33_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Runs only after a snap, so the exact comparisons hold. It looks for a placed tile 30
        ' pixels to the right at the same Top, whose g edge faces this tile's d edge.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + c.ToString() + "_" + d.ToString()
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                ' Exact equality applies: with this tile at Left 130, Top 50, only
                                ' a placed tile at Left 160, Top 50 counts.
                                If triangle33_2.Left + 30 = ctrl2.Left And triangle33_2.Top = ctrl2.Top Then
                                    ' For a g edge, 3 and 4 are accepted. On rejection the tile
                                    ' has already been disabled by the snap, so it is re-enabled
                                    ' before it goes back, which leaves it draggable again.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        ' Fills the second row's neighbour operand, which is
                                        ' paired with this tile's chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle33_2.Top = triangle33_1.Top
                                        triangle33_2.Left = triangle33_1.Left
                                        triangle33_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Looks for a placed tile directly above: its Top is 53 less and its Left is equal. That
        ' tile's b edge faces this tile's h edge, and 1 and 4 are accepted.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + f.ToString() + "_" + g.ToString()
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                If triangle33_2.Top - 53 = ctrl3.Top And triangle33_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        ' Fills the third row's neighbour operand, which is paired
                                        ' with chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle33_2.Top = triangle33_1.Top
                                        triangle33_2.Left = triangle33_1.Left
                                        triangle33_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The overlap scan covers even suffixes 2, 4 and 6, which include this tile's own name.
        ' The name test stops the disabled, snapped tile from matching itself. Any other disabled
        ' tile at exactly the same Top and Left means the cell is taken, and the tile goes back
        ' re-enabled. The scan also runs when no snap happened, comparing the raw drop position.
        ' An exact hit then ends the handler before the left and below tests.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + h.ToString() + "_" + i.ToString()
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle33_2.Top = ctrl4.Top And triangle33_2.Left = ctrl4.Left And ctrl4.Name <> "triangle33_2" Then
                                triangle33_2.Enabled = True
                                triangle33_2.Top = triangle33_1.Top
                                triangle33_2.Left = triangle33_1.Left
                                triangle33_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The window opens only after the overlap scan has passed, so a rejected drop never leaves
        ' a window behind. Timer2 is started and valide is set to "1" each time a window opens.
        If trg1 = 1 Then
            calcul1 = New calculseul
            calcul1.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation chooses the sign and the order of the operands. A value outside 1 to 4
            ' fills neither operand and leaves signe1 as the window defines it. For +, the
            ' neighbour's number always comes first: with chiffre2d at 4, the row reads 4 + 9.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger value first so the difference is not negative:
                ' chiffre2d 4 against chiffre1g 9 gives 9 - 4. On a tie the Else branch runs,
                ' which shows the same two numbers either way.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so 2 *
                ' Rnd() + 1 lies in [1, 3), and Int yields 1 or 2 with equal odds. That picks
                ' which factor is shown first, and each row draws its own value.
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
                ' Division orders the operands like subtraction, larger first, so 4 and 9 are
                ' shown as 9 : 4.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If

            ' The second row is filled only when a right neighbour matched. It follows the same
            ' layout rules, with chiffre3g against chiffre1d.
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
                        calcul1.chiffre3.Text = chiffre3g
                        calcul1.chiffre4.Text = chiffre1d
                    Else
                        calcul1.chiffre3.Text = chiffre1d
                        calcul1.chiffre4.Text = chiffre3g
                    End If
                    calcul1.signe2.Text = ":"
                End If
            End If
            ' The third row belongs to the neighbour above, with chiffre4b against chiffre1h.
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

            ' A row with no neighbour shows "/" in both operands and in its result box. The result
            ' box is disabled so it cannot be filled in.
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

            ' With both extra rows empty, only the first row remains and the total box is disabled
            ' too. If one extra row is present, the total stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row's operand labels get the nombrechiffre
            ' prefix; with nombrechiffre at 3 they read "3 x". Labels of "/" rows are left
            ' unchanged.
            If chiffremultiple = 1 Then
                calcul1.m1.Text = nombrechiffre.ToString() + " x"
                calcul1.m2.Text = nombrechiffre.ToString() + " x"
                If trd1 = 1 Then
                    calcul1.m3.Text = nombrechiffre.ToString() + " x"
                    calcul1.m4.Text = nombrechiffre.ToString() + " x"
                End If
                If trh1 = 1 Then
                    calcul1.m5.Text = nombrechiffre.ToString() + " x"
                    calcul1.m6.Text = nombrechiffre.ToString() + " x"
                End If
            End If

        End If
        ' The second position is tried only if the first did not snap: the cell 30 pixels left of
        ' a placed tile. That tile's g edge (3 or 4 accepted) faces this tile's d edge. The same
        ' socle rule and 10-pixel tolerance apply.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString() + "_" + b.ToString()
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle33_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' With the placed tile at Left 100, the target is Left 70, so a
                                ' drop at Left 62 is 8 off and snaps.
                                If triangle33_2.Top - ctrl.Top <= 10 And triangle33_2.Top - ctrl.Top >= -10 And triangle33_2.Left - (ctrl.Left - 30) <= 10 And triangle33_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle33_2.Top = ctrl.Top
                                        triangle33_2.Left = ctrl.Left - 30
                                        triangle33_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only in this branch; nothing in this
                                        ' handler reads or resets it.
                                        gauche = 1


                                    Else
                                        triangle33_2.Top = triangle33_1.Top
                                        triangle33_2.Left = triangle33_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Looks for a left neighbour: a placed tile exactly 30 pixels further left at the same
            ' Top. Its d edge (2 or 4 accepted) faces this tile's g edge, and its number goes into
            ' chiffre3d for the second row, paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString() + "_" + d.ToString()
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle33_2.Left - 30 = ctrl2.Left And triangle33_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle33_2.Top = triangle33_1.Top
                                            triangle33_2.Left = triangle33_1.Left
                                            triangle33_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Checks for a neighbour above, as in the first branch: Top 53 less, same Left, b
            ' edge, with the number going into chiffre4b for the third row.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString() + "_" + g.ToString()
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle33_2.Top - 53 = ctrl3.Top And triangle33_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle33_2.Top = triangle33_1.Top
                                            triangle33_2.Left = triangle33_1.Left
                                            triangle33_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap scan repeats here because the tile may now sit at a newly snapped cell
            ' that the earlier scan did not see.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString() + "_" + i.ToString()
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle33_2.Top = ctrl4.Top And triangle33_2.Left = ctrl4.Left And ctrl4.Name <> "triangle33_2" Then
                                    triangle33_2.Enabled = True
                                    triangle33_2.Top = triangle33_1.Top
                                    triangle33_2.Left = triangle33_1.Left
                                    triangle33_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Fills the window like the first branch. The rows pair chiffre2g with chiffre1d, then
            ' chiffre3d with chiffre1g, then chiffre4b with chiffre1h.
            If trg2 = 1 Then
                calcul2 = New calculseul
                calcul2.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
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
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = ":"
                End If

                ' The second row here belongs to the left neighbour and exists only when trd2 was
                ' set.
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
                            calcul2.chiffre3.Text = chiffre3d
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

                ' Missing neighbours get the same "/" and disabled result box as in the first
                ' branch.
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
                    calcul2.m1.Text = nombrechiffre.ToString() + " x"
                    calcul2.m2.Text = nombrechiffre.ToString() + " x"
                    If trd2 = 1 Then
                        calcul2.m3.Text = nombrechiffre.ToString() + " x"
                        calcul2.m4.Text = nombrechiffre.ToString() + " x"
                    End If
                    If trh2 = 1 Then
                        calcul2.m5.Text = nombrechiffre.ToString() + " x"
                        calcul2.m6.Text = nombrechiffre.ToString() + " x"
                    End If
                End If

            End If
        End If
        ' The third position is tried only when neither earlier position snapped: directly below a
        ' placed tile, 53 pixels lower at the same Left. That tile's b edge (1 or 4 accepted)
        ' faces this tile's h edge.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString() + "_" + b.ToString()
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle33_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The vertical offset subtracts 53 before the 10-pixel test. A
                                ' placed tile at Top 50 gives a target Top of 103, so a drop at
                                ' Top 110 (offset 7) snaps and one at Top 115 does not.
                                If triangle33_2.Top - ctrl.Top - 53 <= 10 And triangle33_2.Top - ctrl.Top - 53 >= -10 And triangle33_2.Left - ctrl.Left <= 10 And triangle33_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle33_2.Top = ctrl.Top + 53
                                        triangle33_2.Left = ctrl.Left
                                        triangle33_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle33_2.Top = triangle33_1.Top
                                        triangle33_2.Left = triangle33_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Looks for a left neighbour of the snapped cell, exactly 30 pixels left at the same
            ' Top. Its d edge number becomes chiffre3d for the second row, against chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString() + "_" + d.ToString()

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle33_2.Left - 30 = ctrl2.Left And triangle33_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle33_2.Top = triangle33_1.Top
                                            triangle33_2.Left = triangle33_1.Left
                                            triangle33_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Looks for a right neighbour, exactly 30 pixels right at the same Top. Its g edge
            ' number goes into chiffre4g and is flagged by trh3, so in this branch the third row
            ' is the right-hand pairing, with chiffre1d. No tile above is checked, since the snap
            ' itself was made against the tile above.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString() + "_" + g.ToString()
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle33_2.Left + 30 = ctrl3.Left And triangle33_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle33_2.Top = triangle33_1.Top
                                            triangle33_2.Left = triangle33_1.Left
                                            triangle33_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Runs the overlap scan for the cell below, under the same rule as the other branches.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString() + "_" + i.ToString()
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle33_2.Top = ctrl4.Top And triangle33_2.Left = ctrl4.Left And ctrl4.Name <> "triangle33_2" Then
                                    triangle33_2.Enabled = True
                                    triangle33_2.Top = triangle33_1.Top
                                    triangle33_2.Left = triangle33_1.Left
                                    triangle33_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The window rows pair chiffre2b with chiffre1h, then chiffre3d with chiffre1g, then
            ' chiffre4g with chiffre1d.
            If trg3 = 1 Then
                calcul3 = New calculseul
                calcul3.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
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
                        calcul3.chiffre1.Text = chiffre2b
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
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = ":"
                    End If
                End If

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
                    calcul3.m1.Text = nombrechiffre.ToString() + " x"
                    calcul3.m2.Text = nombrechiffre.ToString() + " x"
                    If trd3 = 1 Then
                        calcul3.m3.Text = nombrechiffre.ToString() + " x"
                        calcul3.m4.Text = nombrechiffre.ToString() + " x"
                    End If
                    If trh3 = 1 Then
                        calcul3.m5.Text = nombrechiffre.ToString() + " x"
                        calcul3.m6.Text = nombrechiffre.ToString() + " x"
                    End If
                End If

            End If

        End If
        ' No position snapped, so the tile goes back to triangle33_1's position. Enabled needs no
        ' change here, because no snap disabled the tile in this call.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle33_2.Top = triangle33_1.Top
            triangle33_2.Left = triangle33_1.Left

        End If

        ' Rejections after a snap have already left through Exit Sub, so reaching here with a flag
        ' set means the tile stayed placed. At most one flag can be 1, which raises the counter by
        ' exactly one per successful drop; compteur then shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If

    End Sub

End Class
