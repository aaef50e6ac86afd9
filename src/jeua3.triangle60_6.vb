' Decides where triangle60_6 lands when a mouse button is released over Panel1. It tries to snap
' the piece beside a placed odd-suffixed piece: first to its right, else to its left, else below
' it. It then checks the colour code of each edge the piece touches. A colour mismatch, or an
' exact overlap with a placed even-suffixed piece, sends the piece back to triangle60_1's position
' and ends the handler. When the piece attaches, a new calculseul form is filled with one to three
' operand pairs. The tr* flags, couleur1/couleur and chiffre/chiffred/chiffreg/chiffreb are
' class-wide state passed to and from couleur_triangle and chiffrage.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Runs three placement phases in a fixed order: attach to the right of a placed piece (trg1),
    ''' else to its left (trg2), else below it (trg3). Each later phase is guarded by the earlier
    ''' flags being 0, so at most one phase attaches per release. A phase that attaches then looks
    ''' for up to two further neighbours, runs an overlap check and fills a calculseul form.
    ''' </summary>
    Private Sub triangle60_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle60_6.MouseUpEvent
        ' Right button swaps the visible piece for triangle60_1. The handler leaves here, so the
        ' placement checks below do not run for triangle60_6.
        If e.button = 2 Then
            triangle60_6.Visible = False
            triangle60_1.Visible = True

            ' BringToFront raises triangle60_1 in Panel1's z-order, so the piece swapped in is
            ' drawn above any control it overlaps.
            triangle60_1.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown. Any other button value except 2 falls
        ' through to the placement checks with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' All nine flags are reset on every release, so a result from an earlier drop cannot carry
        ' into this one. trgN records that phase N attached; trdN and trhN record that the phase's
        ' second and third neighbour matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The three numbers of triangle60_6 itself are fixed: chiffre1g is 2, chiffre1d is 5 and
        ' chiffre1h is 7. Each form row pairs one of them with the number read from a neighbour.
        ' The pairings are chiffre2d with chiffre1g, chiffre3g with chiffre1d and chiffre4b with
        ' chiffre1h in the right-side phase.
        chiffre1g = 2
        chiffre1d = 5
        chiffre1h = 7
        '------verfier si il est au dessus d'un triangle vide 
        For a = 1 To 61
            For b = 1 To 5 Step 2

                ' Example: a = 12 and b = 3 give triangle12_3. Mid(triangle, 9, 12) then skips the
                ' eight letters of triangle and yields 12_3, so couleur1 becomes coul12_3d.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If (ctrl.Name = triangle) Then


                        ' A control with Enabled = False is treated as an already placed piece,
                        ' which matches how a successful snap below disables triangle60_6. The
                        ' second test requires the dropped piece's Top to be above socle1.Top
                        ' minus one triangle1_1 height. With socle1.Top at 500 and a height of 53,
                        ' the Top must be under 447 or this phase never attaches.
                        If ctrl.Enabled = False And triangle60_6.Top < (socle1.Top - triangle1_1.Height) Then

                            ' couleur1 is the input given to couleur_triangle, and couleur is read
                            ' right after the call. The d suffix is the edge tested in this
                            ' right-side phase. The colour is looked up for every disabled piece
                            ' of a scanned name, before the distance test.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()

                            ' Snap window: the piece's Top must be within 10 of the placed piece's
                            ' Top, and its Left within 10 of that piece's Left + 30. Example: a
                            ' placed piece at Top 100, Left 200 and a drop at Top 105, Left 236
                            ' give differences 5 and 6, so the piece snaps to Top 100, Left 230.
                            If ((triangle60_6.Top - ctrl.Top) <= 10 And (triangle60_6.Top - ctrl.Top) >= -10 And _
                           (triangle60_6.Left - (ctrl.Left + 30) <= 10 And (triangle60_6.Left - (ctrl.Left + 30)) >= -10)) Then

                                ' On this edge any couleur from 1 to 4 is accepted. Any other
                                ' value sends the piece back to triangle60_1's position and ends
                                ' the handler before any form or counter is touched.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                    ' chiffre is the input given to chiffrage, built from the same
                                    ' name as couleur1. The resulting number is then taken from
                                    ' chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap copies exact coordinates, and the neighbour tests
                                    ' below depend on this. They compare positions with = and
                                    ' fixed offsets of 30 and 53, not with the 10-unit window.
                                    triangle60_6.Top = ctrl.Top
                                    triangle60_6.Left = ctrl.Left + 30
                                    ' Disabling marks triangle60_6 as placed, the same state the
                                    ' scans use to recognise placed pieces.
                                    triangle60_6.Enabled = False
                                    ' The scan is not left after a snap, so the remaining names
                                    ' are still tested, now against the snapped position.
                                    trg1 = 1
                                Else
                                    triangle60_6.Top = triangle60_1.Top
                                    triangle60_6.Left = triangle60_1.Left
                                    Exit Sub

                                End If

                            End If

                        End If

                    End If


                Next
            Next
        Next

        '***********************vérifié si il y a un triangle apres a droite on regarde si il  a la meme couleur 

        '--------------------------------------------------vert------------------------------------
        'verifie triangle droit existe
        If trg1 = 1 Then

            ' Runs only after a right-side snap. It looks for a placed odd-suffixed piece exactly
            ' 30 further right at the same Top, using the position just snapped.
            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If (ctrl2.Name = triangle2) Then

                            If ctrl2.Enabled = False Then

                                ' The neighbour's g code is checked because its Left equals
                                ' triangle60_6.Left + 30, so it touches triangle60_6 from the
                                ' right.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If ((triangle60_6.Left + 30) = ctrl2.Left And (triangle60_6.Top) = ctrl2.Top) Then
                                    ' Only codes 2 and 4 pass on a g edge. A mismatch re-enables
                                    ' the piece, returns it to triangle60_1's position and exits,
                                    ' which undoes the snap made above.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g is later paired with the piece's own chiffre1d
                                        ' in the form's second row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle60_6.Top = triangle60_1.Top
                                        triangle60_6.Left = triangle60_1.Left
                                        triangle60_6.Enabled = True
                                        Exit Sub

                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        '---------------------------------------------bleu-----------------------------------
        'verifie triangle bas existe
        If trg1 = 1 Then

            ' Third neighbour for the right-side phase: a placed piece whose Top is exactly 53
            ' less than triangle60_6's, at the same Left, tested on its b edge.
            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If (ctrl3.Name = triangle3) Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If ((triangle60_6.Top - 53) = ctrl3.Top And (triangle60_6.Left) = ctrl3.Left) Then
                                    ' The b edge accepts codes 3 and 4 only. Example: with
                                    ' triangle60_6 snapped at Top 100, Left 230, the disabled
                                    ' piece tested is one at Top 47, Left 230.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b is paired with chiffre1h in the third row. The
                                        ' left-side phase writes the same field.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle60_6.Top = triangle60_1.Top
                                        triangle60_6.Left = triangle60_1.Left
                                        triangle60_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If

                            End If

                        End If
                    Next
                Next
            Next
        End If
        '---------------------------------------------------------------------------------------------------------------------------------

        '-------rose enabled = false


        For h = 1 To 61

            ' This overlap check runs whether or not a snap happened. If any disabled
            ' even-suffixed piece (suffix 2, 4 or 6) other than triangle60_6 has exactly the same
            ' Top and Left, the piece is sent back and the handler exits. The left and below
            ' phases, the form and the counter are then never reached.
            For i = 2 To 6 Step 2


                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If (ctrl4.Name = triangle4) Then

                        If ctrl4.Enabled = False Then
                            ' The name test excludes triangle60_6 itself. That name has an even
                            ' suffix and the control is disabled after a snap, so without the test
                            ' every successful snap would match itself and be undone.
                            If triangle60_6.Top = ctrl4.Top And triangle60_6.Left = ctrl4.Left And ctrl4.Name <> "triangle60_6" Then
                                triangle60_6.Enabled = True
                                triangle60_6.Top = triangle60_1.Top
                                triangle60_6.Left = triangle60_1.Left
                                triangle60_6.Enabled = True
                                Exit Sub


                            End If


                        End If

                    End If
                Next
            Next
        Next

        '-----------------------------------------------------------pour les triangles couchés
        'recupèrer coordonnées triangles à droites 
        If trg1 = 1 Then

            ' A new calculseul form is created for each successful placement and shown non-modally
            ' with Show. The handler keeps running and fills the form's controls after it is
            ' already visible. Earlier forms are not closed here.
            Dim calcul1 As New calculseul
            calcul1.Show()
            ' operation selects the sign: 1 gives +, 2 gives -, 3 gives x and 4 gives :. Any other
            ' value leaves row one's operands and sign unset by this code.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For - and : the larger number is placed first, and on a tie the piece's own
                ' number goes first. Example: chiffre2d = 8 and chiffre1g = 2 give 8 - 2.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d

                End If

                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer on each call. Rnd returns a value in [0,
                ' 1), so Int(2 * Rnd() + 1) is 1 or 2 and chooses which operand of the product is
                ' shown first.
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
                ' Division uses the same larger-first ordering as subtraction. Example: 8 and 2
                ' are shown as 8 : 2.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If

                calcul1.signe1.Text = ":"
            End If

            ' Row two is filled only when the second neighbour matched. Otherwise the trd1 = 0
            ' block below writes / into it.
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
            ' Row three is filled only when the neighbour 53 higher matched. It uses the same
            ' four-way choice of sign and order as rows one and two.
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
            ' Unmatched rows are shown as / and their result boxes are disabled, so only rows with
            ' real operands can be filled in.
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
            ' The total box is disabled only when both extra rows are missing, that is, when row
            ' one stands alone.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand label of a filled row gets nombrechiffre
            ' followed by x. Example: nombrechiffre = 3 writes 3 x in m1 and m2, and in m3 to m6
            ' only for the rows that matched.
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


        '-------------------------------------------------------------------------------------
        'triangle à gauche 
        '-------------------------------------------------------------------------------------
        If trg1 = 0 Then
            '   ********************************************************************vérifié si il y a un triangle avant   a gauche on regarde si il à la meme couleur

            '--------------------------------------------------vert------------------------------------
            'verifie triangle gauche existe
            For a = 1 To 61
                ' Left-side phase, reached only when no right-side snap happened. It repeats the
                ' earlier scan, but the target spot is the placed piece's Left - 30 and that
                ' piece's g code is checked.
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If (ctrl.Name = triangle) Then


                            If ctrl.Enabled = False And triangle60_6.Top < (socle1.Top - triangle1_1.Height) Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()


                                ' Example: a placed piece at Top 100, Left 200 and a drop at Top
                                ' 92, Left 175 give a Top difference of -8 and a Left difference
                                ' of 175 - 170 = 5. The piece therefore snaps to Top 100, Left
                                ' 170.
                                If ((triangle60_6.Top - ctrl.Top) <= 10 And (triangle60_6.Top - ctrl.Top) >= -10 And _
                              (triangle60_6.Left - (ctrl.Left - 30) <= 10 And (triangle60_6.Left - (ctrl.Left - 30)) >= -10)) Then
                                    ' Only codes 2 and 4 pass, the same rule the right-side phase
                                    ' applies to g edges.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle60_6.Top = ctrl.Top
                                        triangle60_6.Left = ctrl.Left - 30
                                        triangle60_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is a shared flag set to 1 on a left-side snap.
                                        ' This handler never reads or resets it.
                                        gauche = 1


                                    Else
                                        triangle60_6.Top = triangle60_1.Top
                                        triangle60_6.Left = triangle60_1.Left
                                        Exit Sub
                                    End If

                                End If


                            End If

                        End If
                    Next
                Next
            Next

            'verifie triangle droit  existe
            If trg2 = 1 Then

                ' After a left snap, a neighbour exactly 30 further left at the same Top is tested
                ' on its d edge, which accepts codes 1 to 4. Its number goes to chiffre3d and is
                ' paired with chiffre1g.
                For c = 1 To 61
                    For d = 1 To 5 Step 2


                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If (ctrl2.Name = triangle2) Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    If ((triangle60_6.Left - 30) = ctrl2.Left And (triangle60_6.Top) = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle60_6.Top = triangle60_1.Top
                                            triangle60_6.Left = triangle60_1.Left
                                            triangle60_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' verifie triangle bas existe
            If trg2 = 1 Then

                ' Same check for a piece 53 higher at the same Left as in the right-side phase,
                ' writing chiffre4b and trh2.
                For f = 1 To 61
                    For g = 1 To 5 Step 2


                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If (ctrl3.Name = triangle3) Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If ((triangle60_6.Top - 53) = ctrl3.Top And (triangle60_6.Left) = ctrl3.Left) Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle60_6.Top = triangle60_1.Top
                                            triangle60_6.Left = triangle60_1.Left
                                            triangle60_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If

                                End If

                            End If
                        Next
                    Next
                Next
            End If
            ' Second overlap check, applied to the position reached after the left-side scan. It
            ' exits with the piece sent back on an exact match.
            For h = 1 To 61

                For i = 2 To 6 Step 2


                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If (ctrl4.Name = triangle4) Then

                            If ctrl4.Enabled = False Then
                                If triangle60_6.Top = ctrl4.Top And triangle60_6.Left = ctrl4.Left And ctrl4.Name <> "triangle60_6" Then
                                    triangle60_6.Enabled = True
                                    triangle60_6.Top = triangle60_1.Top
                                    triangle60_6.Left = triangle60_1.Left
                                    triangle60_6.Enabled = True

                                    Exit Sub


                                End If


                            End If

                        End If
                    Next
                Next
            Next

            '*****************************************************************************
            'affichage des chiffres
            '*****************************************************************************



            If trg2 = 1 Then

                ' Row one pairs the left neighbour's number chiffre2g with the piece's own
                ' chiffre1d, using the same sign and ordering rules as the right-side form.
                Dim calcul2 As New calculseul
                calcul2.Show()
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
                ' Row two pairs chiffre3d, from the piece 30 further left, with chiffre1g.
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
                ' Row three uses the same chiffre4b and chiffre1h pair as the right-side form,
                ' since both phases write chiffre4b.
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
                ' Same / placeholders and disabled result boxes for unmatched rows as in the
                ' right-side form.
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
        '------------------------------------------------------------------------------------------
        'triangle bas
        '------------------------------------------------------------------------------------------------
        If trg1 = 0 And trg2 = 0 Then
            ' Below phase, reached only when neither side attached. The drop must be within 10 of
            ' a spot 53 below a placed piece at the same Left, and that piece's b code must be 3
            ' or 4.
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If (ctrl.Name = triangle) Then


                            If ctrl.Enabled = False And triangle60_6.Top < (socle1.Top - triangle1_1.Height) Then


                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()


                                ' Example: a placed piece at Top 100, Left 200 and a drop at Top
                                ' 150, Left 205 give 150 - 100 - 53 = -3 and 5, both inside the
                                ' window. The piece snaps to Top 153, Left 200.
                                If ((triangle60_6.Top - ctrl.Top - 53) <= 10 And (triangle60_6.Top - ctrl.Top - 53) >= -10 And _
                                (triangle60_6.Left - (ctrl.Left) <= 10 And (triangle60_6.Left - ctrl.Left) >= -10)) Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre2b holds the number of the piece above and is
                                        ' paired with chiffre1h in row one.
                                        chiffre2b = chiffreb
                                        triangle60_6.Top = ctrl.Top + 53
                                        triangle60_6.Left = ctrl.Left
                                        triangle60_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle60_6.Top = triangle60_1.Top
                                        triangle60_6.Left = triangle60_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'verifie triangle droit  existe
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2


                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If (ctrl2.Name = triangle2) Then

                                If ctrl2.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Here the neighbour sits exactly 30 to the left, and any code
                                    ' from 1 to 4 on its d edge passes.
                                    If ((triangle60_6.Left - 30) = ctrl2.Left And (triangle60_6.Top) = ctrl2.Top) Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle60_6.Top = triangle60_1.Top
                                            triangle60_6.Left = triangle60_1.Left
                                            triangle60_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' verifie triangle gauche  existe
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2


                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If (ctrl3.Name = triangle3) Then

                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    ' A piece exactly 30 to the right is tested on its g edge
                                    ' (codes 2 or 4). Its number goes to chiffre4g, which is
                                    ' paired with chiffre1d in row three. This phase does not test
                                    ' a piece 53 higher.
                                    If ((triangle60_6.Left + 30) = ctrl3.Left And (triangle60_6.Top) = ctrl3.Top) Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle60_6.Top = triangle60_1.Top
                                            triangle60_6.Left = triangle60_1.Left
                                            triangle60_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            'verifie triangle rose  existe
            For h = 1 To 61

                ' Third overlap check, against the position snapped below a piece. It exits with
                ' the piece sent back on an exact match.
                For i = 2 To 6 Step 2


                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If (ctrl4.Name = triangle4) Then

                            If ctrl4.Enabled = False Then
                                If triangle60_6.Top = ctrl4.Top And triangle60_6.Left = ctrl4.Left And ctrl4.Name <> "triangle60_6" Then
                                    triangle60_6.Enabled = True
                                    triangle60_6.Top = triangle60_1.Top
                                    triangle60_6.Left = triangle60_1.Left
                                    triangle60_6.Enabled = True
                                    Exit Sub


                                End If


                            End If

                        End If
                    Next
                Next
            Next

            ' In this form, row one pairs chiffre2b with chiffre1h, row two pairs chiffre3d with
            ' chiffre1g, and row three pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul3 As New calculseul
                calcul3.Show()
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

        ' When no phase attached, the piece is returned to triangle60_1's position. No form is
        ' shown and the counter is unchanged.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle60_6.Top = triangle60_1.Top
            triangle60_6.Left = triangle60_1.Left
        End If
        '*****************************************************************************



        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            ' compteurtriangle counts successful placements and is copied into compteur's Text. It
            ' is reached only when a phase attached and no later check exited the handler.
            ' Example: a count of 4 before this drop becomes 5.
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
    End Sub

End Class
