' Handles the release of the draggable piece triangle61_2 on Panel1: it tries to snap the piece
' beside or under a piece already placed, checks the colour codes of the edges that meet, and on
' success opens a calculseul form with arithmetic problems built from the edge numbers. Three
' cases are tried in order: the piece lands to the right of a placed piece, to its left, then
' below it. Each later case runs only when no earlier one snapped. The cases share flag and number
' fields, and each couleur_triangle or chiffrage call comes right after couleur1 or chiffre is
' set, with the result taken from couleur, chiffred, chiffreg or chiffreb. A rejected drop puts
' the piece back where triangle61_1 sits, and an accepted one raises compteurtriangle.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' The handler returns early on every rejection, so the form, the counter and the return to
    ''' triangle61_1's spot at the end run only for drops that reach them.
    ''' </summary>
    Private Sub triangle61_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle61_2.MouseUpEvent
        ' Button 2 swaps this piece for triangle61_3 and brings that one to the front. The placement
        ' logic below does not run for triangle61_2.
        If e.button = 2 Then
            triangle61_2.Visible = False
            triangle61_3.Visible = True
            triangle61_3.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown; a button other than 1 or 2 still runs the
        ' placement below with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags are shared fields, cleared on every release so matches from an earlier
        ' drop cannot carry into this one. trg1, trg2 and trg3 record whether each case snapped
        ' the piece; the trd and trh flags record the extra neighbours found in that same case.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The piece's own edge numbers: 5 for g, 6 for d and 1 for h. They are rewritten on each
        ' release and become one operand of every problem shown below.
        chiffre1g = 5
        chiffre1d = 6
        chiffre1h = 1
        ' Case 1 looks at placed pieces with odd suffixes _1, _3 and _5. Each name is built and
        ' then found by scanning the whole of Panel1.Controls, so the work is 61 × 3 × the number
        ' of controls.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as a placed piece. Only drops above the line
                        ' one piece height over socle1 are considered; for example, with
                        ' socle1.Top at 500 and a height of 53, Top must be below 447.
                        If ctrl.Enabled = False And triangle61_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 drops the eight letters of "triangle", and the
                            ' length 12 just takes the rest, so "triangle12_3" gives "coul12_3d".
                            ' The d key is the edge this case checks on the neighbour.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop must be within 10 px of the slot 30 px right of the
                            ' neighbour. With the neighbour at Left 100 and Top 200, a drop at
                            ' Left 137 and Top 195 gives offsets of 7 and -5, so the piece snaps
                            ' to 130, 200.
                            If triangle61_2.Top - ctrl.Top <= 10 And triangle61_2.Top - ctrl.Top >= -10 And triangle61_2.Left - (ctrl.Left + 30) <= 10 And triangle61_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Colour codes 2 and 4 are accepted on this edge. Any other code
                                ' on a neighbour within reach rejects the drop at once.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' The chiffred value read right after chiffrage becomes the
                                    ' neighbour's operand for the first problem.
                                    chiffre2d = chiffred
                                    triangle61_2.Top = ctrl.Top
                                    triangle61_2.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, which is the same
                                    ' test these loops apply to other pieces.
                                    triangle61_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Enabled is left unchanged here, and the exit skips the
                                    ' counter and the form.
                                    triangle61_2.Top = triangle61_1.Top
                                    triangle61_2.Left = triangle61_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Once snapped, the code looks for a second placed piece exactly 30 px to the right at the
        ' same Top. Exact equality is used because the position now comes from the snap, not from
        ' the mouse.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The right-hand neighbour is read through its g key.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle61_2.Left + 30 = ctrl2.Left And triangle61_2.Top = ctrl2.Top Then
                                    ' This edge accepts codes 3 and 4. Any other code undoes the
                                    ' snap below.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The snap at the first step disabled the piece, so a
                                        ' rejection here must enable it again to keep it
                                        ' draggable.
                                        triangle61_2.Top = triangle61_1.Top
                                        triangle61_2.Left = triangle61_1.Left
                                        triangle61_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

        End If

        ' The third neighbour is a placed piece exactly 53 px above at the same Left, read through
        ' its b key. Any code from 1 to 4 is accepted.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle61_2.Top - 53 = ctrl3.Top And triangle61_2.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' A code outside 1 to 4 undoes the snap and enables the
                                        ' piece again, the same way as the right-hand check.
                                        triangle61_2.Top = triangle61_1.Top
                                        triangle61_2.Left = triangle61_1.Left
                                        triangle61_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If
        ' This overlap test runs whether or not case 1 snapped. It compares only pieces with the
        ' even suffixes _2, _4 and _6, and the name test skips triangle61_2 itself, which is one
        ' of them.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle61_2.Top = ctrl4.Top And triangle61_2.Left = ctrl4.Left And ctrl4.Name <> "triangle61_2" Then
                                ' Landing exactly on a placed even piece sends this piece back and
                                ' exits. Even when trg1 is 1, no form opens and no count is added.
                                triangle61_2.Enabled = True
                                triangle61_2.Top = triangle61_1.Top
                                triangle61_2.Left = triangle61_1.Left
                                triangle61_2.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Each accepted drop in this case opens a new calculseul form. Timer2 is started and
        ' valide is set to "1" before the rows are filled.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            ' Row 1 pairs the left neighbour's chiffre2d with this piece's chiffre1g. operation
            ' picks the sign, and values outside 1 to 4 leave row 1 unset.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"



            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first. For example, chiffre2d 3 and
                ' chiffre1g 5 give 5 - 3. On a tie the else branch runs, with the same result.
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
                ' Rnd returns at least 0 and less than 1, so Int(2 * Rnd() + 1) is 1 or 2, and the
                ' two factors show in a random order.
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
                ' Division uses the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"


            End If

            ' Row 2 is filled only when a right-hand neighbour matched. It pairs that neighbour's
            ' chiffre3g with this piece's chiffre1d, using row 1's sign and order rules.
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
            ' Row 3 pairs the upper neighbour's chiffre4b with this piece's chiffre1h, under the
            ' same rules.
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

            ' A row with no neighbour gets "/" placeholders and a disabled answer box.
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
            ' total is disabled only when both extra rows are missing, so a drop with a single
            ' problem has no total to fill.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If


            ' When chiffremultiple is 1, m1 and m2 get nombrechiffre followed by " x" (3 gives "3
            ' x"). m3 to m6 get it only for rows that were filled.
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

        ' Case 2 runs only when case 1 did not snap. Here the piece lands 30 px to the left of a
        ' placed odd piece, which is checked through its g key.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle61_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The slot is 30 px left of the neighbour, with 10 px of slack. A
                                ' neighbour at Left 100 gives a target of 70, so a drop at 62
                                ' (offset -8) snaps.
                                If triangle61_2.Top - ctrl.Top <= 10 And triangle61_2.Top - ctrl.Top >= -10 And triangle61_2.Left - (ctrl.Left - 30) <= 10 And triangle61_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' This edge accepts codes 3 and 4, the same codes case 1
                                    ' accepts on its g check.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle61_2.Top = ctrl.Top
                                        triangle61_2.Left = ctrl.Left - 30
                                        triangle61_2.Enabled = False
                                        trg2 = 1
                                        ' Only this case sets gauche, and this handler neither
                                        ' reads nor clears it.
                                        gauche = 1
                                    Else
                                        triangle61_2.Top = triangle61_1.Top
                                        triangle61_2.Left = triangle61_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' After the snap, a placed piece exactly 30 px further left is checked through its d
            ' key. Codes 2 and 4 add a second problem.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle61_2.Left - 30 = ctrl2.Left And triangle61_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            ' The rejection re-enables the piece because the snap
                                            ' disabled it.
                                            triangle61_2.Top = triangle61_1.Top
                                            triangle61_2.Left = triangle61_1.Left
                                            triangle61_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' The upper neighbour is checked exactly as in case 1, and its number goes into the
            ' shared chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle61_2.Top - 53 = ctrl3.Top And triangle61_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()

                                            chiffre4b = chiffreb
                                            trh2 = 1



                                        Else
                                            triangle61_2.Top = triangle61_1.Top
                                            triangle61_2.Left = triangle61_1.Left
                                            triangle61_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' The overlap test is repeated because this case's snap moved the piece to a spot the
            ' first test did not cover.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle61_2.Top = ctrl4.Top And triangle61_2.Left = ctrl4.Left And ctrl4.Name <> "triangle61_2" Then
                                    triangle61_2.Enabled = True
                                    triangle61_2.Top = triangle61_1.Top
                                    triangle61_2.Left = triangle61_1.Left
                                    triangle61_2.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The form is opened with the case 2 pairs: chiffre2g with chiffre1d, chiffre3d with
            ' chiffre1g, and chiffre4b with chiffre1h.
            If trg2 = 1 Then
                Dim calcul1 As New calculseul
                calcul1.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul1.chiffre1.Text = chiffre2g
                    calcul1.chiffre2.Text = chiffre1d
                    calcul1.signe1.Text = "+"

                ElseIf operation = 2 Then
                    ' As in case 1, subtraction puts the larger value first. chiffre2g 2 and
                    ' chiffre1d 6 give 6 - 2.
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
                    ' The operand order for multiplication is drawn again for each row, so rows
                    ' can differ in order.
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

                ' Row 2 uses the left-hand neighbour found by the d check.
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
                ' Row 3 matches case 1's third row, since both use chiffre4b and chiffre1h.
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

                ' Missing rows are blanked as in case 1, so the form never shows values from an
                ' unmatched neighbour.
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


                ' The multiplier prefix follows the same rule as in case 1.
                If chiffremultiple = 1 Then
                    calcul1.m1.Text = nombrechiffre & " x"
                    calcul1.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul1.m3.Text = nombrechiffre & " x"
                        calcul1.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul1.m5.Text = nombrechiffre & " x"
                        calcul1.m6.Text = nombrechiffre & " x"
                    End If

                End If


            End If

        End If


        ' Case 3 runs only when neither side case snapped. The piece must sit about 53 px below a
        ' placed odd piece at the same Left. With the neighbour at Top 200, a drop at Top 260
        ' gives 260 - 200 - 53 = 7, which is within 10.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle61_2.Top < socle1.Top - triangle1_1.Height Then
                                ' The upper piece is read through its b key, and any code from 1
                                ' to 4 is accepted.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                If triangle61_2.Top - ctrl.Top - 53 <= 10 And triangle61_2.Top - ctrl.Top - 53 >= -10 And triangle61_2.Left - ctrl.Left <= 10 And triangle61_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snap puts the piece exactly 53 px under the
                                        ' neighbour, so the checks that follow can compare
                                        ' positions exactly.
                                        triangle61_2.Top = ctrl.Top + 53
                                        triangle61_2.Left = ctrl.Left
                                        triangle61_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle61_2.Top = triangle61_1.Top
                                        triangle61_2.Left = triangle61_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' A placed piece exactly 30 px to the left is read through its d key. Codes 2 and 4
            ' set trd3 and the shared chiffre3d.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle61_2.Left - 30 = ctrl2.Left And triangle61_2.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle61_2.Top = triangle61_1.Top
                                            triangle61_2.Left = triangle61_1.Left
                                            triangle61_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' In this case the trh3 flag and chiffre4g record a right-hand neighbour, read through
            ' its g key with codes 3 and 4.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle61_2.Left + 30 = ctrl3.Left And triangle61_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle61_2.Top = triangle61_1.Top
                                            triangle61_2.Left = triangle61_1.Left
                                            triangle61_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            ' The overlap test runs again because the snap under the neighbour changed the
            ' position.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle61_2.Top = ctrl4.Top And triangle61_2.Left = ctrl4.Left And ctrl4.Name <> "triangle61_2" Then
                                    triangle61_2.Enabled = True
                                    triangle61_2.Top = triangle61_1.Top
                                    triangle61_2.Left = triangle61_1.Left
                                    triangle61_2.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The form is opened with the case 3 pairs: chiffre2b with chiffre1h, chiffre3d with
            ' chiffre1g, and chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul21 As New calculseul
                calcul21.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                If operation = 1 Then
                    calcul21.chiffre1.Text = chiffre2b
                    calcul21.chiffre2.Text = chiffre1h
                    calcul21.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction keeps the larger-first order, so chiffre2b 4 and chiffre1h 1
                    ' give 4 - 1.
                    If chiffre2b > chiffre1h Then
                        calcul21.chiffre1.Text = chiffre2b
                        calcul21.chiffre2.Text = chiffre1h
                    Else
                        calcul21.chiffre1.Text = chiffre1h
                        calcul21.chiffre2.Text = chiffre2b
                    End If
                    calcul21.signe1.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul21.chiffre1.Text = chiffre2b
                        calcul21.chiffre2.Text = chiffre1h
                    Else
                        calcul21.chiffre1.Text = chiffre1h
                        calcul21.chiffre2.Text = chiffre2b
                    End If
                    calcul21.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calcul21.chiffre1.Text = chiffre2b
                        calcul21.chiffre2.Text = chiffre1h
                    Else
                        calcul21.chiffre1.Text = chiffre1h
                        calcul21.chiffre2.Text = chiffre2b
                    End If
                    calcul21.signe1.Text = ":"

                End If
                ' Row 2 pairs the left-hand neighbour with this piece's g number.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul21.chiffre3.Text = chiffre3d
                        calcul21.chiffre4.Text = chiffre1g
                        calcul21.signe2.Text = "+"
                    ElseIf operation = 2 Then


                        If chiffre3d > chiffre1g Then
                            calcul21.chiffre3.Text = chiffre3d
                            calcul21.chiffre4.Text = chiffre1g
                        Else
                            calcul21.chiffre3.Text = chiffre1g
                            calcul21.chiffre4.Text = chiffre3d
                        End If
                        calcul21.signe2.Text = "-"


                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul21.chiffre3.Text = chiffre3d
                            calcul21.chiffre4.Text = chiffre1g
                        Else
                            calcul21.chiffre3.Text = chiffre1g
                            calcul21.chiffre4.Text = chiffre3d
                        End If
                        calcul21.signe2.Text = "x"


                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calcul21.chiffre3.Text = chiffre3d
                            calcul21.chiffre4.Text = chiffre1g
                        Else
                            calcul21.chiffre3.Text = chiffre1g
                            calcul21.chiffre4.Text = chiffre3d
                        End If
                        calcul21.signe2.Text = ":"


                    End If
                End If
                ' Unlike the other cases, row 3 here pairs the right-hand neighbour's chiffre4g
                ' with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then

                        calcul21.chiffre5.Text = chiffre4g
                        calcul21.chiffre6.Text = chiffre1d
                        calcul21.signe3.Text = "+"
                    ElseIf operation = 2 Then


                        If chiffre4g > chiffre1d Then
                            calcul21.chiffre5.Text = chiffre4g
                            calcul21.chiffre6.Text = chiffre1d
                        Else
                            calcul21.chiffre5.Text = chiffre1d
                            calcul21.chiffre6.Text = chiffre4g
                        End If
                        calcul21.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul21.chiffre5.Text = chiffre4g
                            calcul21.chiffre6.Text = chiffre1d
                        Else
                            calcul21.chiffre5.Text = chiffre1d
                            calcul21.chiffre6.Text = chiffre4g
                        End If
                        calcul21.signe3.Text = "x"

                    ElseIf operation = 4 Then


                        If chiffre4g > chiffre1d Then
                            calcul21.chiffre5.Text = chiffre4g
                            calcul21.chiffre6.Text = chiffre1d
                        Else
                            calcul21.chiffre5.Text = chiffre1d
                            calcul21.chiffre6.Text = chiffre4g
                        End If
                        calcul21.signe3.Text = ":"

                    End If
                End If

                ' Missing rows and the total are blanked under the same rules as the other cases.
                If trd3 = 0 Then
                    calcul21.chiffre3.Text = "/"
                    calcul21.chiffre4.Text = "/"
                    calcul21.resultat2.Text = "/"
                    calcul21.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calcul21.chiffre5.Text = "/"
                    calcul21.chiffre6.Text = "/"
                    calcul21.resultat3.Text = "/"
                    calcul21.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calcul21.total.Text = "/"
                    calcul21.total.Enabled = False
                End If


                ' The multiplier prefix follows the same rule as in the first two cases.
                If chiffremultiple = 1 Then
                    calcul21.m1.Text = nombrechiffre & " x"
                    calcul21.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul21.m3.Text = nombrechiffre & " x"
                        calcul21.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul21.m5.Text = nombrechiffre & " x"
                        calcul21.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        ' No case snapped, because the drop was out of reach of every placed piece, so the piece
        ' returns to triangle61_1's spot.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle61_2.Top = triangle61_1.Top
            triangle61_2.Left = triangle61_1.Left
        End If

        ' Every rejection path exits earlier, so the counter rises only for drops that snapped and
        ' passed the overlap tests. compteur shows the new count.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
