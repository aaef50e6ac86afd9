' Handles the release of the draggable tile triangle46_3: a right click swaps it for triangle46_4,
' otherwise the handler tries to lock the tile against tiles already placed on Panel1 and, on
' success, opens a calculseul form of arithmetic exercises. Three placement modes are tried in
' order, each only if the earlier ones did not snap: next to a tile on its left, next to a tile on
' its right, then on top of a tile below it. Once the first neighbour is found, exact-offset scans
' look for further neighbours. Every edge is checked by setting couleur1 and calling
' couleur_triangle(), then read by setting chiffre and calling chiffrage(). The neighbour numbers
' are paired with this tile's own edge numbers (3, 2, 6) into up to three rows, using the shared
' operation, chiffremultiple and nombrechiffre settings. A rejected colour or an overlapping tile
' sends triangle46_3 back to triangle46_2's position and ends the handler early, while a
' successful snap increments compteurtriangle.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    Private Sub triangle46_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle46_3.MouseUpEvent
        ' The right button hides this tile and shows triangle46_4 on top. The rest of the handler
        ' does not run on triangle46_3 after a right release.
        If e.button = 2 Then
            triangle46_3.Visible = False
            triangle46_4.Visible = True
            triangle46_4.BringToFront()
            Exit Sub
        End If
        ' A left release clears _mouseDown. Any other button that is not the right one leaves
        ' _mouseDown unchanged but still runs all the placement logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' Each tr flag records one relation found during this release. trg1, trg2 and trg3 say
        ' which of the three placement modes snapped the tile, and the matching trd and trh flags
        ' say whether a second or third neighbour was found for that mode. Every release starts
        ' with all nine at 0, so the blocks below depend only on what this release finds.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the numbers on this tile's own edges: left (g) 3, right (d) 2, bottom (b) 6.
        ' Each is the fixed operand paired with one neighbour's number in a calculseul row:
        ' chiffre1g with the tile on the left, chiffre1d with the tile on the right, chiffre1b
        ' with the tile below.
        chiffre1g = 3
        chiffre1d = 2
        chiffre1b = 6

        ' First mode: treat the tile as sitting to the right of an already placed tile. Only
        ' even-suffixed names (triangleN_2, _4, _6) for N from 1 to 61 are tried. Each of those
        ' 183 names is compared against every control in Panel1, so the cost grows with the
        ' panel's control count.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' A candidate must be disabled, the state this handler gives triangle46_3
                        ' when it snaps. Its Top must also lie above socle1.Top minus one tile
                        ' height. The later exact-offset neighbour scans do not apply this height
                        ' limit.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight-letter prefix "triangle", so
                            ' "triangle12_4" becomes "coul12_4d". The length 12 only has to reach
                            ' the end of the name. couleur1 must be set before couleur_triangle()
                            ' runs, because couleur is read right after that call.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' This is a snap test with a 10-pixel tolerance around the spot 30
                            ' pixels right of the candidate. Example: with the candidate at Left
                            ' 100, Top 200 and the tile released at Left 137, Top 195, the
                            ' differences 137 - 130 = 7 and 195 - 200 = -5 both fall in -10..10,
                            ' so the tile snaps to Left 130, Top 200.
                            If triangle46_3.Top - ctrl.Top <= 10 And triangle46_3.Top - ctrl.Top >= -10 And triangle46_3.Left - (ctrl.Left + 30) <= 10 And triangle46_3.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only right-edge colours 1 and 4 accept a neighbour on this side.
                                ' Any other colour sends the tile back to triangle46_2's position
                                ' and ends the handler, so no form opens and the counter is not
                                ' incremented.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre names the same edge as couleur1 and must be set
                                    ' before chiffrage() is called. The result is read back from
                                    ' chiffred and kept in chiffre2d for the first calculseul row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()

                                    chiffre2d = chiffred
                                    ' Aligning exactly on the candidate lets the later scans use
                                    ' exact equality (Left + 30, Top + 53) instead of a tolerance.
                                    ' Disabling the tile marks it as placed for the same Enabled
                                    ' test this handler applies to other tiles.
                                    triangle46_3.Top = ctrl.Top
                                    triangle46_3.Left = ctrl.Left + 30
                                    triangle46_3.Enabled = False
                                    ' trg1 selects this mode. The scan is not left after a match,
                                    ' so a later candidate in range can still move the tile again
                                    ' or, with a rejected colour, send it back and exit.
                                    trg1 = 1

                                Else
                                    triangle46_3.Top = triangle46_2.Top
                                    triangle46_3.Left = triangle46_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' With the tile snapped, look for a placed tile exactly 30 pixels to its right, with no
        ' tolerance. Its left-edge colour (g) may be 1 to 4. A match stores chiffre3g and sets
        ' trd1 for the second row. A mismatch undoes the snap by moving the tile back to
        ' triangle46_2 and re-enabling it, then exits.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle46_3.Left + 30 = ctrl2.Left And triangle46_3.Top = ctrl2.Top Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle46_3.Top = triangle46_2.Top
                                        triangle46_3.Left = triangle46_2.Left
                                        triangle46_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Same idea for a tile directly below, exactly 53 pixels lower at the same Left. Its "h"
        ' colour must be 2 or 4, and a match gives chiffre4h and trh1 for the third row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle46_3.Top + 53 = ctrl3.Top And triangle46_3.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle46_3.Top = triangle46_2.Top
                                        triangle46_3.Left = triangle46_2.Left
                                        triangle46_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap guard: if a disabled odd-suffixed tile (triangleN_1, _3, _5) sits at exactly
        ' this Top and Left, the tile goes back to triangle46_2 and the handler ends. The name
        ' test excludes triangle46_3 itself, which has suffix 3 and is disabled once snapped. This
        ' guard runs whether or not the first mode snapped, and an exit here also skips the second
        ' and third modes.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle46_3.Top = ctrl4.Top And triangle46_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle46_3" Then
                                triangle46_3.Enabled = True
                                triangle46_3.Top = triangle46_2.Top
                                triangle46_3.Left = triangle46_2.Left
                                triangle46_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' At most one calculseul form opens per release, because the second and third modes run
        ' only when the earlier modes did not snap. Here row one pairs the left neighbour's right
        ' number chiffre2d with this tile's left number chiffre1g.
        If trg1 = 1 Then
            Dim calcul As calculseul
            calcul = New calculseul

            ' The form is shown first, and the values below are then written into the open form's
            ' controls.
            calcul.Show()
            ' operation selects the sign: 1 gives "+", 2 gives "-", 3 gives "x" and 4 gives ":".
            ' For any other value this handler writes nothing into row one.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For "-" the larger number goes first, and a tie puts chiffre1g first. Example:
                ' chiffre2d = 5 gives "5 - 3", while chiffre2d = 2 fails 2 > 3 and gives "3 - 2".
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' For "x" the order is random. Rnd() lies in [0, 1), so Int(2 * Rnd() + 1) is 1 or
                ' 2, each about half the time, and 1 puts the neighbour's number first. Randomize
                ' with no argument reseeds from the system timer before each draw.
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
                ' ":" uses the same larger-first rule as "-", so the first operand is never the
                ' smaller of the two.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = ":"
            End If

            ' The second row is built only when a right neighbour was found: its left number
            ' chiffre3g against this tile's right number chiffre1d, with the same ordering and
            ' sign rules per operation.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre3g = 7 against chiffre1d = 2 passes 7 > 2, so the row reads
                    ' "7 - 2".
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
            ' The third row is built only when a tile below was found: its chiffre4h against this
            ' tile's bottom number chiffre1b. Example with operation 4 and chiffre4h = 2: 2 > 6 is
            ' false, so the row reads "6 : 2".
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
                    mul = Int((2 * Rnd()) + 1)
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
            ' A row with no neighbour shows "/" in both operands and its answer box, and that box
            ' is disabled so it cannot be filled in.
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
            ' The total box is locked only when neither extra row exists, leaving the first row's
            ' result as the only answer.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False

            End If
            ' When chiffremultiple is 1, each operand of the rows in use gets a multiplier label
            ' built from nombrechiffre; for example, nombrechiffre 4 gives "4 x". m1 and m2 belong
            ' to row one, m3 and m4 to row two, and m5 and m6 to row three.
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

        ' Second mode, tried only when the first did not snap: treat the tile as sitting to the
        ' left of a placed tile. The snap spot is now 30 pixels left of the candidate, and the
        ' candidate's left-edge colour (g) is checked, with colours 1 to 4 accepted.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: with the candidate at Left 100, Top 200 and the tile
                                ' released at Left 62, Top 208, the differences 62 - 70 = -8 and
                                ' 208 - 200 = 8 are within 10, so the tile snaps to Left 70, Top
                                ' 200.
                                If triangle46_3.Top - ctrl.Top <= 10 And triangle46_3.Top - ctrl.Top >= -10 And triangle46_3.Left - (ctrl.Left - 30) <= 10 And triangle46_3.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        ' chiffre2g is the right-hand neighbour's left number for
                                        ' row one. gauche is set to 1 only in this mode, and this
                                        ' handler neither reads nor clears it.
                                        chiffre2g = chiffreg
                                        triangle46_3.Top = ctrl.Top
                                        triangle46_3.Left = ctrl.Left - 30
                                        triangle46_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle46_3.Top = triangle46_2.Top
                                        triangle46_3.Left = triangle46_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' Look for a placed tile exactly 30 pixels to the left. Its right-edge colour (d) must
            ' be 1 or 4, which gives chiffre3d and trd2. A mismatch undoes the snap, re-enables
            ' the tile and exits.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle46_3.Left - 30 = ctrl2.Left And triangle46_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle46_3.Top = triangle46_2.Top
                                            triangle46_3.Left = triangle46_2.Left
                                            triangle46_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' For a tile directly below, exactly 53 pixels lower, the same "h" rule applies
            ' (colour 2 or 4). It fills the same chiffre4h field as the first mode and is flagged
            ' by trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle46_3.Top + 53 = ctrl3.Top And triangle46_3.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle46_3.Top = triangle46_2.Top
                                            triangle46_3.Left = triangle46_2.Left
                                            triangle46_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This repeats the overlap guard against odd-suffixed tiles, now checking the position
            ' this mode snapped to.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle46_3.Top = ctrl4.Top And triangle46_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle46_3" Then
                                    triangle46_3.Enabled = True
                                    triangle46_3.Top = triangle46_2.Top
                                    triangle46_3.Left = triangle46_2.Left
                                    triangle46_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Row one pairs the right neighbour's chiffre2g with this tile's right number
            ' chiffre1d. Row two pairs the left neighbour's chiffre3d with chiffre1g, and row
            ' three pairs chiffre4h with chiffre1b. Ordering and signs follow the same operation
            ' rules as the first form.
            If trg2 = 1 Then
                Dim calcul2 As calculseul
                calcul2 = New calculseul

                calcul2.Show()
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 1 against chiffre1d = 2 fails 1 > 2, so the row reads
                    ' "2 - 1".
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
                    mul = Int((2 * Rnd()) + 1)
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

                ' Row two is filled only when a tile to the left was found in this mode.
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
                ' Row three uses chiffre4h, the number stored by this mode's scan below the tile.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul2.chiffre5.Text = chiffre4h
                        calcul2.chiffre6.Text = chiffre1b
                        calcul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If

                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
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
                    ElseIf operation = 4 Then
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
                ' Unused rows are blanked with "/" and locked exactly as in the first form.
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
                ' The multiplier labels follow the same rows-in-use rule as the first form, driven
                ' by trd2 and trh2.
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



        ' Third mode, tried only when neither side snap happened: treat the tile as sitting on top
        ' of a placed tile, 53 pixels above it at the same Left.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The test compares the tile's Top with the candidate's Top minus
                                ' 53. Example: with the candidate at Top 300, Left 100 and the
                                ' tile released at Top 250, Left 95, the differences 250 - 300 +
                                ' 53 = 3 and 95 - 100 = -5 are in range, so the tile snaps to Top
                                ' 247, Left 100.
                                If triangle46_3.Top - ctrl.Top + 53 <= 10 And triangle46_3.Top - ctrl.Top + 53 >= -10 And triangle46_3.Left - ctrl.Left <= 10 And triangle46_3.Left - ctrl.Left >= -10 Then
                                    ' The candidate's "h" colour must be 2 or 4. Its number
                                    ' becomes chiffre2h, which is paired in row one with this
                                    ' tile's bottom number chiffre1b.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle46_3.Top = ctrl.Top - 53
                                        triangle46_3.Left = ctrl.Left
                                        triangle46_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle46_3.Top = triangle46_2.Top
                                        triangle46_3.Left = triangle46_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' After snapping on top, a placed tile exactly 30 pixels to the left with right-edge
            ' colour 1 or 4 stores chiffre3d and sets trd3. Any other colour there undoes the
            ' snap, re-enables the tile and exits.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle46_3.Left - 30 = ctrl2.Left And triangle46_3.Top = ctrl2.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle46_3.Top = triangle46_2.Top
                                            triangle46_3.Left = triangle46_2.Left
                                            triangle46_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' A placed tile exactly 30 pixels to the right with left-edge colour 1 to 4 stores
            ' chiffre3g and sets trd3. Any other colour there undoes the snap and exits.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle46_3.Left + 30 = ctrl3.Left And triangle46_3.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle46_3.Top = triangle46_2.Top
                                            triangle46_3.Left = triangle46_2.Left
                                            triangle46_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This repeats the overlap guard for the position reached by the third mode.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle46_3.Top = ctrl4.Top And triangle46_3.Left = ctrl4.Left And Not ctrl4.Name = "triangle46_3" Then
                                    triangle46_3.Enabled = True
                                    triangle46_3.Top = triangle46_2.Top
                                    triangle46_3.Left = triangle46_2.Left
                                    triangle46_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Row one pairs chiffre2h from the tile underneath with chiffre1b. When trd3 is set,
            ' row two is built from chiffre3d and chiffre1g.
            If trg3 = 1 Then
                Dim calcul3 As calculseul
                calcul3 = New calculseul

                calcul3.Show()
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If

                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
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
                ElseIf operation = 4 Then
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
                        mul = Int((2 * Rnd()) + 1)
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
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If

                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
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
                    ElseIf operation = 4 Then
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
                ' Rows without a neighbour flag are blanked with "/" and their answer boxes
                ' disabled, and the total is locked when neither extra row is used.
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
                ' The multiplier labels again cover only the rows whose flags are set.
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


        ' Any successful snap counts one more placed tile and shows the new total in compteur.
        ' Releases that exited early through a rejected colour or the overlap guard never reach
        ' this line.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no mode snapped, the tile returns to triangle46_2's position, which is also where
        ' every rejection branch above sends it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle46_3.Top = triangle46_2.Top
            triangle46_3.Left = triangle46_2.Left
        End If

    End Sub

End Class
