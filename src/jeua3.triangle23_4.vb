' Handles the release of the tile control triangle23_4 in Panel1. If the tile lands close enough
' to a placed tile and the touching side's colour fits, it snaps next to that tile; otherwise it
' goes back to triangle23_1's position. Three placements are tried in turn, each only if the
' earlier ones found nothing: to the right of a placed tile, to its left, and 53 pixels below it.
' After a snap, exact-position scans look for more touching tiles, an overlap scan rejects a slot
' already taken by an even-numbered tile, and a calculseul form opens with one exercise per
' matched side. The shared fields trg/trd/trh, couleur, chiffre*, operation and the helpers
' couleur_triangle and chiffrage carry the state between these steps.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse-button release over triangle23_4. Each rejection exits at once, before
    ''' any exercise form is built. The three strategies exclude each other, so at most one
    ''' calculseul form opens per release, and compteurtriangle only grows when a snap survived
    ''' every check.
    ''' </summary>
    Private Sub triangle23_4_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle23_4.MouseUpEvent
        ' Button 2 hides this tile and shows triangle23_5 in its place. The placement checks below
        ' do not run.
        If e.button = 2 Then
            triangle23_4.Visible = False
            triangle23_5.Visible = True
            triangle23_5.BringToFront()
            Exit Sub
        End If

        ' Only a left-button release clears _mouseDown. Any other button except 2 still runs the
        ' placement logic below and leaves _mouseDown as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' All nine flags restart at 0 on each release. trg1, trg2 and trg3 record which snapping
        ' strategy succeeded. The matching trd and trh record whether the second and third
        ' touching tile was found for that strategy.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are this tile's own side values, used as operands in the exercises. chiffre1g
        ' pairs with a tile touching its left edge, chiffre1d with one touching its right edge,
        ' and chiffre1h with the tile 53 pixels away vertically.
        chiffre1g = 8
        chiffre1d = 7
        chiffre1h = 3

        '---------------------------------------triangle de droite---------------------------------------------------------------
        For a = 1 To 61 Step 1
            ' Only controls with odd suffixes (_1, _3, _5) are candidate neighbours. Names from
            ' triangle1_1 to triangle61_5 are built and compared with every control in Panel1, so
            ' the panel is walked 61 × 3 times.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    ' A disabled control counts as a tile already fixed in place; a snap below
                    ' disables triangle23_4 the same way. The tile's Top must also be above
                    ' socle1.Top minus triangle1_1's height. For example, if socle1.Top were 500
                    ' and that height 50, a release at Top 450 or lower would skip every
                    ' candidate.
                    If ctrl.Name = triangle Then

                        '----------------------------------triangle de droite changement de position à droite-----------------------

                        If ctrl.Enabled = False And triangle23_4.Top < socle1.Top - triangle1_1.Height Then

                            '-------------------------------------------couleur--------------------------------------

                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 holds "coul", the candidate's suffix and a side letter. Mid
                            ' from position 9 skips the eight letters of "triangle", so
                            ' triangle12_3 gives coul12_3d. The test below reads couleur right
                            ' after this call.
                            couleur_triangle()

                            '------------------------------------------------------------------------------------------
                            If triangle23_4.Top - ctrl.Top <= 10 And triangle23_4.Top - ctrl.Top >= -10 And triangle23_4.Left - (ctrl.Left + 30) <= 10 And triangle23_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' The ±10 test accepts a release near the slot 30 pixels right of
                                ' the candidate. With the candidate at Left 100, Top 200, a
                                ' release at Left 135, Top 195 gives offsets 5 and -5 and snaps to
                                ' Left 130, Top 200. A colour other than 3 or 4 rejects the tile
                                ' and ends the handler, so the other strategies are never tried.
                                If couleur = 3 Or couleur = 4 Then
                                    'chiffrage
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is given the same side name through chiffre, and
                                    ' the value is then read from chiffred. The g and b sides
                                    ' below read chiffreg and chiffreb in the same way.
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping to exact coordinates lets the later neighbour scans
                                    ' use exact equality. The loop keeps going, so later
                                    ' candidates are tested against the snapped position.
                                    triangle23_4.Top = ctrl.Top
                                    triangle23_4.Left = ctrl.Left + 30
                                    ' Disabling the tile makes it a placed tile for the scans of
                                    ' other tiles, and for the overlap scan below.
                                    triangle23_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejected tile goes back to triangle23_1's position.
                                    triangle23_4.Top = triangle23_1.Top
                                    triangle23_4.Left = triangle23_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        '--------------------------------------- triangle de gauche à droite -------------------------------------------
        If trg1 = 1 Then
            ' Runs only after a right-side snap. It looks for a placed tile touching this one's
            ' right edge: Left exactly 30 more and the same Top.
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                If triangle23_4.Left + 30 = ctrl2.Left And triangle23_4.Top = ctrl2.Top Then

                                    ' That tile's left side must be colour 2 or 4. A mismatch
                                    ' undoes the placement: the tile is re-enabled and moved back
                                    ' before any exercise or counter update.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle23_4.Top = triangle23_1.Top
                                        triangle23_4.Left = triangle23_1.Left
                                        triangle23_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'triangle du bas
        If trg1 = 1 Then
            ' Looks for a placed tile exactly 53 pixels above at the same Left; this tile at Top
            ' 253 matches one at Top 200. That tile's bottom side must be colour 1 or 4, and its
            ' value goes to chiffre4b.
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                If triangle23_4.Top - 53 = ctrl3.Top And triangle23_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb

                                        trh1 = 1
                                    Else
                                        triangle23_4.Top = triangle23_1.Top
                                        triangle23_4.Left = triangle23_1.Left
                                        triangle23_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
        End If

        ' Overlap check against even-suffixed tiles (_2, _4, _6). If a placed one sits at exactly
        ' this tile's coordinates, the tile is re-enabled and sent back. The name test leaves out
        ' triangle23_4 itself, which is disabled after a snap and would always match its own
        ' position. This scan runs whether or not the right-side snap happened.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            If triangle23_4.Top = ctrl4.Top And triangle23_4.Left = ctrl4.Left And ctrl4.Name <> "triangle23_4" Then
                                triangle23_4.Enabled = True
                                triangle23_4.Top = triangle23_1.Top
                                triangle23_4.Left = triangle23_1.Left
                                triangle23_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Builds one exercise form for the right-side snap. Row 1 always uses the first neighbour;
        ' rows 2 and 3 are filled only when trd1 or trh1 is set.
        If trg1 = 1 Then

            'calcul gauche à droite
            Dim calcul As New calculseul
            calcul.Show()
            ' operation picks the exercise. 1 is addition in fixed order, 2 subtraction and 4
            ' division with the larger operand first, 3 multiplication in random order. Any other
            ' value leaves row 1's operands and sign unset.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' With chiffre2d 5 and chiffre1g 8, 5 > 8 fails and the row reads 8 - 5. Equal
                ' values take the Else branch, which gives the same row either way.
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
                ' Rnd gives a value in [0,1), so 2 * Rnd() + 1 lies in [1,3) and Int yields 1 or
                ' 2. The operand order is picked with even odds.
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
                ' Division uses the same larger-first ordering as subtraction, so the first
                ' operand is never the smaller one.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If
            ' Row 2 pairs the right-hand tile's left value chiffre3g with this tile's chiffre1d,
            ' using the same per-operation ordering as row 1.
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
            ' Row 3 pairs the value of the tile 53 pixels above with this tile's chiffre1h.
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
            ' A row with no matched tile shows "/" and its result box is disabled.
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
            ' The total box is blanked and disabled only when both optional rows are missing.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.text = "/"
                calcul.total.enabled = false
            End If

            ' When chiffremultiple is 1, the m labels of each filled row get nombrechiffre
            ' followed by " x". Row 1's labels are always set; rows 2 and 3 only when their tile
            ' was matched.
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

        '-------------------------------------------triangle de droite à gauche-----------------------------------------------
        If trg1 = 0 Then
            '-------------------------------------------triangle de droite de gauche à droite-------------------------------------
            For a = 1 To 61 Step 1
                ' Second strategy, tried only when no right-side snap happened: the slot 30 pixels
                ' left of a placed tile. The test reads that tile's left side, which must be
                ' colour 2 or 4.
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            '----------------------------------triangle de droitechangement de position à droite-----------------------

                            If ctrl.Enabled = False And triangle23_4.Top < socle1.Top - triangle1_1.Height Then
                                'chiffrage
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                '------------------------------------------------------------------------------------------
                                If triangle23_4.Top - ctrl.Top <= 10 And triangle23_4.Top - ctrl.Top >= -10 And triangle23_4.Left - (ctrl.Left - 30) <= 10 And triangle23_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' With the candidate at Left 100, Top 200, a release at Left
                                    ' 75, Top 205 gives offsets 75 - 70 = 5 and 205 - 200 = 5. The
                                    ' tile snaps to Left 70, Top 200.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle23_4.Top = ctrl.Top
                                        triangle23_4.Left = ctrl.Left - 30
                                        triangle23_4.Enabled = False
                                        ' trg2 keeps the third strategy and the final fallback
                                        ' from running for this release.
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        triangle23_4.Top = triangle23_1.Top
                                        triangle23_4.Left = triangle23_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            '---------------------------------------triangle au milieu de droite au gauche----------------------------------------

            If trg2 = 1 Then
                ' Looks for a placed tile exactly 30 pixels further left of the snapped tile. Its
                ' right side must be colour 3 or 4, and a mismatch re-enables and returns the
                ' tile.
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()


                                    If triangle23_4.Left - 30 = ctrl2.Left And triangle23_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle23_4.Top = triangle23_1.Top
                                            triangle23_4.Left = triangle23_1.Left
                                            triangle23_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            '---------------------------------------triangle du bas à gauchee------------------------------------------------------

            If trg2 = 1 Then
                ' Same 53-pixel-above test as in the first strategy. The value again lands in
                ' chiffre4b, so row 3 reads the same field for both strategies.
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle23_4.Top - 53 = ctrl3.Top And triangle23_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle23_4.Top = triangle23_1.Top
                                            triangle23_4.Left = triangle23_1.Left
                                            triangle23_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap rejection, now against the position from the left-side snap. It runs
            ' whenever trg1 is 0, even when nothing snapped.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle23_4.Top = ctrl4.Top And triangle23_4.Left = ctrl4.Left And ctrl4.Name <> "triangle23_4" Then
                                    triangle23_4.Enabled = True
                                    triangle23_4.Top = triangle23_1.Top
                                    triangle23_4.Left = triangle23_1.Left
                                    triangle23_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next

            Next

            ' Rows for the left-side snap. The first tile's left value goes with chiffre1d, the
            ' right value of the tile further left with chiffre1g, and the tile above with
            ' chiffre1h.
            If trg2 = 1 Then
                'calcul  de droite à gauche
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre2g 9 and chiffre1d 7, 9 > 7 holds and the row reads 9 - 7 or 9 :
                    ' 7, depending on operation.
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

                ' Rows 2 and 3 are blanked independently, following trd2 and trh2.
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

                ' The m labels follow the same rule as the first strategy, keyed on trd2 and trh2.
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

            '--------------------------------------------------triangle de droite dessous & changement de position-de gauche à droite-----------------------------------------------

            If trg1 = 0 And trg2 = 0 Then
                ' Third strategy, tried only when neither side snap happened: the slot 53 pixels
                ' below a placed tile. That tile's bottom side must be colour 1 or 4.
                For a = 1 To 61 Step 1
                    For b = 1 To 5 Step 2
                        triangle = "triangle" & a & "_" & b
                        For Each ctrl In Panel1.Controls
                            If ctrl.Name = triangle Then

                                '----------------------------------triangle de droitechangement de position à droite-----------------------

                                If ctrl.Enabled = False And triangle23_4.Top < socle1.Top - triangle1_1.Height Then

                                    couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                    couleur_triangle()
                                    ' With the candidate at Top 100, Left 40, a release at Top
                                    ' 158, Left 45 gives offsets 158 - 100 - 53 = 5 and 45 - 40 =
                                    ' 5. The tile snaps to Top 153, Left 40.
                                    If triangle23_4.Top - ctrl.Top - 53 <= 10 And triangle23_4.Top - ctrl.Top - 53 >= -10 And triangle23_4.Left - ctrl.Left <= 10 And triangle23_4.Left - ctrl.Left >= -10 Then
                                        If couleur = 1 Or couleur = 4 Then
                                            'chiffrage
                                            chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                            chiffrage()
                                            chiffre2b = chiffreb

                                            triangle23_4.Top = ctrl.Top + 53
                                            triangle23_4.Left = ctrl.Left
                                            triangle23_4.Enabled = False
                                            ' A wrong colour in range still ends the handler at
                                            ' once, like the other strategies.
                                            trg3 = 1
                                        Else
                                            triangle23_4.Top = triangle23_1.Top
                                            triangle23_4.Left = triangle23_1.Left
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
                '—-------------------------triangle de droite au dessus---------------------------------------
                If trg3 = 1 Then
                    ' With the tile now below its first neighbour, this scan looks for a placed
                    ' tile 30 pixels to its left. That tile's right side must be colour 3 or 4,
                    ' and its value goes to chiffre3d.
                    For c = 1 To 61 Step 1
                        For d = 1 To 5 Step 2
                            triangle2 = "triangle" & c & "_" & d
                            For Each ctrl2 In Panel1.Controls
                                If ctrl2.Name = triangle2 Then
                                    If ctrl2.Enabled = False Then
                                        couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                        couleur_triangle()
                                        If triangle23_4.Left - 30 = ctrl2.Left And triangle23_4.Top = ctrl2.Top Then
                                            If couleur = 3 Or couleur = 4 Then
                                                chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                                chiffrage()
                                                chiffre3d = chiffred
                                                trd3 = 1
                                            Else
                                                triangle23_4.Top = triangle23_1.Top
                                                triangle23_4.Left = triangle23_1.Left
                                                triangle23_4.Enabled = True
                                                Exit Sub

                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    Next
                End If
                'triangle du dessus à gauche

                If trg3 = 1 Then
                    ' Then looks for a placed tile 30 pixels to the right. That tile's left side
                    ' must be colour 2 or 4, and its value goes to chiffre4g.
                    For f = 1 To 61 Step 1
                        For g = 1 To 5 Step 2
                            triangle3 = "triangle" & f & "_" & g
                            For Each ctrl3 In Panel1.Controls
                                If ctrl3.Name = triangle3 Then
                                    If ctrl3.Enabled = False Then
                                        couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                        couleur_triangle()

                                        If triangle23_4.Left + 30 = ctrl3.Left And triangle23_4.Top = ctrl3.Top Then
                                            If couleur = 2 Or couleur = 4 Then
                                                chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                                chiffrage()
                                                chiffre4g = chiffreg
                                                trh3 = 1
                                            Else
                                                triangle23_4.Top = triangle23_1.Top
                                                triangle23_4.Left = triangle23_1.Left
                                                triangle23_4.Enabled = True
                                                Exit Sub
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        Next
                    Next
                End If
                ' This overlap rejection runs only inside the third strategy's block. The second
                ' strategy's overlap scan has already run for the same release.
                For h = 1 To 61 Step 1
                    For i = 2 To 6 Step 2
                        triangle4 = "triangle" & h & "_" & i
                        For Each ctrl4 In Panel1.Controls
                            If ctrl4.Name = triangle4 Then
                                If ctrl4.Enabled = False Then
                                    If triangle23_4.Top = ctrl4.Top And triangle23_4.Left = ctrl4.Left And ctrl4.Name <> "triangle23_4" Then
                                        triangle23_4.Enabled = True
                                        triangle23_4.Top = triangle23_1.Top
                                        triangle23_4.Left = triangle23_1.Left
                                        triangle23_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next

            End If

            '-------------------------------------calcul-------------------------------------------------------------
            'calcul de droite à gauche
            If trg3 = 1 Then
                ' Rows for the downward snap. The upper tile's bottom value goes with chiffre1h,
                ' the left tile's right value with chiffre1g, and the right tile's left value with
                ' chiffre1d.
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
                    ' Same even-odds operand order as the other multiplication rows.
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
                ' Row 3 here uses chiffre4g, not chiffre4b, because the third touching tile sits
                ' beside this one rather than above.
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

                ' Rows 2 and 3 are blanked independently, following trd3 and trh3. The total is
                ' blanked only when both are missing.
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
        ' Reached only when no check above exited early. With no snap at all, the tile goes back
        ' to triangle23_1's position; nothing in this release disabled it.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle23_4.Top = triangle23_1.Top
            triangle23_4.Left = triangle23_1.Left
        End If
        ' compteurtriangle grows by one per release that ends in a snap and is shown in compteur.
        ' Rejected releases exit earlier and never reach this.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
