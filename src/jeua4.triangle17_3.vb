' Handles the release of the tile triangle17_3 on Panel1. A right release swaps it for
' triangle17_4; any other release tries to fit the tile against pieces already placed. It tries
' three placements in a fixed order: to the right of a placed even-indexed piece, then to its
' left, then directly above it, and each later attempt runs only when the earlier ones matched
' nothing. Every check goes through form fields shared with couleur_triangle and chiffrage: a
' "coul…" key is written, the routine is called, and couleur or chiffreg/chiffred/chiffreh is read
' back. The resulting flags decide which rows of a new calculseul form get operands; a colour
' mismatch or an overlap sends the tile back onto triangle17_2's position.
Imports System.Runtime.InteropServices

Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over triangle17_3, and e.button tells which button was let go.
    ''' Everything the handler decides is kept in form-level fields rather than locals, so other
    ''' routines of the form can read the outcome of a drop after it returns.
    ''' </summary>
    Private Sub triangle17_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle17_3.MouseUpEvent
        'si on clique droit, alors le triangle 17_3 est invisible et le triangle 17_4 apparait
        If e.button = 2 Then

            ' The swap happens in place: triangle17_4 is shown wherever it already sits.
            ' BringToFront raises it in Panel1's z-order so it is drawn over any picture it
            ' overlaps.
            triangle17_3.Visible = False
            triangle17_4.Visible = True
            triangle17_4.BringToFront()
            ' Leaving here keeps a right release from running any of the placement, counter or
            ' calculseul logic below.
            Exit Sub
        End If
        ' Only a left release clears _mouseDown. The placement checks below run for any button but
        ' the right one, which just swapped the tile.
        If e.button = 1 Then

            _mouseDown = False

        End If

        'là je cherche à savoir s'il y a une creche à côté
        trg1 = 0
        ' All nine contact flags are cleared on every release so that matches from an earlier drop
        ' cannot feed into this one. Each placement attempt owns one group of three flags: trg for
        ' the main contact, trd for a side contact and trh for the contact below.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        'gauche
        chiffre1g = 2
        'droite
        chiffre1d = 4
        'bas
        chiffre1b = 5


        ' chiffre1g, chiffre1d and chiffre1b, set just above, are this tile's fixed numbers 2, 4
        ' and 5. Each one becomes the second operand of the row built for the contact on the
        ' matching side. The scan walks the names triangle1_2 up to triangle61_6, even second
        ' index only, which is 183 names. For each name it goes through the whole of
        ' Panel1.Controls, so the cost grows with both counts.
        For a = 1 To 61 Step 1
            For b = 2 To 6 Step 2

                ' For example, a = 12 and b = 4 give "triangle12_4". Controls are found by
                ' comparing this string with ctrl.Name.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' Enabled = False is how this handler marks a piece that has been snapped
                        ' into place, so only such pieces are candidates. The Top test also
                        ' requires the candidate to sit at least one tile height,
                        ' triangle1_1.Height, above socle1's top edge.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight-letter "triangle" prefix. So
                            ' "triangle12_4" gives the key "coul12_4d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur is read straight after this call, so couleur1 has to be set
                            ' before it, as the line above does.
                            Call couleur_triangle()
                            ' The tile counts as touching when it lies within 10 pixels on each
                            ' axis of the spot 30 pixels right of the candidate. Example:
                            ' candidate at Left 100, Top 200 and tile at Left 135, Top 195 give
                            ' differences of 5 and -5, so it matches.
                            If ((triangle17_3.Top - ctrl.Top) <= 10 And (triangle17_3.Top - ctrl.Top) >= -10) And ((triangle17_3.Left - (ctrl.Left + 30)) <= 10 And (triangle17_3.Left - (ctrl.Left + 30)) >= -10) Then
                                ' Colour 4 is accepted in every side check of this handler, while
                                ' 1, 2 and 3 are each accepted on one side only.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre gets the same key as couleur1. chiffrage's answer is
                                    ' then taken from chiffred and saved in chiffre2d, because
                                    ' later calls reuse chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred

                                    ' Snapping to exact coordinates matters because the neighbour
                                    ' checks that follow compare positions with strict equality.
                                    ' Disabling the tile then makes it count as a placed piece.
                                    triangle17_3.Top = ctrl.Top
                                    triangle17_3.Left = ctrl.Left + 30
                                    triangle17_3.Enabled = False

                                    ' The loop is not left on a match, so a later candidate that
                                    ' also lies within range can snap the tile again and overwrite
                                    ' chiffre2d.
                                    trg1 = 1
                                Else
                                    ' On a colour mismatch the tile goes back to triangle17_2's
                                    ' position. Exit Sub skips the counter and the calculseul
                                    ' form.
                                    triangle17_3.Top = triangle17_2.Top
                                    triangle17_3.Left = triangle17_2.Left
                                    Exit Sub
                                End If

                            End If
                        End If

                    End If
                Next ctrl
            Next b
        Next a

        ' With the tile snapped, this looks for a placed piece exactly 30 pixels to its right on
        ' the same Top. No tolerance is needed because the snap set exact coordinates.
        If trg1 = 1 Then
            'chaque épaisseur complète
            For c = 1 To 61 Step 1
                'chaque ligne complète de l'épaisseur
                For d = 2 To 6 Step 2


                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                ' The key ends in "g" here, the opposite letter from the "d" used
                                ' for the piece on the tile's left.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If (triangle17_3.Left + 30) = ctrl2.Left And (triangle17_3.Top) = ctrl2.Top Then
                                    ' Colours 2 and 4 pass on this side. The number found is kept
                                    ' in chiffre3g, and trd1 later fills row 2 of the form.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        Call chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1


                                    Else
                                        ' The tile is re-enabled as well as moved back, because
                                        ' the snap above had disabled it.
                                        triangle17_3.Top = triangle17_2.Top
                                        triangle17_3.Left = triangle17_2.Left
                                        triangle17_3.Enabled = True
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If
        ' This looks for a placed piece exactly 53 pixels below the tile at the same Left, using
        ' the "h" key. For example, a tile at Top 200 matches a piece at Top 253.
        If trg1 = 1 Then
            'chaque épaisseur complète
            For f = 1 To 61 Step 1
                'chaque ligne complète de l'épaisseur à partit de 2 vu qu'on est toujours sur des lignes paires
                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()
                                If (triangle17_3.Top + 53) = ctrl3.Top And (triangle17_3.Left) = ctrl3.Left Then
                                    ' Colours 3 and 4 pass for the piece below, and its number is
                                    ' stored in chiffre4h for row 3.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1

                                    Else
                                        triangle17_3.Top = triangle17_2.Top
                                        triangle17_3.Left = triangle17_2.Left
                                        triangle17_3.Enabled = True
                                        Exit Sub
                                    End If


                                End If
                            End If
                        End If
                    Next ctrl3
                Next g
            Next f
        End If

        ' This overlap check runs even when no contact was found. It walks the odd-indexed names
        ' triangle1_1 to triangle61_5, which include triangle17_3 itself; that is why the name
        ' test is needed to keep the tile from matching itself.
        For h = 1 To 61 Step 1
            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' A disabled piece at exactly the same Top and Left means two tiles
                            ' would share one slot. The tile is re-enabled, sent back, and the
                            ' handler exits before any form opens or the counter changes.
                            If (triangle17_3.Top = ctrl4.Top And triangle17_3.Left = ctrl4.Left And ctrl4.Name <> "triangle17_3") Then
                                triangle17_3.Enabled = True
                                triangle17_3.Top = triangle17_2.Top
                                triangle17_3.Left = triangle17_2.Left
                                triangle17_3.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h
        ' The form is shown first and filled afterwards. Row 1 pairs chiffre2d, the number from
        ' the piece on the tile's left, with chiffre1g (2).
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul()
            calculseul1.Show()
            ' operation picks the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any other value
            ' leaves row 1's operands and sign untouched.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger number goes first for subtraction, and for division below. Example:
                ' chiffre2d = 7 shows "7 - 2", while chiffre2d = 1 shows "2 - 1".
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd is in [0, 1), so Int(2 * Rnd + 1)
                ' is 1 or 2, each with about even chance. That randomly swaps the order of the two
                ' factors.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"

            End If
            ' Row 2 is filled only when a piece was found on the right. It pairs that piece's
            ' chiffre3g with this tile's chiffre1d (4), following the same ordering rules as row
            ' 1.
            If trd1 = 1 Then
                If operation = 1 Then

                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"

                End If
            End If
            ' Row 3 comes from the piece below. It pairs chiffre4h with chiffre1b (5).
            If trh1 = 1 Then
                If operation = 1 Then

                    calculseul1.chiffre5.Text = chiffre4h
                    calculseul1.chiffre6.Text = chiffre1b
                    calculseul1.signe3.Text = "+"

                ElseIf operation = 2 Then


                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b

                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = ":"
                End If

            End If
            ' Rows with no contact show "/" in every cell, and their result box is disabled.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            ' The total is blanked only when row 1 is the sole row in use.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each operand in use gets a prefix label of nombrechiffre
            ' followed by " x". For example, nombrechiffre 3 shows "3 x". Row 1's labels are
            ' always set; rows 2 and 3 only when their contact exists.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then

                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"

                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If

            End If

        End If
        ' Second attempt, reached only when no piece was found for the tile to sit right of. This
        ' time the tile is placed 30 pixels to the left of a placed even-indexed piece, with the
        ' same height limit above socle1.
        If trg1 = 0 Then
            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The "g" key is used because the tile sits on the candidate's
                                ' left.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                ' The target spot is (ctrl.Left - 30, ctrl.Top) with 10 pixels of
                                ' slack. Example: candidate at Left 100 and tile at Left 76 give
                                ' 76 - 70 = 6, so it matches.
                                If ((triangle17_3.Top - ctrl.Top <= 10 And (triangle17_3.Top - ctrl.Top) >= -10) And (triangle17_3.Left - (ctrl.Left - 30) <= 10 And (triangle17_3.Left - (ctrl.Left - 30)) >= -10)) Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' The candidate's number goes to chiffre2g, and the tile
                                        ' is snapped and disabled as in the first attempt. gauche
                                        ' is set only on this path.
                                        chiffre2g = chiffreg
                                        triangle17_3.Top = ctrl.Top
                                        triangle17_3.Left = ctrl.Left - 30
                                        triangle17_3.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' Unlike the neighbour checks, this revert does not touch
                                        ' Enabled.
                                        triangle17_3.Top = triangle17_2.Top
                                        triangle17_3.Left = triangle17_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a
            ' This looks for a piece exactly 30 pixels left of the snapped tile, read with the "d"
            ' key; colours 1 and 4 pass. Its number goes to chiffre3d.
            If trg2 = 1 Then
                'chaque épaisseur complète
                For c = 1 To 61 Step 1
                    'chaque ligne complète de l'épaisseur
                    For d = 2 To 6 Step 2


                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()

                                    If (triangle17_3.Left - 30) = ctrl2.Left And (triangle17_3.Top) = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            Call chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            triangle17_3.Top = triangle17_2.Top
                                            triangle17_3.Left = triangle17_2.Left
                                            triangle17_3.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' This check for the piece below is the same as in the first attempt, but it sets
            ' trh2.
            If trg2 = 1 Then
                'chaque épaisseur complète
                For f = 1 To 61 Step 1
                    'chaque ligne complète de l'épaisseur à partit de 2 vu qu'on est toujours sur des lignes paires
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()

                                    If (triangle17_3.Top + 53) = ctrl3.Top And (triangle17_3.Left) = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle17_3.Top = triangle17_2.Top
                                            triangle17_3.Left = triangle17_2.Left
                                            triangle17_3.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If


            ' This overlap check is identical to the one after the first attempt and applies the
            ' same revert and early exit.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If (triangle17_3.Top = ctrl4.Top And triangle17_3.Left = ctrl4.Left And ctrl4.Name <> "triangle17_3") Then
                                    triangle17_3.Enabled = True
                                    triangle17_3.Top = triangle17_2.Top
                                    triangle17_3.Left = triangle17_2.Left
                                    triangle17_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' Row 1 pairs chiffre2g with chiffre1d (4), the tile's number on the side facing the
            ' piece it was dropped against. Row 2 pairs chiffre3d with chiffre1g (2).
            If trg2 = 1 Then

                Dim calculseul2 As New calculseul()
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' Example for subtraction or division: chiffre2g = 9 against 4 shows "9 - 4",
                    ' and chiffre2g = 3 shows "4 - 3".
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If
                ' Row 2 appears only if the left-hand check above matched.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"
                    End If
                End If
                ' Row 3 reuses chiffre4h, set by the below check of this attempt.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b

                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = ":"
                    End If

                End If
                ' Missing rows and the total are blanked in the same way as for the first form.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                ' The prefix labels follow the same rule as in the first form, keyed on trd2 and
                ' trh2.
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then

                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"

                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If
        End If
        ' Third attempt, reached only when neither side placement matched. The tile is placed
        ' directly above a placed even-indexed piece.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1
                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The "h" key is used here, together with colours 3 and 4, for the
                                ' candidate under the tile.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()
                                ' The target is 53 pixels above the candidate with 10 pixels of
                                ' slack on each axis. Example: candidate Top 300 and tile Top 245
                                ' give (245 - 300) + 53 = -2, so it matches.
                                If (((triangle17_3.Top - ctrl.Top) + 53) <= 10 And ((triangle17_3.Top - ctrl.Top) + 53) >= -10) And ((triangle17_3.Left - ctrl.Left) <= 10 And (triangle17_3.Left - ctrl.Left) >= -10) Then
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        ' The candidate's number is kept in chiffre2h, and the
                                        ' tile is snapped to exactly 53 pixels above the candidate
                                        ' and disabled.
                                        chiffre2h = chiffreh
                                        triangle17_3.Top = ctrl.Top - 53
                                        triangle17_3.Left = ctrl.Left
                                        triangle17_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' The revert on mismatch is the same as in the other
                                        ' attempts: back to triangle17_2 and leave.
                                        triangle17_3.Top = triangle17_2.Top
                                        triangle17_3.Left = triangle17_2.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next ctrl

                Next b
            Next a
            ' The left-hand neighbour check, exact Left - 30 on the same Top, stores chiffre3d and
            ' sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1
                    'chaque ligne complète de l'épaisseur
                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If (triangle17_3.Left - 30) = ctrl2.Left And (triangle17_3.Top) = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle17_3.Top = triangle17_2.Top
                                            triangle17_3.Left = triangle17_2.Left
                                            triangle17_3.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next ctrl2
                    Next d
                Next c
            End If
            ' The right-hand neighbour check, exact Left + 30 on the same Top, accepts colours 2
            ' and 4 and stores chiffreg in chiffre3g.
            If trg3 = 1 Then


                For f = 1 To 61 Step 1
                    'chaque ligne complète de l'épaisseur à partit de 2 vu qu'on est toujours sur des lignes paires
                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If (triangle17_3.Left + 30) = ctrl3.Left And (triangle17_3.Top) = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle17_3.Top = triangle17_2.Top
                                            triangle17_3.Left = triangle17_2.Left
                                            triangle17_3.Enabled = True
                                            Exit Sub
                                        End If


                                    End If
                                End If
                            End If
                        Next ctrl3
                    Next g
                Next f
            End If
            ' This is the same overlap test as in the other attempts, run before the form is
            ' built.
            For h = 1 To 61 Step 1
                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If (triangle17_3.Top = ctrl4.Top And triangle17_3.Left = ctrl4.Left And ctrl4.Name <> "triangle17_3") Then
                                    triangle17_3.Enabled = True
                                    triangle17_3.Top = triangle17_2.Top
                                    triangle17_3.Left = triangle17_2.Left
                                    triangle17_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h
            ' Row 1 pairs chiffre2h, the number of the piece under the tile, with chiffre1b (5).
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul()
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2h
                    calculseul3.chiffre2.Text = chiffre1b
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then

                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then

                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = ":"
                End If
                ' Row 2 pairs chiffre3d with chiffre1g (2) when trd3 is set.
                If trd3 = 1 Then
                    If operation = 1 Then

                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then


                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = ":"
                    End If
                End If
                ' Row 3 depends on trh3, which this attempt clears at the start of the handler and
                ' reads here.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4h
                        calculseul3.chiffre6.Text = chiffre1b
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then

                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then

                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = ":"

                    End If

                End If
                ' Missing rows and the total are blanked here with the same rules as the other two
                ' forms.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                ' The prefix labels follow the same pattern, keyed on trd3 and trh3.
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then

                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"

                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        ' The shared counter goes up by one per successful placement, and compteur shows it. Early
        ' exits never reach this line, so a drop that is reverted is not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
        ' If no attempt matched, the tile returns to triangle17_2's position. Enabled is left
        ' alone because no snap disabled it during this release.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle17_3.Top = triangle17_2.Top
            triangle17_3.Left = triangle17_2.Left
        End If


    End Sub

End Class
