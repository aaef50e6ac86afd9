' Handles the release of the dragged triangle48_2 tile on Panel1 and decides whether it joins the
' disabled (placed) tiles already there. Three attachment passes run in a fixed order, each only
' if the earlier ones attached nothing: next to a placed tile on one side, then on the other side,
' then below one. A pass snaps the tile when it is within 10 pixels of a slot, then looks for more
' placed neighbours at exact offsets, reading each side's couleur and value through
' couleur_triangle and chiffrage. Any colour mismatch, or an overlap with a placed even-suffixed
' tile, sends the tile back to triangle48_1's position and ends the handler. A successful drop
' opens a calculseul form with one to three operations that pair neighbour values with this tile's
' fixed values 4, 7 and 2, and it increments compteurtriangle. The tr* flags, couleur, chiffre and
' chiffre* values are not declared in the handler, so they keep their values between releases and
' are reset or overwritten here as needed.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs when a mouse button is released over triangle48_2. Only the right button returns early,
    ''' so a middle-button release still runs every placement check below, just without clearing
    ''' _mouseDown.
    ''' </summary>
    Private Sub triangle48_2_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle48_2.MouseUpEvent


        ' A right click swaps this tile for triangle48_3 and brings it to the front. The placement
        ' checks below do not run for triangle48_2.
        If e.button = vbRightButton Then


            triangle48_2.Visible = False


            triangle48_3.Visible = True


            triangle48_3.BringToFront()
            ' Returning here also skips the flag reset below, so the tr* flags keep the values
            ' from the last release that reached it.
            Exit Sub

        End If


        If e.button = vbLeftButton Then

            ' Only the left button clears the drag flag. The checks that follow read the tile's
            ' current Top and Left, wherever the drag left it.
            _mouseDown = False
        End If
        ' All nine attachment flags start at zero on each release. trg1, trg2 and trg3 record
        ' which pass snapped the tile, and trd* and trh* record the extra neighbours found in that
        ' pass. The later branches read these flags to choose which form rows to fill and which to
        ' mark "/".
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the tile's own three values, and every neighbour value found is paired with
        ' one of them. For example, when a placed tile's "d" side meets this tile, its value goes
        ' into chiffre2d and is paired with chiffre1g, which is 4.
        chiffre1g = 4
        chiffre1d = 7
        chiffre1h = 2
        ' First pass. It builds the names triangle1_1 to triangle61_5 with the odd suffixes 1, 3
        ' and 5, which is 183 names, and compares each one against every control in Panel1. The
        ' work therefore grows as 183 times the control count.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed. The tile must also sit higher
                        ' than socle1's top minus the height of triangle1_1. For example, with
                        ' socle1.Top 500 and a height of 50, a tile at Top 460 is ignored here,
                        ' while one at Top 300 is tested.
                        If ctrl.Enabled = False And triangle48_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the eight letters of "triangle" and keeps
                            ' the suffix, so triangle12_3 gives "coul12_3d". couleur_triangle is
                            ' called with that name in couleur1, and the test below then reads
                            ' couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap window: the tile's top must be within 10 pixels of the
                            ' control's top, and its left within 10 pixels of ctrl.Left + 30. For
                            ' example, a control at Left 100, Top 200 and the tile at Left 137,
                            ' Top 205 give differences of 7 and 5. The tile then snaps to Left
                            ' 130, Top 200.
                            If triangle48_2.Top - ctrl.Top <= 10 And triangle48_2.Top - ctrl.Top >= -10 And (triangle48_2.Left - (ctrl.Left + 30)) <= 10 And (triangle48_2.Left - (ctrl.Left + 30)) >= -10 Then
                                ' Only couleur 1 or 4 accepts a tile on this side. Any other value
                                ' rejects the drop at once, even if a later control in the scan
                                ' would have matched.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage is called with chiffre naming the same side. Its
                                    ' result is read from chiffred into chiffre2d, which becomes
                                    ' the first operand of row 1.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle48_2.Top = ctrl.Top
                                    triangle48_2.Left = ctrl.Left + 30
                                    ' Disabling the tile marks it as placed, which is the state
                                    ' the overlap check and the other tiles' scans test for. The
                                    ' scan does not stop after a snap, so another control inside
                                    ' the window can still be examined against the new position.
                                    triangle48_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' The tile returns to triangle48_1's position and the handler
                                    ' ends, so no form opens and the counter stays unchanged.
                                    triangle48_2.Top = triangle48_1.Top
                                    triangle48_2.Left = triangle48_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next

        Next
        ' Runs only after the first pass snapped the tile. It looks for a placed control exactly
        ' 30 pixels to the right at the same top. Exact equality works here because the tile now
        ' sits on the snapped grid.
        If trg1 = 1
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' This reads the candidate neighbour's "g" side. A couleur of 3 or
                                ' 4 lets its value, through chiffreg into chiffre3g, form row 2
                                ' with chiffre1d.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle48_2.Left + 30 = ctrl2.Left And triangle48_2.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A neighbour of the wrong colour undoes the snap. The
                                        ' tile goes back to triangle48_1's position and is enabled
                                        ' again, so it can be dragged and no longer counts as
                                        ' placed.
                                        triangle48_2.Top = triangle48_1.Top
                                        triangle48_2.Left = triangle48_1.Left
                                        triangle48_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
        End If
        ' Looks for a placed control exactly 53 pixels above, at the same left. For this neighbour
        ' any couleur from 1 to 4 is accepted, and its "b" value fills chiffre4b for row 3, paired
        ' with chiffre1h.
        If trg1 = 1
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle48_2.Top - 53 = ctrl3.Top And triangle48_2.Left = ctrl3.Left Then
                                    ' A couleur outside 1 to 4, such as 0, still falls to the
                                    ' rejection below.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle48_2.Top = triangle48_1.Top
                                        triangle48_2.Left = triangle48_1.Left
                                        triangle48_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
        End If
        ' Overlap check over the even-suffixed names triangle1_2 to triangle61_6. A disabled tile
        ' at exactly the same top and left means the slot is taken, so the drop is undone. The
        ' name test excludes triangle48_2 itself, which is even-suffixed and was just disabled at
        ' this spot, so it would otherwise always match.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle48_2.Top = ctrl4.Top And triangle48_2.Left = ctrl4.Left And ctrl4.Name <> "triangle48_2" Then
                                triangle48_2.Enabled = True
                                triangle48_2.Top = triangle48_1.Top
                                triangle48_2.Left = triangle48_1.Left
                                triangle48_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next

        Next
        ' The form is built only when the first pass attached the tile. It is shown first and then
        ' filled: row 1 always, and rows 2 and 3 only for the neighbours found.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' operation sets the sign for every row. Value 1 adds in a fixed order, 2 and 4 put
            ' the larger value first, and 3 orders the pair at random. Any other value leaves the
            ' row's operands and sign as the form has them.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger value is written first, so chiffre2d 3 and chiffre1g 4 produce the
                ' row 4 - 3.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator from the system timer before each draw.
                Randomize()
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. For example, Rnd 0.7 gives Int(2.4) = 2, which puts chiffre1g first.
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
                ' Division also puts the larger value first, so 8 and 4 produce the row 8 : 4 in
                ' either order of discovery.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row 2 pairs the right-hand neighbour's chiffre3g with chiffre1d, under the same
            ' operation rules as row 1.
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
            ' Row 3 pairs the upper neighbour's chiffre4b with chiffre1h.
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
            ' A row with no neighbour shows "/" in its operands and result, and its result box is
            ' disabled. This also keeps old chiffre3g or chiffre4b values from earlier releases
            ' out of view, since those values are never reset.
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
            ' When only row 1 is present, the total box is disabled too, leaving a single
            ' operation to answer.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand of each filled row gets a label made of
            ' nombrechiffre and " x". For example, nombrechiffre 3 gives "3 x". Rows marked "/"
            ' keep their existing labels.
            If chiffremultiple = 1 Then
                calcul.m1.Text = nombrechiffre & " " & "x"
                calcul.m2.Text = nombrechiffre & " " & "x"
                If trd1 = 1 Then
                    calcul.m3.Text = nombrechiffre & " " & "x"
                    calcul.m4.Text = nombrechiffre & " " & "x"
                End If
                If trh1 = 1 Then
                    calcul.m5.Text = nombrechiffre & " " & "x"
                    calcul.m6.Text = nombrechiffre & " " & "x"
                End If
            End If
        End If
        ' Second pass, tried only when the first attached nothing. The tile is tested against
        ' ctrl.Left - 30, reads the placed control's "g" side, and accepts couleur 3 or 4. For
        ' example, a control at Left 130, Top 200 and the tile at Left 95, Top 196 differ by -5
        ' and -4, so the tile snaps to Left 100, Top 200.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle48_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                If triangle48_2.Top - ctrl.Top <= 10 And triangle48_2.Top - ctrl.Top >= -10 And triangle48_2.Left - (ctrl.Left - 30) <= 10 And triangle48_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g becomes the first operand of row 1 and is
                                        ' paired with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle48_2.Top = ctrl.Top
                                        triangle48_2.Left = ctrl.Left - 30
                                        triangle48_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 here but is not in the reset list
                                        ' above, so it stays 1 after later releases.
                                        gauche = 1
                                    Else
                                        triangle48_2.Top = triangle48_1.Top
                                        triangle48_2.Left = triangle48_1.Left
                                        ' A mismatch here also ends the handler with the tile back
                                        ' at triangle48_1's position.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Looks for a neighbour exactly 30 pixels to the left. Its "d" side must be couleur 1
            ' or 4, and its value fills chiffre3d for row 2, paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle48_2.Left - 30 = ctrl2.Left And triangle48_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' As in the first pass, a wrong neighbour colour
                                            ' undoes the snap and re-enables the tile.
                                            triangle48_2.Top = triangle48_1.Top
                                            triangle48_2.Left = triangle48_1.Left
                                            triangle48_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            ' The same 53-pixel upper-neighbour check as the first pass, this time setting trh2
            ' and reusing chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle48_2.Top - 53 = ctrl3.Top And triangle48_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle48_2.Top = triangle48_1.Top
                                            triangle48_2.Left = triangle48_1.Left
                                            triangle48_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            ' The overlap check repeats because this pass may have moved the tile to a new slot.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle48_2.Top = ctrl4.Top And triangle48_2.Left = ctrl4.Left And ctrl4.Name <> "triangle48_2" Then
                                    triangle48_2.Enabled = True
                                    triangle48_2.Top = triangle48_1.Top
                                    triangle48_2.Left = triangle48_1.Left
                                    triangle48_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' Form for the second pass: row 1 pairs chiffre2g with chiffre1d, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4b with chiffre1h. The sign and
            ' ordering rules are the same as in the first pass.
            If trg2 = 1 Then
                Dim calcul As New calculseul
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
                ' The same "/" filling as in the first pass, driven by trd2 and trh2.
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
                    calcul.m1.Text = nombrechiffre & " " & "x"
                    calcul.m2.Text = nombrechiffre & " " & "x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " " & "x"
                        calcul.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " " & "x"
                        calcul.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If
        End If
        ' Third pass, run only when both side passes attached nothing. The tile must sit about 53
        ' pixels below a placed control at about the same left, reading that control's "b" side,
        ' and any couleur from 1 to 4 is accepted. For example, a control at Left 100, Top 200 and
        ' the tile at Left 106, Top 250 give 250 - 200 - 53 = -3 and 6. The tile then snaps to
        ' Left 100, Top 253.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle48_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                If triangle48_2.Top - ctrl.Top - 53 <= 10 And triangle48_2.Top - ctrl.Top - 53 >= -10 And (triangle48_2.Left - ctrl.Left <= 10 And triangle48_2.Left - ctrl.Left >= -10) Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b becomes the first operand of row 1 and is
                                        ' paired with chiffre1h.
                                        chiffre2b = chiffreb
                                        triangle48_2.Top = ctrl.Top + 53
                                        triangle48_2.Left = ctrl.Left
                                        triangle48_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle48_2.Top = triangle48_1.Top
                                        triangle48_2.Left = triangle48_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left neighbour of the snapped tile, 30 pixels over at the same top. Its "d" value
            ' goes to chiffre3d for row 2.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle48_2.Left - 30 = ctrl2.Left And triangle48_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle48_2.Top = triangle48_1.Top
                                            triangle48_2.Left = triangle48_1.Left
                                            triangle48_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            ' Right neighbour, 30 pixels over. Its "g" side must be couleur 3 or 4, and its value
            ' goes to chiffre4g. Row 3 in this pass is therefore paired with chiffre1d rather than
            ' chiffre1h.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle48_2.Left + 30 = ctrl3.Left And triangle48_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle48_2.Top = triangle48_1.Top
                                            triangle48_2.Left = triangle48_1.Left
                                            triangle48_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next

                Next
            End If
            ' The overlap check again, run against the slot below the placed control.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle48_2.Top = ctrl4.Top And triangle48_2.Left = ctrl4.Left And ctrl4.Name <> "triangle48_2" Then
                                    triangle48_2.Enabled = True
                                    triangle48_2.Top = triangle48_1.Top
                                    triangle48_2.Left = triangle48_1.Left
                                    triangle48_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' Form for the third pass: row 1 pairs chiffre2b with chiffre1h, row 2 pairs chiffre3d
            ' with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul As New calculseul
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
                ' Missing neighbours are marked "/" using trd3 and trh3, the same way as in the
                ' other passes.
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
                    calcul.m1.Text = nombrechiffre & " " & "x"
                    calcul.m2.Text = nombrechiffre & " " & "x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " " & "x"
                        calcul.m4.Text = nombrechiffre & " " & "x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " " & "x"
                        calcul.m6.Text = nombrechiffre & " " & "x"
                    End If
                End If
            End If
        End If
        ' If no pass attached the tile, it goes back to triangle48_1's position but stays enabled,
        ' so it is not treated as placed.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle48_2.Top = triangle48_1.Top
            triangle48_2.Left = triangle48_1.Left
        End If
        ' Each release that attached the tile adds one to compteurtriangle and shows the new count
        ' in compteur. Rejected drops have already left through Exit Sub, so they are never
        ' counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
