' Handles the release of the draggable puzzle piece triangle52_2 on Panel1. It tries to snap the
' piece beside an already placed odd-numbered piece in three ways, tried in order: to its right,
' to its left, then below it. It accepts the snap only if the edge colour read through
' couleur_triangle allows it. It then looks for further placed neighbours and reads each shared
' edge's number through chiffrage. On success it opens a calculseul form holding up to three
' mental-arithmetic pairs, each one a neighbour's edge number and this piece's fixed edge number.
' Pieces are marked as placed by being disabled, and the flags and numbers are class fields shared
' with the rest of jeua2.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Every exit path returns the piece either to triangle52_1's position or to its snapped
    ''' position. Only a run that reaches the end, with at least one attachment, adds to
    ''' compteurtriangle.
    ''' </summary>
    Private Sub triangle52_2_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle52_2.MouseUpEvent

        'contrôle de la droite
        If e.button = 2 Then
            ' Right click (button 2) hides this piece, shows triangle52_3 and brings it to the
            ' front. The handler leaves here, so the snap scans below do not run for triangle52_2.
            triangle52_2.Visible = False
            triangle52_3.Visible = True
            triangle52_3.BringToFront()
            Exit Sub
        End If

        ' Button 1 ends the drag by clearing the shared _mouseDown flag. Any other button value
        ' leaves that flag untouched but still runs the snap logic below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' INITIALISATION
        ' --------------
        trg1 = 0 : trd1 = 0 : trh1 = 0
        ' These flags are reset on every release. trg1, trg2 and trg3 record which of the three
        ' anchoring attempts succeeded. The trd and trh flags record extra neighbours found after
        ' that anchor, and they later decide which rows of the calculseul form are filled or
        ' blanked.
        trg2 = 0 : trd2 = 0 : trh2 = 0
        trg3 = 0 : trd3 = 0 : trh3 = 0


        ' These are this piece's own edge numbers: g is 6, d is 4 and h is 2. Each one is paired
        ' with the number read from the touching edge of a neighbour in the arithmetic set up
        ' further down.
        chiffre1g = 6 : chiffre1d = 4 : chiffre1h = 2

        ' Only odd suffixes (1, 3 and 5) are scanned for names triangle1_1 to triangle61_5, so
        ' this piece (suffix 2) can never be its own anchor. Each built name costs a full pass
        ' over Panel1.Controls, so this is 183 passes per attempt.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed anchors. The piece must also sit
                        ' higher than one piece height above socle1. For example, with socle1.Top
                        ' 500 and triangle1_1.Height 50, the piece's Top must be under 450, or
                        ' nothing snaps.
                        If ctrl.Enabled = False And triangle52_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", and
                            ' length 12 covers any suffix. For example, "triangle17_3" yields
                            ' "coul17_3d", the key for that anchor's d edge.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur1 must be assigned before this call, because couleur is
                            ' tested right after it. Reordering these two lines would test a
                            ' colour left over from an earlier control.
                            couleur_triangle()
                            ' The drop is accepted within 10 pixels either way of the spot 30
                            ' pixels right of the anchor. For example, an anchor at Left 200 and
                            ' Top 100 with the piece dropped at Left 236 and Top 95 gives 6 and
                            ' -5, so it matches.
                            If triangle52_2.Top - ctrl.Top <= 10 And triangle52_2.Top - ctrl.Top >= -10 And triangle52_2.Left - (ctrl.Left + 30) <= 10 And triangle52_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour values 1 or 4 let this piece sit to the right of the
                                ' anchor. Any other value inside the snap window rejects the drop
                                ' at once, even if a later anchor would have matched.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    ' chiffrage is fed through the chiffre field rather than a
                                    ' parameter, so chiffre must be set first. Its result is then
                                    ' copied out of chiffred into chiffre2d for the first
                                    ' arithmetic row.
                                    chiffre2d = chiffred

                                    ' Snapping puts the piece exactly on the grid, which lets the
                                    ' neighbour scans below use exact equality. Disabling it marks
                                    ' it as placed for other pieces' scans. The loop keeps going,
                                    ' so a later matching anchor overwrites these values.
                                    triangle52_2.Top = ctrl.Top
                                    triangle52_2.Left = ctrl.Left + 30
                                    triangle52_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A rejected drop sends the piece back to triangle52_1's
                                    ' position. Leaving here skips every later step, including the
                                    ' counter update.
                                    triangle52_2.Top = triangle52_1.Top
                                    triangle52_2.Left = triangle52_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next
        Next

        ' ---- TR dessous ---

        If trg1 = 1 Then 'd'abord on vérifie que le triangle de gauche est là
            ' With the piece snapped, this looks for a placed odd piece touching its right side.
            ' That neighbour's g edge faces this piece's d edge.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is used because placed pieces sit on the snapped
                                ' grid. For example, if this piece ended at Left 230 and Top 100,
                                ' only a placed piece at Left 260 and Top 100 qualifies.
                                If triangle52_2.Left + 30 = ctrl2.Left And triangle52_2.Top = ctrl2.Top Then
                                    ' A matching neighbour with colour 3 or 4 is accepted and
                                    ' gives chiffre3g for row two. Any other colour undoes the
                                    ' whole placement.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1
                                    Else
                                        ' Here Enabled must be restored, unlike in the first
                                        ' reject. The piece was disabled when it snapped, and
                                        ' leaving it disabled would make it look placed to the
                                        ' other pieces' scans.
                                        triangle52_2.Top = triangle52_1.Top
                                        triangle52_2.Left = triangle52_1.Left
                                        triangle52_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next
            Next
        End If

        ' --- TR à gauche ---

        If trg1 = 1 Then
            ' This scan looks for a placed odd piece 53 pixels higher in the same column, read
            ' with its b key.
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle52_2.Top - 53 = ctrl3.Top And triangle52_2.Left = ctrl3.Left Then
                                    ' Every colour from 1 to 4 is accepted here, so only a value
                                    ' outside that range sends the piece back.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b feeds row three of the form, paired with
                                        ' chiffre1h.
                                        chiffre4b = chiffreb

                                        trh1 = 1
                                    Else
                                        triangle52_2.Top = triangle52_1.Top
                                        triangle52_2.Left = triangle52_1.Left
                                        triangle52_2.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl3
                Next
            Next
        End If

        ' -------------------------------------------
        ' Supprimer les triangles sans cible
        ' -------------------------------------------

        For h = 1 To 61 Step 1
            ' Only even suffixes (2, 4 and 6) are scanned here, the family this piece belongs to.
            ' If another placed even piece already sits on exactly this spot, the drop is undone.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test stops the piece from matching itself, since it is now
                            ' disabled and has the same coordinates. Leaving here skips the form
                            ' and the counter, even though the trg and trd flags were already set.
                            If triangle52_2.Top = ctrl4.Top And triangle52_2.Left = ctrl4.Left And ctrl4.Name <> "triangle52_2" Then
                                triangle52_2.Enabled = True
                                triangle52_2.Top = triangle52_1.Top
                                triangle52_2.Left = triangle52_1.Left
                                triangle52_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' -------------------------------------------
        '          LE CALCUL MENTAL
        ' -------------------------------------------

        If trg1 = 1 Then
            ' A new calculseul form is created and shown for each successful placement. Its fields
            ' are filled only after Show, so it appears first and is populated straight away.
            Dim calcul = New calculseul
            calcul.Show()

            ' --- TRIANGLE A GAUCHE ---

            ' + 
            If operation = 1 Then
                ' Addition puts the anchor's d number first and this piece's g value (6) second.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"

                ' - 
            ElseIf operation = 2 Then
                ' For subtraction, the larger value is written first so the difference is never
                ' negative. For example, with chiffre2d 3 and chiffre1g 6 the row reads 6 - 3.
                ' When the two are equal, the Else branch gives the same pair.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"

                ' x
            ElseIf operation = 3 Then

                Dim min As Integer = 1
                Dim max As Integer = 2

                Randomize()

                ' Rnd returns a value in [0, 1), so 2 * Rnd + 1 truncates to 1 or 2. For example,
                ' Rnd 0.7 gives Int(2.4) = 2. That picks which operand comes first, since the
                ' order does not change a product.
                mul = Int((max * Rnd()) + min)

                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "x"

                ' :
            ElseIf operation = 4 Then
                ' Division also puts the larger value first, so the quotient is at least 1. For
                ' example, 6 and 3 give 6 : 3.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            ' --- TRIANGLE DE DROITE ---

            If trd1 = 1 Then

                ' + 
                If operation = 1 Then
                    ' Row two pairs the right neighbour's g number with this piece's d value (4),
                    ' and is filled only when that neighbour was found.
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"

                    ' - 
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If
                    calcul.signe2.Text = "-"

                    ' x
                ElseIf operation = 3 Then

                    Dim min As Integer = 1
                    Dim max As Integer = 2

                    Randomize()

                    mul = Int((max * Rnd()) + min)

                    If mul = 1 Then
                        calcul.chiffre3.Text = chiffre3g
                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d
                        calcul.chiffre4.Text = chiffre3g
                    End If

                    calcul.signe2.Text = "x"

                    ' :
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

            ' --- TRIANGLE DU DESSOUS ---

            If trh1 = 1 Then

                ' + 
                If operation = 1 Then
                    ' Row three pairs the upper neighbour's b number with this piece's h value
                    ' (2).
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"

                    ' - 
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If
                    calcul.signe3.Text = "-"

                    ' x
                ElseIf operation = 3 Then

                    Dim min As Integer = 1
                    Dim max As Integer = 2

                    Randomize()

                    mul = Int((max * Rnd()) + min)

                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                    Else
                        calcul.chiffre5.Text = chiffre1h
                        calcul.chiffre6.Text = chiffre4b
                    End If

                    calcul.signe3.Text = "x"

                    ' :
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

            ' A missing right neighbour turns row two into "/" placeholders and disables its
            ' answer box, so nothing can be entered there.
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

            ' With only row one in use, the total box is blanked and disabled too, because there
            ' is nothing to add up.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each active row gets a prefix label built from
            ' nombrechiffre. Rows blanked above get no label.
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


        '  ---------------------
        '  TRIANGLE DE DROITE
        '  ---------------------


        If trg1 = 0 Then

            ' The second attempt runs only when the first did not anchor. It mirrors the first,
            ' placing the piece 30 pixels to the left of a placed odd piece whose g edge faces
            ' this piece.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle52_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The window is centred 30 pixels left of the anchor. For example,
                                ' an anchor at Left 200 gives a target of 170, and a drop at Left
                                ' 162 gives -8, which is accepted.
                                If triangle52_2.Top - ctrl.Top <= 10 And triangle52_2.Top - ctrl.Top >= -10 And triangle52_2.Left - (ctrl.Left - 30) <= 10 And triangle52_2.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The anchor's g number goes into chiffre2g for row one.
                                        chiffre2g = chiffreg

                                        triangle52_2.Top = ctrl.Top
                                        triangle52_2.Left = ctrl.Left - 30
                                        triangle52_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path, letting other code in
                                        ' the class tell that the piece was anchored on its
                                        ' left-hand side.
                                        gauche = 1
                                    Else
                                        triangle52_2.Top = triangle52_1.Top
                                        triangle52_2.Left = triangle52_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next
            Next

            ' ---- TR à côté ---

            If trg2 = 1 Then 'd'abord on vérifie que le triangle de gauche est là
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Once anchored, this looks for a placed piece exactly 30
                                    ' pixels to the left on the same row. That piece's d edge
                                    ' faces this piece's g edge, and colour 1 or 4 is required.
                                    If triangle52_2.Left - 30 = ctrl2.Left And triangle52_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle52_2.Top = triangle52_1.Top
                                            triangle52_2.Left = triangle52_1.Left
                                            triangle52_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next
                Next
            End If

            ' ----- TR au-dessous ----

            If trg2 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    ' This is the same upper-neighbour test as in the first
                                    ' attempt: 53 pixels higher, same Left, any colour from 1 to
                                    ' 4.
                                    If triangle52_2.Top - 53 = ctrl3.Top And triangle52_2.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else
                                            triangle52_2.Top = triangle52_1.Top
                                            triangle52_2.Left = triangle52_1.Left
                                            triangle52_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next
                Next
            End If

            '------------
            'SUPPRIMER LES TRIANGLES SANS CIBLE
            '------------

            For h = 1 To 61 Step 1
                ' This repeats the overlap guard. A placed even piece on the same spot sends this
                ' one back and skips the form and the counter.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle52_2.Top = ctrl4.Top And triangle52_2.Left = ctrl4.Left And ctrl4.Name <> "triangle52_2" Then
                                    triangle52_2.Enabled = True
                                    triangle52_2.Top = triangle52_1.Top
                                    triangle52_2.Left = triangle52_1.Left
                                    triangle52_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '-----------
            'LE CALCUL MENTAL
            '-----------

            If trg2 = 1 Then
                ' For this anchor the rows are mirrored. Row one pairs chiffre2g with this piece's
                ' d value (4), and row two pairs chiffre3d with its g value (6).
                Dim calcul2 = New calculseul
                calcul2.Show()

                '-----
                'TR A GAUCHE
                '-----

                '+ 
                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"

                    '- 
                ElseIf operation = 2 Then
                    ' As in the first form, subtraction and division write the larger operand
                    ' first, and equal values produce the same pair either way.
                    If chiffre2g > chiffre1d Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"

                    'x
                ElseIf operation = 3 Then

                    Dim min As Integer = 1
                    Dim max As Integer = 2

                    Randomize()

                    ' This draws 1 or 2 again to randomise the operand order for the product.
                    mul = Int((max * Rnd()) + min)

                    If mul = 1 Then
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If

                    calcul2.signe1.Text = "x"

                    ':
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

                '-----
                'TR A DROITE
                '-----
                If trd2 = 1 Then
                    '+ 
                    If operation = 1 Then
                        ' Row two is filled only when the left neighbour was found (trd2 is 1).
                        calcul2.chiffre3.Text = chiffre3d
                        calcul2.chiffre4.Text = chiffre1g
                        calcul2.signe2.Text = "+"

                        '- 
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"

                        'x
                    ElseIf operation = 3 Then

                        Dim min As Integer = 1
                        Dim max As Integer = 2

                        Randomize()

                        mul = Int((max * Rnd()) + min)

                        If mul = 1 Then
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If

                        calcul2.signe2.Text = "x"

                        ':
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

                '-----
                'TR EN DESSOUS
                '-----
                If trh2 = 1 Then
                    '+ 
                    If operation = 1 Then
                        ' Row three reuses chiffre4b and chiffre1h, the same fields the first
                        ' attempt uses for its upper neighbour.
                        calcul2.chiffre5.Text = chiffre4b
                        calcul2.chiffre6.Text = chiffre1h
                        calcul2.signe3.Text = "+"

                        '- 
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If
                        calcul2.signe3.Text = "-"

                        'x
                    ElseIf operation = 3 Then

                        Dim min As Integer = 1
                        Dim max As Integer = 2

                        Randomize()

                        mul = Int((max * Rnd()) + min)

                        If mul = 1 Then
                            calcul2.chiffre5.Text = chiffre4b
                            calcul2.chiffre6.Text = chiffre1h
                        Else
                            calcul2.chiffre5.Text = chiffre1h
                            calcul2.chiffre6.Text = chiffre4b
                        End If

                        calcul2.signe3.Text = "x"

                        ':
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

                ' Rows for neighbours that were not found are blanked and their answer boxes
                ' disabled. If both are missing, the total is also disabled.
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

                ' The multiplier prefix follows the same rule: rows one and two-or-three get it
                ' only when they are active.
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

        '------
        'LE TRIANGLE DU DESSOUS
        '------

        If trg1 = 0 And trg2 = 0 Then

            ' The third attempt runs only when both side attachments failed. It places the piece
            ' 53 pixels below a placed odd piece, matched through that piece's b edge.
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle52_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The window is centred 53 pixels below the anchor. For example,
                                ' an anchor at Top 100 and Left 200 with a drop at Top 160 and
                                ' Left 195 gives 7 and -5, so the piece snaps to Top 153, Left
                                ' 200.
                                If triangle52_2.Top - ctrl.Top - 53 <= 10 And triangle52_2.Top - ctrl.Top - 53 >= -10 And triangle52_2.Left - ctrl.Left <= 10 And triangle52_2.Left - ctrl.Left >= -10 Then
                                    ' Any colour from 1 to 4 is accepted for this vertical
                                    ' contact. Another value inside the window sends the piece
                                    ' back without re-enabling it, since it has not been disabled
                                    ' yet.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb

                                        ' Snapping to exactly 53 below the anchor keeps the piece
                                        ' on the grid that the neighbour scans compare against.
                                        triangle52_2.Top = ctrl.Top + 53
                                        triangle52_2.Left = ctrl.Left
                                        triangle52_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle52_2.Top = triangle52_1.Top
                                        triangle52_2.Left = triangle52_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next
            Next

            ' --- TR à côté ---

            If trg3 = 1 Then 'd'abord on vérifie que le triangle de du dessous est là
                ' This looks for a placed piece exactly 30 pixels to the left on the new row,
                ' whose d edge must have colour 1 or 4. Its number becomes chiffre3d for row two.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle52_2.Left - 30 = ctrl2.Left And triangle52_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle52_2.Top = triangle52_1.Top
                                            triangle52_2.Left = triangle52_1.Left
                                            triangle52_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next
                Next
            End If

            ' --- TR au-dessous ---
            If trg3 = 1 Then
                ' This looks for a placed odd piece exactly 30 pixels to the right on the same
                ' row, keyed on its g edge. Colours 3 or 4 are accepted and anything else sends
                ' the piece back.
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle52_2.Left + 30 = ctrl3.Left And triangle52_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg

                                            trd3 = 1
                                        Else
                                            triangle52_2.Top = triangle52_1.Top
                                            triangle52_2.Left = triangle52_1.Left
                                            triangle52_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next
                Next
            End If

            '------------
            'SUPPRIMER LES TRIANGLES SANS CIBLE
            '------------

            For h = 1 To 61 Step 1
                ' This is the same overlap guard with the even-numbered pieces as after the other
                ' two attempts.
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle52_2.Top = ctrl4.Top And triangle52_2.Left = ctrl4.Left And ctrl4.Name <> "triangle52_2" Then
                                    triangle52_2.Enabled = True
                                    triangle52_2.Top = triangle52_1.Top
                                    triangle52_2.Left = triangle52_1.Left
                                    triangle52_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            '-----------
            'LE CALCUL MENTAL
            '-----------

            If trg3 = 1 Then
                ' Row one of this form pairs the upper anchor's b number, chiffre2b, with this
                ' piece's h value (2).
                Dim calcul3 = New calculseul
                calcul3.Show()

                '-----
                'TR A GAUCHE
                '-----

                '+ 
                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2b
                    calcul3.chiffre2.Text = chiffre1h
                    calcul3.signe1.Text = "+"

                    '- 
                ElseIf operation = 2 Then
                    ' Again the larger operand comes first for subtraction, so for example
                    ' chiffre2b 5 and chiffre1h 2 give 5 - 2.
                    If chiffre2b > chiffre1h Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If
                    calcul3.signe1.Text = "-"

                    'x
                ElseIf operation = 3 Then

                    Dim min As Integer = 1
                    Dim max As Integer = 2

                    Randomize()

                    mul = Int((max * Rnd()) + min)

                    If mul = 1 Then
                        calcul3.chiffre1.Text = chiffre2b
                        calcul3.chiffre2.Text = chiffre1h
                    Else
                        calcul3.chiffre1.Text = chiffre1h
                        calcul3.chiffre2.Text = chiffre2b
                    End If

                    calcul3.signe1.Text = "x"

                    ':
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

                '-----
                'TR A DROITE
                '-----

                If trd3 = 1 Then
                    '+ 
                    If operation = 1 Then
                        ' Row two pairs the left neighbour's d number with this piece's g value
                        ' (6), and is filled only when trd3 is 1.
                        calcul3.chiffre3.Text = chiffre3d
                        calcul3.chiffre4.Text = chiffre1g
                        calcul3.signe2.Text = "+"

                        '- 
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"

                        'x
                    ElseIf operation = 3 Then

                        Dim min As Integer = 1
                        Dim max As Integer = 2

                        Randomize()

                        mul = Int((max * Rnd()) + min)

                        If mul = 1 Then
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If

                        calcul3.signe2.Text = "x"

                        ':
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

                '-----
                'TR EN DESSOUS
                '-----

                If trh3 = 1 Then
                    '+ 
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4g
                        calcul3.chiffre6.Text = chiffre1d
                        calcul3.signe3.Text = "+"

                        '- 
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If
                        calcul3.signe3.Text = "-"

                        'x
                    ElseIf operation = 3 Then

                        Dim min As Integer = 1
                        Dim max As Integer = 2

                        Randomize()

                        mul = Int((max * Rnd()) + min)

                        If mul = 1 Then
                            calcul3.chiffre5.Text = chiffre4g
                            calcul3.chiffre6.Text = chiffre1d
                        Else
                            calcul3.chiffre5.Text = chiffre1d
                            calcul3.chiffre6.Text = chiffre4g
                        End If

                        calcul3.signe3.Text = "x"

                        ':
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

                ' Blanking follows the same flags as the other forms. Each row without a neighbour
                ' shows "/" and has its answer box disabled.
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

                ' The nombrechiffre prefix labels are written only for rows that are active for
                ' this anchor.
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


        ' --- Retour ---

        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            ' When none of the three attempts anchored the piece, it goes back to triangle52_1's
            ' position. A drop left outside every snap window therefore never stays where it was
            ' released.
            triangle52_2.Top = triangle52_1.Top
            triangle52_2.Left = triangle52_1.Left
        End If

        ' Only a run that anchored the piece and passed the overlap guard gets here with a flag
        ' set. It adds one to compteurtriangle and shows the new count in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub


End Class
