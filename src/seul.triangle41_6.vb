' Handles the mouse release on the piece triangle41_6 in Panel1: a right click swaps it for
' triangle41_1, and a release of any other button tries to join it to a piece already on the
' board. Three joins are tried in order, each only if the earlier ones found nothing: to the right
' of a placed piece, to its left, or below it. Each join first finds a placed piece within 10
' pixels, snaps to it and checks the touching side through couleur_triangle and chiffrage; their
' results are read back from couleur and from chiffred, chiffreg or chiffreb. Two exact-position
' scans then look for more touching neighbours, an overlap scan refuses a cell that is already
' taken, and a new calculseul window gets one sum per touching side, built from the shared values
' operation, chiffremultiple and nombrechiffre. A refused drop puts the piece on triangle41_1's
' spot, and an accepted one raises compteurtriangle.
Option Strict Off
Option Explicit On
Partial Public Class seul
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Runs for every button release on triangle41_6. Board state lives in the controls themselves:
	''' a piece with Enabled False is treated as placed, and positions are compared in pixels, with
	''' side neighbours 30 pixels apart and vertical neighbours 53 pixels apart.
	''' </summary>
	Private Sub triangle41_6_MouseUpEvent(ByVal eventSender As System.Object, ByVal eventArgs As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle41_6.MouseUpEvent
        ' Only created when a join succeeds; each accepted drop opens its own new calculseul
        ' window rather than reusing one.
        Dim calcul As calculseul
        ' Right-click swaps this piece for triangle41_1. The drop checks below do not run
        ' afterwards.
        If eventArgs.button = 2 Then
            ' Neither piece is moved; triangle41_1 is brought to the front so it draws above any
            ' control in the panel that overlaps it.
            triangle41_6.Visible = False
            triangle41_1.Visible = True
            triangle41_1.BringToFront()
            Exit Sub
        End If

        ' A left release ends the drag tracked by _mouseDown. Releases of other buttons, apart
        ' from the right one handled above, still fall through to the placement checks.
        If eventArgs.button = 1 Then

            _mouseDown = False

        End If
        ' These nine flags are not declared in this method, so they keep their values between
        ' releases and must be cleared here first. trg1, trg2 and trg3 record which join mode
        ' succeeded; within each mode, trd and trh record whether a second and a third neighbour
        ' were found.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The numbers on this piece's own sides. chiffre1g is paired with a neighbour 30 pixels to
        ' the left, chiffre1d with one 30 pixels to the right, and chiffre1h with one 53 pixels
        ' higher. Each sum shown later joins one of these with the number on the touching side of
        ' a neighbour.
        chiffre1g = 1
        chiffre1d = 1
        chiffre1h = 5
        ' First mode: place this piece to the right of a placed piece. Only odd suffixes are
        ' searched (triangle1_1 up to triangle61_5), and each name is looked up by walking all of
        ' Panel1.Controls, which makes 183 passes over the panel.
        For a = 1 To 61

            For b = 1 To 5 Step 2


                ' For a = 12 and b = 3 this builds "triangle12_3". Mid from position 9 strips the
                ' eight-letter "triangle" prefix and leaves "12_3", which keys the side lookups
                ' below.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' With Option Strict Off, Enabled = 0 tests for False. Only placed pieces
                        ' count, and only while this piece's Top is above socle1.Top by at least
                        ' triangle1_1's height. A drop lower than that never joins in any of the
                        ' three modes and ends on triangle41_1's spot.
                        If ctrl.Enabled = 0 And (triangle41_6.Top < socle1.Top - triangle1_1.Height) Then
                            ' Names the candidate's d side, for example "coul12_3d", which is the
                            ' side facing a piece placed 30 pixels to its right.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs before the distance test below, so a colour is
                            ' looked up for every placed candidate, not just the nearby one.
                            couleur_triangle()
                            ' Snap window of 10 pixels each way around the cell 30 pixels right of
                            ' the candidate. Example: a candidate at Left 200 and Top 100 accepts
                            ' this piece at Left 220 to 240 and Top 90 to 110.
                            If (triangle41_6.Top - ctrl.Top) <= 10 And (triangle41_6.Top - ctrl.Top) >= -10 And (triangle41_6.Left - (ctrl.Left + 30)) <= 10 And (triangle41_6.Left - (ctrl.Left + 30)) >= -10 Then
                                ' A d side accepts any colour from 1 to 4; any other value refuses
                                ' the drop outright.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage reads the same side name from chiffre. Its d
                                    ' result is kept in chiffre2d as the partner of this piece's
                                    ' chiffre1g in the first sum.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snaps exactly onto the grid and marks the piece as placed.
                                    ' The exact equality tests that follow depend on this snap,
                                    ' because they allow no tolerance.
                                    triangle41_6.Top = ctrl.Top
                                    triangle41_6.Left = ctrl.Left + 30
                                    triangle41_6.Enabled = 0
                                    ' The scan does not stop at a match, so if a later candidate
                                    ' is also inside the window, the last one found sets the
                                    ' position and chiffre2d.
                                    trg1 = 1

                                Else
                                    ' Refused join: the piece moves onto triangle41_1's spot and
                                    ' the handler ends without opening a calculation window or
                                    ' counting the drop.
                                    triangle41_6.Top = triangle41_1.Top
                                    triangle41_6.Left = triangle41_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next


            Next


        Next
        ' Second neighbour, looked for only after the piece has joined: a placed odd-suffix piece
        ' at exactly Left + 30 and the same Top.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = 0 Then
                                ' Uses the candidate's g side, the side that touches this piece's
                                ' right side, chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle41_6.Left + 30 = ctrl2.Left And triangle41_6.Top = ctrl2.Top Then
                                    ' g sides accept only colours 1 or 4.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()
                                        ' Kept as the partner of chiffre1d for the second sum,
                                        ' shown in chiffre3 and chiffre4.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch here undoes the whole placement: the piece
                                        ' returns to triangle41_1's spot and is set enabled again,
                                        ' dropping the join made by the first scan.
                                        triangle41_6.Top = triangle41_1.Top
                                        triangle41_6.Left = triangle41_1.Left
                                        triangle41_6.Enabled = 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next


                Next


            Next


        End If
        ' Third neighbour: a placed piece exactly 53 pixels higher at the same Left. Its b side
        ' must have colour 2 or 4.
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = 0 Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: with this piece at Top 153 and Left 230, only a placed
                                ' piece at Top 100 and Left 230 qualifies.
                                If triangle41_6.Top - 53 = ctrl3.Top And triangle41_6.Left = ctrl3.Left Then

                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' Partner of chiffre1h for the third sum, shown in
                                        ' chiffre5 and chiffre6.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' As with the right neighbour, a wrong colour cancels the
                                        ' placement and re-enables the piece.
                                        triangle41_6.Top = triangle41_1.Top
                                        triangle41_6.Left = triangle41_1.Left
                                        triangle41_6.Enabled = 1
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next


                Next


            Next


        End If
        ' Overlap guard over the placed even-suffix pieces (_2, _4, _6). If one sits at exactly
        ' this piece's Top and Left, the cell is taken and the drop is undone. The guard runs
        ' whether or not the first mode joined, and it skips this piece by name.
        For h = 1 To 61

            For i = 2 To 6 Step 2


                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = 0 Then

                            If triangle41_6.Top = ctrl4.Top And triangle41_6.Left = ctrl4.Left And ctrl4.Name <> "triangle41_6" Then
                                triangle41_6.Enabled = 1

                                ' Same undo as a refused colour: back to triangle41_1's spot and
                                ' enabled, before any calculation window exists.
                                triangle41_6.Top = triangle41_1.Top
                                triangle41_6.Left = triangle41_1.Left
                                triangle41_6.Enabled = 1
                                Exit Sub
                            End If


                        End If
                    End If
                Next

            Next

        Next
        ' Accepted first-mode join: opens a new calculseul window, sets valide.Text to "1" and
        ' starts Timer2, then fills up to three sums.
        If trg1 = 1 Then
            calcul = New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' operation chooses the sign. 1 keeps the order and uses +; 2 and 4 put first
            ' whichever operand compares greater with >, so 7 and 1 show as 7 - 1; 3 picks the
            ' order at random for x.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Equal values take the Else branch and show chiffre1g first, which looks the same
                ' either way.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the clock. Rnd lies in [0, 1), so 2 * Rnd + 1 lies in [1,
                ' 3) and Int gives 1 or 2 with about even odds. A result of 1 keeps the
                ' neighbour's number first, and 2 swaps the operands.
                Randomize()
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
            ' The second sum is filled only when the right neighbour was found. Its operands are
            ' that neighbour's chiffre3g and this piece's chiffre1d, with the same sign rules as
            ' the first sum.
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
            ' The third sum is filled only when the upper neighbour was found, using chiffre4b and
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

            ' A missing right neighbour shows "/" in its two operand boxes and its result box, and
            ' the result box is disabled so nothing can be typed there.
            If trd1 = 0 Then

                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = 0
            End If

            ' The same blanking applies to the third sum when there is no upper neighbour.
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = 0
            End If

            ' With only the first sum present, the total box is blanked and disabled as well.
            If trd1 = 0 And trh1 = 0 Then

                calcul.total.Text = "/"
                calcul.total.Enabled = 0
            End If
            ' When chiffremultiple is 1, each shown operand gets a label from nombrechiffre; for
            ' example 3 gives "3 x". Labels for absent sums are left as calculseul sets them.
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
        ' Second mode, tried only when the first found nothing: place this piece to the left of a
        ' placed piece, matching the candidate's g side against this piece's chiffre1d.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And (triangle41_6.Top < socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Same 10-pixel window, now around the cell 30 pixels left of the
                                ' candidate. A candidate at Left 200 accepts Left 160 to 180.
                                If triangle41_6.Top - ctrl.Top <= 10 And triangle41_6.Top - ctrl.Top >= -10 And triangle41_6.Left - (ctrl.Left - 30) <= 10 And triangle41_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' Partner of chiffre1d for the first sum in this mode.
                                        chiffre2g = chiffreg
                                        triangle41_6.Top = ctrl.Top
                                        triangle41_6.Left = ctrl.Left - 30
                                        triangle41_6.Enabled = 0
                                        trg2 = 1
                                        ' gauche is set only in this mode; this handler never
                                        ' clears it.
                                        gauche = 1
                                    Else
                                        ' A wrong colour sends the piece back to triangle41_1's
                                        ' spot and ends the handler, as in the first mode.
                                        triangle41_6.Top = triangle41_1.Top
                                        triangle41_6.Left = triangle41_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Once joined, look for a placed piece exactly 30 pixels further left. Its d side
            ' (colours 1 to 4) touches this piece's g side, and its number becomes chiffre3d.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle41_6.Left - 30 = ctrl2.Left And triangle41_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' A wrong colour on the left neighbour cancels the
                                            ' placement and re-enables the piece.
                                            triangle41_6.Top = triangle41_1.Top
                                            triangle41_6.Left = triangle41_1.Left
                                            triangle41_6.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next


                    Next


                Next

            End If
            ' Upper-neighbour check, the same as in the first mode: exactly 53 pixels higher at
            ' the same Left, b side colour 2 or 4, stored in chiffre4b.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle41_6.Top - 53 = ctrl3.Top And triangle41_6.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle41_6.Top = triangle41_1.Top
                                            triangle41_6.Left = triangle41_1.Left
                                            triangle41_6.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' The same overlap guard as after the first mode. It runs even when this mode found
            ' nothing, which can only undo a join made here.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then

                                If triangle41_6.Top = ctrl4.Top And triangle41_6.Left = ctrl4.Left And ctrl4.Name <> "triangle41_6" Then
                                    triangle41_6.Enabled = 1

                                    triangle41_6.Top = triangle41_1.Top
                                    triangle41_6.Left = triangle41_1.Left
                                    triangle41_6.Enabled = 1
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next

            Next
            ' The form is filled as in the first mode but with the sides mirrored: the neighbour's
            ' chiffre2g pairs with chiffre1d, and the left neighbour's chiffre3d pairs with
            ' chiffre1g.
            If trg2 = 1 Then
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
                    ' The same 1-or-2 random choice of operand order as in the first mode.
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

                ' Second sum only when the left neighbour was found.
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

                ' Third sum only when the upper neighbour was found, with the same operands as in
                ' the first mode.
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
                ' Absent neighbours blank and disable their row, and the total is blanked when
                ' both are absent, as in the first mode.
                If trd2 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = 0
                End If

                If trh2 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = 0
                End If

                If trd2 = 0 And trh2 = 0 Then

                    calcul.total.Text = "/"
                    calcul.total.Enabled = 0
                End If
                ' Prefix labels follow the same rule as in the first mode.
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
        ' Third mode, tried only when neither side join worked: hang this piece below a placed
        ' piece, matching the candidate's b side against this piece's chiffre1h.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = 0 And (triangle41_6.Top < socle1.Top - triangle1_1.Height) Then
                                ' Names the candidate's b side, the side facing a piece 53 pixels
                                ' below it.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Window around the cell 53 pixels below the candidate. With a
                                ' candidate at Top 100 and Left 200, Top 143 to 163 and Left 190
                                ' to 210 are accepted, and the piece snaps to Top 153, Left 200.
                                If triangle41_6.Top - ctrl.Top - 53 <= 10 And triangle41_6.Top - ctrl.Top - 53 >= -10 And triangle41_6.Left - ctrl.Left <= 10 And triangle41_6.Left - ctrl.Left >= -10 Then

                                    ' b sides accept colours 2 or 4, as in the upper-neighbour
                                    ' checks of the other modes.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle41_6.Top = ctrl.Top + 53
                                        triangle41_6.Left = ctrl.Left
                                        triangle41_6.Enabled = 0
                                        trg3 = 1
                                    Else
                                        ' A wrong colour sends the piece back to triangle41_1's
                                        ' spot and ends the handler, as in the other modes.
                                        triangle41_6.Top = triangle41_1.Top
                                        triangle41_6.Left = triangle41_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour of the hung piece: exactly 30 pixels left at the same Top. Its d side
            ' (colours 1 to 4) is stored in chiffre3d against chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle41_6.Left - 30 = ctrl2.Left And triangle41_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle41_6.Top = triangle41_1.Top
                                            triangle41_6.Left = triangle41_1.Left
                                            triangle41_6.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next


                    Next

                Next
            End If

            ' Right neighbour: exactly 30 pixels right at the same Top. Its g side (colours 1 or
            ' 4) is stored in chiffre4g against chiffre1d. In this mode the third sum comes from a
            ' side neighbour, not from a piece above.
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = 0 Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle41_6.Left + 30 = ctrl3.Left And triangle41_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle41_6.Top = triangle41_1.Top
                                            triangle41_6.Left = triangle41_1.Left
                                            triangle41_6.Enabled = 1
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next

            End If
            ' The same overlap guard again, run whether or not this mode joined.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = 0 Then

                                If triangle41_6.Top = ctrl4.Top And triangle41_6.Left = ctrl4.Left And ctrl4.Name <> "triangle41_6" Then
                                    triangle41_6.Enabled = 1

                                    triangle41_6.Top = triangle41_1.Top
                                    triangle41_6.Left = triangle41_1.Left
                                    triangle41_6.Enabled = 1
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next

            Next

            ' Fills the form with the vertical pair first (chiffre2b with chiffre1h), then the
            ' left pair in chiffre3 and chiffre4, then the right pair in chiffre5 and chiffre6.
            If trg3 = 1 Then
                calcul = New calculseul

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
                ' Second sum only when the left neighbour was found.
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
                ' Third sum only when the right neighbour was found; here chiffre4g is paired with
                ' chiffre1d.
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
                ' Absent side neighbours blank and disable their rows, and the total is blanked
                ' when both are absent.
                If trd3 = 0 Then
                    calcul.chiffre3.Text = "/"
                    calcul.chiffre4.Text = "/"
                    calcul.resultat2.Text = "/"
                    calcul.resultat2.Enabled = 0
                End If

                If trh3 = 0 Then
                    calcul.chiffre5.Text = "/"
                    calcul.chiffre6.Text = "/"
                    calcul.resultat3.Text = "/"
                    calcul.resultat3.Enabled = 0
                End If

                If trd3 = 0 And trh3 = 0 Then

                    calcul.total.Text = "/"
                    calcul.total.Enabled = 0
                End If
                ' Prefix labels follow the same rule as in the other two modes.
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

        ' Reached with no join, when the piece was too low or no placed piece was within 10
        ' pixels. The piece goes to triangle41_1's spot and stays enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle41_6.Top = triangle41_1.Top
            triangle41_6.Left = triangle41_1.Left
        End If

        ' compteurtriangle counts accepted drops. Every refused drop left the handler early
        ' through Exit Sub, so only joins that passed all checks reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
