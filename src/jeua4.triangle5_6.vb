' Handles the release of a draggable triangle piece on a board. After a release that is not a
' right click, it tries to snap the piece against a fixed neighbour, then checks the piece's other
' two sides against any fixed pieces they now touch, and opens a calculseul window with one
' arithmetic row per side pair that matched. Pieces are found by building names of the form
' triangleN_M and scanning Panel1.Controls, and a piece with Enabled set to False counts as fixed.
' Side colours and numbers come from couleur_triangle and chiffrage, which read the shared fields
' couleur1 and chiffre and set couleur and chiffreg, chiffred or chiffreb. Three placements are
' tried in order: right of a neighbour, left of one, then below one. Each is guarded by the flags
' of the earlier ones, any rejection sends the piece back to triangle5_1's position and leaves the
' handler, and an accepted placement adds one to compteurtriangle.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Handles the drop of triangle5_6. triangle5_1 marks the home spot: every rejected drop moves
    ''' triangle5_6 back to triangle5_1's Top and Left. The placement checks below do not run after
    ''' a right release.
    ''' </summary>
    Private Sub triangle5_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle5_6.MouseUpEvent

        ' Right button (value 2) swaps which piece is shown at the home spot: triangle5_6 is
        ' hidden and triangle5_1 is shown on top, and none of the placement logic below runs.
        If e.button = 2 Then
            triangle5_6.Visible = False
            triangle5_1.Visible = True
            triangle5_1.BringToFront()
            Exit Sub
        End If
        ' A left release ends the drag tracked by _mouseDown; a release with any other button
        ' except the right one skips this line but still goes through every placement check below.
        If e.button = 1 Then
            _mouseDown = False

        End If

        ' Each placement attempt N has three flags. trgN marks that the piece snapped against its
        ' first neighbour, and trdN and trhN mark that the second and third sides also met a fixed
        ' piece of a fitting colour. All are cleared on every drop because the blocks below test
        ' them for 0 to decide which attempt and which rows run.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        'A1    
        chiffre1g = 8
        ' Together with chiffre1g = 8 on the line above, these are the numbers on this piece's own
        ' left (g), right (d) and top (h) sides; each becomes the own operand paired with a
        ' neighbour's number in the exercise rows.
        chiffre1d = 7
        chiffre1h = 6

        'vérifie si un triangle est en position inverse et bloqué

        For a = 1 To 61
            ' Only odd suffixes 1, 3 and 5 are tried, so candidates run from triangle1_1 to
            ' triangle61_5 with an odd second number; triangle5_6 itself, having an even suffix,
            ' is never a candidate here. Every name costs a full scan of Panel1.Controls, so one
            ' pass does 183 scans.
            For b = 1 To 5 Step 2
                'test triangle a gauche
                triangle = "triangle" + CStr(a) + "_" + CStr(b)
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only fixed pieces count, and only while the dropped piece's Top is above
                        ' socle1.Top minus triangle1_1's height. For example, with socle1.Top 500
                        ' and a height of 50, Top must be below 450; a lower drop matches no
                        ' neighbour in this pass.
                        If ctrl.Enabled = False And triangle5_6.Top < socle1.Top - triangle1_1.Height Then 'enabled=false. si false, le triangle bloque actuellement

                            ' Mid from position 9 skips the eight letters of "triangle", and a
                            ' length of 12 takes whatever is left. So "triangle12_3" gives the key
                            ' "coul12_3d", which names the candidate's right side.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d" 'récup couleur du triangle : droit 
                            couleur_triangle() 'remplit var couleur avec la couleur du triangle
                            ' The drop must lie within 10 pixels, in both directions, of the spot
                            ' 30 pixels right of the candidate at the same Top. Example: a
                            ' candidate at Left 100, Top 200 and a drop at Left 136, Top 195 give
                            ' differences 6 and -5, so the piece snaps to Left 130, Top 200.
                            If triangle5_6.Top - ctrl.Top <= 10 And triangle5_6.Top - ctrl.Top >= -10 And (triangle5_6.Left - (ctrl.Left + 30) <= 10 And triangle5_6.Left - (ctrl.Left + 30) >= -10) Then
                                '(et que lorsqu'il bute contre l'autre triangle, il est aligné avec ce dernier )

                                'triangle opposé blocke dans droite. donc ici  alors c'est le droit qui est alors retourné
                                If couleur = 2 Or couleur = 4 Then 'couleur=2 : triangle droit bleu ou couleur= 4: triangle droit bi-coulé
                                    ' Only colours 2 and 4 on the candidate's right side are
                                    ' accepted. chiffrage reads chiffre and sets chiffred, and
                                    ' that value becomes the neighbour's operand in the first row.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d" 'récup chiffre du triangle : droit
                                    chiffrage() 'remplit var chiffred avec le chiffre du triangle droit

                                    chiffre2d = chiffred

                                    ' Snapping gives exact coordinates, which the second-side and
                                    ' third-side checks rely on because they compare with =
                                    ' instead of a tolerance. Disabling makes triangle5_6 count as
                                    ' fixed in every later scan.
                                    triangle5_6.Top = ctrl.Top
                                    triangle5_6.Left = ctrl.Left + 30
                                    triangle5_6.Enabled = False

                                    ' The loops keep going after a match, so when several fixed
                                    ' pieces fall inside the tolerance, the last one found sets
                                    ' chiffre2d and the final position.
                                    trg1 = 1
                                Else
                                    ' A candidate inside the tolerance with the wrong colour
                                    ' rejects the drop: the piece returns to triangle5_1's
                                    ' position and the handler ends, so no window opens and the
                                    ' counter is not changed.
                                    triangle5_6.Top = triangle5_1.Top
                                    triangle5_6.Left = triangle5_1.Left
                                    Exit Sub
                                End If

                            End If
                        End If

                    End If
                Next

            Next
        Next

        ' The second side is tried only after a snap. It needs a fixed piece exactly 30 pixels to
        ' the right at the same Top, whose left side (key ending "g") must have colour 1 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    'test triangle a droite
                    triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then 'enabled=false. si false, le triangle bloque actuellement
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g" 'récup couleur du triangle opposé : gauche 
                                couleur_triangle() 'remplis var couleur avec la couleur du triangle

                                ' Exact equality works here because triangle5_6 was just snapped
                                ' onto coordinates derived from a fixed neighbour; an unsnapped
                                ' position would almost never match.
                                If triangle5_6.Left + 30 = ctrl2.Left And triangle5_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()

                                        ' The right-hand neighbour's number becomes the first
                                        ' operand of the second row, and trd1 turns that row on.
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else
                                        ' A rejection at this point has to undo the snap: the
                                        ' piece goes home and Enabled returns to True, so the
                                        ' later scans no longer treat it as fixed.
                                        triangle5_6.Top = triangle5_1.Top
                                        triangle5_6.Left = triangle5_1.Left
                                        triangle5_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next

                Next
            Next
        End If



        ' The third side needs a fixed piece whose Top is exactly 53 pixels smaller (directly
        ' above) at the same Left, checked through its bottom side (key ending "b") for colour 3
        ' or 4. Example: triangle5_6 snapped to Top 200 matches a piece at Top 147.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then 'enabled=false. si false, le triangle bloque actuellement
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle() 'remplis var couleur avec la couleur du triangle

                                If triangle5_6.Top - 53 = ctrl3.Top And triangle5_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then 'triangle bas couleur bleu ou bi-couleur
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()

                                        ' The bottom number of the piece above feeds the third
                                        ' row, and trh1 turns that row on.
                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else
                                        triangle5_6.Top = triangle5_1.Top
                                        triangle5_6.Left = triangle5_1.Left
                                        triangle5_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next

                Next
            Next
        End If


        ' This overlap check runs whether or not the first placement snapped. Any other fixed
        ' piece with an even suffix at exactly triangle5_6's Top and Left rejects the drop. The
        ' Name test is needed because triangle5_6, once disabled by a snap, would otherwise match
        ' its own position.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then 'enabled=false. si false, le triangle bloque actuellement

                            If triangle5_6.Top = ctrl4.Top And triangle5_6.Left = ctrl4.Left And ctrl4.Name <> "triangle5_6" Then
                                triangle5_6.Enabled = True
                                triangle5_6.Top = triangle5_1.Top
                                triangle5_6.Left = triangle5_1.Left
                                triangle5_6.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If
                Next

            Next
        Next

        'fin boucle sur triangles en position bloquée

        If trg1 = 1 Then
            ' The window is created and shown before its fields are filled. Each row holds two
            ' operands and a sign, and the shared field operation picks the sign: 1 for +, 2 for
            ' -, 3 for x and 4 for ":".
            Dim operation1 As New calculseul
            operation1.Show()


            If operation = 1 Then

                ' Addition keeps a fixed order: the neighbour's number first, then this piece's
                ' left-side number.
                operation1.chiffre1.Text = chiffre2d
                operation1.chiffre2.Text = chiffre1g


                operation1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' Subtraction puts the larger number first so the difference is never negative; on
                ' a tie the Else branch runs, which shows the same two numbers. Example: with
                ' chiffre2d = 5 the row reads 8 - 5.
                If chiffre2d > chiffre1g Then
                    operation1.chiffre1.Text = chiffre2d
                    operation1.chiffre2.Text = chiffre1g
                Else
                    operation1.chiffre1.Text = chiffre1g
                    operation1.chiffre2.Text = chiffre2d
                End If


                operation1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Multiplication picks the order at random. Rnd returns a value in [0, 1), so
                ' Rnd() * 2 + 1 lies in [1, 3) and Int gives 1 or 2 with equal chance; 1 keeps the
                ' neighbour's number first. Randomize reseeds from the system timer first.
                Randomize()
                mul = Int(Rnd() * 2 + 1)
                If mul = 1 Then
                    operation1.chiffre1.Text = chiffre2d
                    operation1.chiffre2.Text = chiffre1g
                Else
                    operation1.chiffre1.Text = chiffre1g
                    operation1.chiffre2.Text = chiffre2d
                End If


                operation1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first, by the same test as subtraction.
                If chiffre2d > chiffre1g Then
                    operation1.chiffre1.Text = chiffre2d
                    operation1.chiffre2.Text = chiffre1g
                Else
                    operation1.chiffre1.Text = chiffre1g
                    operation1.chiffre2.Text = chiffre2d
                End If

                operation1.signe1.Text = ":"
            End If

            ' The second row pairs the right-hand neighbour's left-side number with this piece's
            ' right-side number (chiffre1d = 7), with the same order rules for each sign.
            If trd1 = 1 Then

                If operation = 1 Then
                    operation1.chiffre3.Text = chiffre3g
                    operation1.chiffre4.Text = chiffre1d

                    operation1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        operation1.chiffre3.Text = chiffre3g
                        operation1.chiffre4.Text = chiffre1d
                    Else
                        operation1.chiffre3.Text = chiffre1d
                        operation1.chiffre4.Text = chiffre3g
                    End If

                    operation1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        operation1.chiffre3.Text = chiffre3g
                        operation1.chiffre4.Text = chiffre1d
                    Else
                        operation1.chiffre3.Text = chiffre1d
                        operation1.chiffre4.Text = chiffre3g
                    End If

                    operation1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        operation1.chiffre3.Text = chiffre3g
                        operation1.chiffre4.Text = chiffre1d
                    Else
                        operation1.chiffre3.Text = chiffre1d
                        operation1.chiffre4.Text = chiffre3g
                    End If

                    operation1.signe2.Text = ":"
                End If
            End If

            ' The third row pairs the bottom number of the piece above with this piece's top-side
            ' number (chiffre1h = 6).
            If trh1 = 1 Then

                If operation = 1 Then
                    operation1.chiffre5.Text = chiffre4b
                    operation1.chiffre6.Text = chiffre1h

                    operation1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        operation1.chiffre5.Text = chiffre4b
                        operation1.chiffre6.Text = chiffre1h
                    Else
                        operation1.chiffre5.Text = chiffre1h
                        operation1.chiffre6.Text = chiffre4b
                    End If

                    operation1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        operation1.chiffre5.Text = chiffre4b
                        operation1.chiffre6.Text = chiffre1h
                    Else
                        operation1.chiffre5.Text = chiffre1h
                        operation1.chiffre6.Text = chiffre4b
                    End If

                    operation1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        operation1.chiffre5.Text = chiffre4b
                        operation1.chiffre6.Text = chiffre1h
                    Else
                        operation1.chiffre5.Text = chiffre1h
                        operation1.chiffre6.Text = chiffre4b
                    End If

                    operation1.signe3.Text = ":"
                End If
            End If


            ' A row without a matching neighbour shows "/" in both operands and in its result, and
            ' the result control is disabled.
            If trd1 = 0 Then
                operation1.chiffre3.Text = "/"
                operation1.chiffre4.Text = "/"
                operation1.resultat2.Text = "/"
                operation1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                operation1.chiffre5.Text = "/"
                operation1.chiffre6.Text = "/"
                operation1.resultat3.Text = "/"
                operation1.resultat3.Enabled = False

            End If
            ' The total is blanked and disabled only when both the second and third rows are
            ' missing, which leaves just the first row.
            If trd1 = 0 And trh1 = 0 Then
                operation1.total.Text = "/"
                operation1.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled operand gets a label of nombrechiffre
            ' followed by " x"; labels of missing rows are left as they are.
            If chiffremultiple = 1 Then
                operation1.m1.Text = nombrechiffre & " x"
                operation1.m2.Text = nombrechiffre & " x"

                If trd1 = 1 Then
                    operation1.m3.Text = nombrechiffre & " x"
                    operation1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    operation1.m5.Text = nombrechiffre & " x"
                    operation1.m6.Text = nombrechiffre & " x"
                End If
            End If


        End If

        ' The second placement is tried only when the first one did not snap. The piece goes to
        ' the left of a fixed neighbour, so the neighbour's left side (key ending "g", colour 1 or
        ' 4) meets this piece's right side.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle5_6.Top < socle1.Top - triangle1_1.Height Then 'enabled=false. si false, le triangle bloque actuellement

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle() 'remplit var couleur avec la couleur du triangle
                                ' Same 10-pixel tolerance, but around the spot 30 pixels left of
                                ' the candidate. Example: a candidate at Left 100, Top 200 and a
                                ' drop at Left 75, Top 204 give differences 5 and 4, so the piece
                                ' snaps to Left 70, Top 200.
                                If triangle5_6.Top - ctrl.Top <= 10 And triangle5_6.Top - ctrl.Top >= -10 And triangle5_6.Left - (ctrl.Left - 30) <= 10 And triangle5_6.Left - (ctrl.Left - 30) >= -10 Then
                                    '(et que lorsqu'il bute contre l'autre triangle, il est aligné avec ce dernier )

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()

                                        chiffre2g = chiffreg

                                        triangle5_6.Top = ctrl.Top
                                        triangle5_6.Left = ctrl.Left - 30
                                        triangle5_6.Enabled = False

                                        trg2 = 1
                                        ' gauche is set to 1 only here and is not read anywhere in
                                        ' this handler.
                                        gauche = 1
                                    Else
                                        triangle5_6.Top = triangle5_1.Top
                                        triangle5_6.Left = triangle5_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next

                Next
            Next

            ' The second side now lies to the left: a fixed piece exactly 30 pixels left at the
            ' same Top, checked through its right side for colour 2 or 4. Its number goes to
            ' chiffre3d.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then 'enabled=false. si false, le triangle bloque actuellement
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle() 'remplis var couleur avec la couleur du triangle

                                    'triangle opposé blocke dans droite. donc ici  alors c'est le droit qui est alors retourné

                                    If triangle5_6.Left - 30 = ctrl2.Left And triangle5_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then 'couleur=2 : triangle droit bleu ou couleur= 4: triangle droit bi-coulé
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d" 'récup chiffre du triangle : droit
                                            chiffrage() 'remplis var chiffred avec le chiffre du triangle droit

                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            triangle5_6.Top = triangle5_1.Top
                                            triangle5_6.Left = triangle5_1.Left
                                            triangle5_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If
                        Next

                    Next
                Next
            End If

            ' The piece directly above is checked exactly as in the first placement and again
            ' fills chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then 'enabled=false. si false, le triangle bloque actuellement
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle() 'remplis var couleur avec la couleur du triangle

                                    If triangle5_6.Top - 53 = ctrl3.Top And triangle5_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then 'triangle bas couleur bleu ou bi-couleur
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()

                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else
                                            triangle5_6.Top = triangle5_1.Top
                                            triangle5_6.Left = triangle5_1.Left
                                            triangle5_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If
                        Next

                    Next
                Next
            End If

            ' This overlap rejection is the same as after the first placement; here it runs only
            ' when the first placement did not snap.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then 'enabled=false. si false, le triangle bloque actuellement

                                If triangle5_6.Top = ctrl4.Top And triangle5_6.Left = ctrl4.Left And ctrl4.Name <> "triangle5_6" Then
                                    triangle5_6.Enabled = True
                                    triangle5_6.Top = triangle5_1.Top
                                    triangle5_6.Left = triangle5_1.Left
                                    triangle5_6.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next

                Next
            Next

            ' The window layout is the same, with the sides swapped. Row one pairs the neighbour's
            ' left number with this piece's right number (7), and row two pairs the left
            ' neighbour's right number with this piece's left number (8). Row three is unchanged.
            If trg2 = 1 Then
                Dim operation2 As New calculseul
                operation2.Show()


                If operation = 1 Then

                    operation2.chiffre1.Text = chiffre2g
                    operation2.chiffre2.Text = chiffre1d


                    operation2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        operation2.chiffre1.Text = chiffre2g
                        operation2.chiffre2.Text = chiffre1d
                    Else
                        operation2.chiffre1.Text = chiffre1d
                        operation2.chiffre2.Text = chiffre2g
                    End If


                    operation2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        operation2.chiffre1.Text = chiffre2g
                        operation2.chiffre2.Text = chiffre1d
                    Else
                        operation2.chiffre1.Text = chiffre1d
                        operation2.chiffre2.Text = chiffre2g
                    End If


                    operation2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        operation2.chiffre1.Text = chiffre2g
                        operation2.chiffre2.Text = chiffre1d
                    Else
                        operation2.chiffre1.Text = chiffre1d
                        operation2.chiffre2.Text = chiffre2g
                    End If

                    operation2.signe1.Text = ":"
                End If

                If trd2 = 1 Then

                    If operation = 1 Then
                        operation2.chiffre3.Text = chiffre3d
                        operation2.chiffre4.Text = chiffre1g

                        operation2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            operation2.chiffre3.Text = chiffre3d
                            operation2.chiffre4.Text = chiffre1g
                        Else
                            operation2.chiffre3.Text = chiffre1g
                            operation2.chiffre4.Text = chiffre3d
                        End If

                        operation2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            operation2.chiffre3.Text = chiffre3d
                            operation2.chiffre4.Text = chiffre1g
                        Else
                            operation2.chiffre3.Text = chiffre1g
                            operation2.chiffre4.Text = chiffre3d
                        End If

                        operation2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            operation2.chiffre3.Text = chiffre3d
                            operation2.chiffre4.Text = chiffre1g
                        Else
                            operation2.chiffre3.Text = chiffre1g
                            operation2.chiffre4.Text = chiffre3d
                        End If

                        operation2.signe2.Text = ":"
                    End If
                End If

                If trh2 = 1 Then

                    If operation = 1 Then
                        operation2.chiffre5.Text = chiffre4b
                        operation2.chiffre6.Text = chiffre1h

                        operation2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            operation2.chiffre5.Text = chiffre4b
                            operation2.chiffre6.Text = chiffre1h
                        Else
                            operation2.chiffre5.Text = chiffre1h
                            operation2.chiffre6.Text = chiffre4b
                        End If

                        operation2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            operation2.chiffre5.Text = chiffre4b
                            operation2.chiffre6.Text = chiffre1h
                        Else
                            operation2.chiffre5.Text = chiffre1h
                            operation2.chiffre6.Text = chiffre4b
                        End If

                        operation2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            operation2.chiffre5.Text = chiffre4b
                            operation2.chiffre6.Text = chiffre1h
                        Else
                            operation2.chiffre5.Text = chiffre1h
                            operation2.chiffre6.Text = chiffre4b
                        End If

                        operation2.signe3.Text = ":"
                    End If
                End If


                ' Missing rows are blanked just as for the first placement, keyed on trd2 and
                ' trh2.
                If trd2 = 0 Then
                    operation2.chiffre3.Text = "/"
                    operation2.chiffre4.Text = "/"
                    operation2.resultat2.Text = "/"
                    operation2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    operation2.chiffre5.Text = "/"
                    operation2.chiffre6.Text = "/"
                    operation2.resultat3.Text = "/"
                    operation2.resultat3.Enabled = False

                End If
                If trd2 = 0 And trh2 = 0 Then
                    operation2.total.Text = "/"
                    operation2.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    operation2.m1.Text = nombrechiffre & " x"
                    operation2.m2.Text = nombrechiffre & " x"

                    If trd2 = 1 Then
                        operation2.m3.Text = nombrechiffre & " x"
                        operation2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        operation2.m5.Text = nombrechiffre & " x"
                        operation2.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If

        ' The third placement is tried only when neither side placement snapped. The piece goes
        ' directly below a fixed neighbour, whose bottom side (key ending "b", colour 3 or 4)
        ' meets this piece's top side.
        If trg1 = 0 And trg2 = 0 Then


            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" + CStr(a) + "_" + CStr(b)
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle5_6.Top < socle1.Top - triangle1_1.Height Then 'enabled=false. si false, le triangle bloque actuellement

                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle() 'remplit var couleur avec la couleur du triangle
                                ' The target spot is 53 pixels below the candidate at the same
                                ' Left, again within 10 pixels. Example: a candidate at Left 100,
                                ' Top 147 and a drop at Left 104, Top 196 give 196 - 147 - 53 = -4
                                ' and 4, so the piece snaps to Left 100, Top 200.
                                If triangle5_6.Top - ctrl.Top - 53 <= 10 And triangle5_6.Top - ctrl.Top - 53 >= -10 And (triangle5_6.Left - ctrl.Left <= 10 And triangle5_6.Left - ctrl.Left >= -10) Then
                                    '(et que lorsqu'il bute contre l'autre triangle, il est aligné avec ce dernier )

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b"
                                        chiffrage()

                                        chiffre2b = chiffreb

                                        triangle5_6.Top = ctrl.Top + 53
                                        triangle5_6.Left = ctrl.Left
                                        triangle5_6.Enabled = False

                                        trg3 = 1
                                    Else
                                        ' No Enabled reset is made here, unlike the rejections
                                        ' after a snap.
                                        triangle5_6.Top = triangle5_1.Top
                                        triangle5_6.Left = triangle5_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If
                    Next

                Next
            Next

            ' With the piece below its neighbour, its other two sides face sideways. The first
            ' check is for a fixed piece exactly 30 pixels to the left, checked through its right
            ' side for colour 2 or 4; it sets chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + CStr(c) + "_" + CStr(d)
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then 'enabled=false. si false, le triangle bloque actuellement
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle() 'remplis var couleur avec la couleur du triangle

                                    'triangle opposé blocke dans droite. donc ici  alors c'est le droit qui est alors retourné

                                    If triangle5_6.Left - 30 = ctrl2.Left And triangle5_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then 'couleur=2 : triangle droit bleu ou couleur= 4: triangle droit bi-coulé
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d" 'récup chiffre du triangle : droit
                                            chiffrage() 'remplis var chiffred avec le chiffre du triangle droit

                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else
                                            triangle5_6.Top = triangle5_1.Top
                                            triangle5_6.Left = triangle5_1.Left
                                            triangle5_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If
                        Next

                    Next
                Next
            End If

            ' Next comes a fixed piece exactly 30 pixels to the right, checked through its left
            ' side for colour 1 or 4. Its number goes to chiffre4g, and trh3 turns on the third
            ' row for it.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        'test triangle a droite
                        triangle3 = "triangle" + CStr(f) + "_" + CStr(g)
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then 'enabled=false. si false, le triangle bloque actuellement
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g" 'récup couleur du triangle opposé : gauche 
                                    couleur_triangle() 'remplis var couleur avec la couleur du triangle

                                    If triangle5_6.Left + 30 = ctrl3.Left And triangle5_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()

                                            chiffre4g = chiffreg

                                            trh3 = 1

                                        Else
                                            triangle5_6.Top = triangle5_1.Top
                                            triangle5_6.Left = triangle5_1.Left
                                            triangle5_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If
                        Next

                    Next
                Next
            End If

            ' Overlap rejection, run only when no side placement snapped.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + CStr(h) + "_" + CStr(i)
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then 'enabled=false. si false, le triangle bloque actuellement

                                If triangle5_6.Top = ctrl4.Top And triangle5_6.Left = ctrl4.Left And ctrl4.Name <> "triangle5_6" Then
                                    triangle5_6.Enabled = True
                                    triangle5_6.Top = triangle5_1.Top
                                    triangle5_6.Left = triangle5_1.Left
                                    triangle5_6.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If
                    Next

                Next
            Next

            ' The rows for this placement pair the upper neighbour's bottom number with this
            ' piece's top number (6), then the left neighbour's right number with its left number
            ' (8), then the right neighbour's left number with its right number (7).
            If trg3 = 1 Then
                Dim operation3 As New calculseul
                operation3.Show()


                If operation = 1 Then

                    operation3.chiffre1.Text = chiffre2b
                    operation3.chiffre2.Text = chiffre1h


                    operation3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        operation3.chiffre1.Text = chiffre2b
                        operation3.chiffre2.Text = chiffre1h
                    Else
                        operation3.chiffre1.Text = chiffre1h
                        operation3.chiffre2.Text = chiffre2b
                    End If


                    operation3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(Rnd() * 2 + 1)
                    If mul = 1 Then
                        operation3.chiffre1.Text = chiffre2b
                        operation3.chiffre2.Text = chiffre1h
                    Else
                        operation3.chiffre1.Text = chiffre1h
                        operation3.chiffre2.Text = chiffre2b
                    End If


                    operation3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        operation3.chiffre1.Text = chiffre2b
                        operation3.chiffre2.Text = chiffre1h
                    Else
                        operation3.chiffre1.Text = chiffre1h
                        operation3.chiffre2.Text = chiffre2b
                    End If

                    operation3.signe1.Text = ":"
                End If

                If trd3 = 1 Then

                    If operation = 1 Then
                        operation3.chiffre3.Text = chiffre3d
                        operation3.chiffre4.Text = chiffre1g

                        operation3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            operation3.chiffre3.Text = chiffre3d
                            operation3.chiffre4.Text = chiffre1g
                        Else
                            operation3.chiffre3.Text = chiffre1g
                            operation3.chiffre4.Text = chiffre3d
                        End If

                        operation3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            operation3.chiffre3.Text = chiffre3d
                            operation3.chiffre4.Text = chiffre1g
                        Else
                            operation3.chiffre3.Text = chiffre1g
                            operation3.chiffre4.Text = chiffre3d
                        End If

                        operation3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            operation3.chiffre3.Text = chiffre3d
                            operation3.chiffre4.Text = chiffre1g
                        Else
                            operation3.chiffre3.Text = chiffre1g
                            operation3.chiffre4.Text = chiffre3d
                        End If

                        operation3.signe2.Text = ":"
                    End If
                End If

                If trh3 = 1 Then

                    If operation = 1 Then
                        operation3.chiffre5.Text = chiffre4g
                        operation3.chiffre6.Text = chiffre1d

                        operation3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            operation3.chiffre5.Text = chiffre4g
                            operation3.chiffre6.Text = chiffre1d
                        Else
                            operation3.chiffre5.Text = chiffre1d
                            operation3.chiffre6.Text = chiffre4g
                        End If

                        operation3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(Rnd() * 2 + 1)
                        If mul = 1 Then
                            operation3.chiffre5.Text = chiffre4g
                            operation3.chiffre6.Text = chiffre1d
                        Else
                            operation3.chiffre5.Text = chiffre1d
                            operation3.chiffre6.Text = chiffre4g
                        End If

                        operation3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            operation3.chiffre5.Text = chiffre4g
                            operation3.chiffre6.Text = chiffre1d
                        Else
                            operation3.chiffre5.Text = chiffre1d
                            operation3.chiffre6.Text = chiffre4g
                        End If

                        operation3.signe3.Text = ":"
                    End If
                End If


                ' Rows that found no neighbour are blanked and disabled by the same rules, keyed
                ' on trd3 and trh3.
                If trd3 = 0 Then
                    operation3.chiffre3.Text = "/"
                    operation3.chiffre4.Text = "/"
                    operation3.resultat2.Text = "/"
                    operation3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    operation3.chiffre5.Text = "/"
                    operation3.chiffre6.Text = "/"
                    operation3.resultat3.Text = "/"
                    operation3.resultat3.Enabled = False

                End If
                If trd3 = 0 And trh3 = 0 Then
                    operation3.total.Text = "/"
                    operation3.total.Enabled = False
                End If

                If chiffremultiple = 1 Then
                    operation3.m1.Text = nombrechiffre & " x"
                    operation3.m2.Text = nombrechiffre & " x"

                    If trd3 = 1 Then
                        operation3.m3.Text = nombrechiffre & " x"
                        operation3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        operation3.m5.Text = nombrechiffre & " x"
                        operation3.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If

        ' When no attempt snapped, the piece returns to triangle5_1's position and no window
        ' opens. This includes drops too low to pass the socle1 test.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle5_6.Top = triangle5_1.Top
            triangle5_6.Left = triangle5_1.Left
        End If
        ' Each accepted placement adds one to compteurtriangle and shows it in compteur. Rejected
        ' drops have already left through Exit Sub and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
