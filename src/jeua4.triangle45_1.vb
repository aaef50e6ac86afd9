' Handles the release of the draggable tile triangle45_1 on jeua4 by snapping it against a locked
' piece in Panel1 and opening a calculseul form filled with the sums that the new contacts imply.
' Placement is tried in three exclusive stages: beside an anchor's right side (trg1), then its
' left side (trg2), then above it (trg3), each later stage running only if the earlier ones found
' nothing. Each stage snaps and locks the tile, probes for up to two more neighbours, checks for
' overlap, then fills the form. Shared fields carry data through couleur_triangle and chiffrage,
' so their set-call-read order matters.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Right click (button 2) hides this tile and shows triangle45_2 in front. It leaves the
    ''' handler, so the placement scan below does not run for triangle45_1. Its position is also
    ''' where the tile returns whenever a drop is rejected.
    ''' </summary>
    Private Sub triangle45_1_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle45_1.MouseUpEvent
        If e.button = 2 Then
            triangle45_1.Visible = False
            triangle45_2.Visible = True
            triangle45_2.BringToFront()
            Exit Sub
        End If
        ' Left button release ends the drag that _mouseDown tracks. The placement logic below runs
        ' for any button but the right one.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' Each stage has its own calculseul variable, and a form is created only when that stage
        ' accepts the drop. Since stages two and three run only when the earlier ones failed, at
        ' most one form opens per release.
        Dim calculseul1 As calculseul
        Dim calculseul2 As calculseul
        Dim calculseul3 As calculseul
        ' These flags are not declared in this handler, so values left by the previous release are
        ' cleared first. The trg flags record which stage found an anchor, and the trd and trh
        ' flags record whether that stage also found a side and a lower neighbour.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed numbers this tile brings to every calculation. chiffre1g pairs with
        ' chiffre2d or chiffre3d, chiffre1d pairs with chiffre3g or chiffre2g, and chiffre1b pairs
        ' with chiffre4h or chiffre2h.
        chiffre1g = 2
        chiffre1d = 8
        chiffre1b = 2
        ' First stage: it builds the 183 names triangle1_2 to triangle61_6 with the even suffixes
        ' 2, 4 and 6. It finds each one by comparing it against every control in Panel1.
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    ' If several locked anchors lie inside the snap zone, each later one in scan
                    ' order overwrites the tile's position and chiffre2d, so the last match wins.
                    If ctrl.Name = triangle Then
                        ' An anchor must already be locked (Enabled False), and its top must lie
                        ' above socle1.Top minus one tile height. Pieces at or below that level
                        ' never act as anchors in this stage.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height() Then
                            ' Mid from character 9 drops the eight-letter "triangle" prefix. For
                            ' triangle12_4 the key becomes "coul12_4d".
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The key is assigned before the call because the test below reads
                            ' couleur after couleur_triangle has run on the new couleur1.
                            couleur_triangle()
                            ' The tile's top must be within 10 pixels of the anchor's top, and its
                            ' left within 10 pixels of the anchor's left plus 30. Example: with
                            ' the anchor at Left 100 and Top 200, a tile at Left 135 and Top 205
                            ' gives 135 - 130 = 5 and 205 - 200 = 5, so it snaps to Left 130, Top
                            ' 200.
                            If triangle45_1.Top - ctrl.Top <= 10 And triangle45_1.Top - ctrl.Top >= -10 And (triangle45_1.Left - (ctrl.Left + 30) <= 10 And triangle45_1.Left - (ctrl.Left + 30) >= -10) Then
                                ' For this d-side contact, couleur values 1 to 4 are accepted. Any
                                ' other value inside the snap zone rejects the drop.
                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is driven by chiffre, and its number is read back
                                    ' from chiffred. That number becomes the anchor's operand in
                                    ' the first calculseul row.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle45_1.Top = ctrl.Top
                                    triangle45_1.Left = ctrl.Left + 30
                                    ' Disabling the tile locks it. This is the same marker the
                                    ' scans use to recognise placed pieces, which is why the later
                                    ' rejection paths set Enabled back to True.
                                    triangle45_1.Enabled = False
                                    ' trg1 marks success, gates the two neighbour probes and the
                                    ' form below, and stops stages two and three from running.
                                    trg1 = 1
                                Else
                                    ' A rejection puts the tile back at triangle45_2's coordinates
                                    ' and leaves before any form opens or the counter changes.
                                    triangle45_1.Top = triangle45_2.Top
                                    triangle45_1.Left = triangle45_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' Side probe, run only after a snap: it looks for a locked piece exactly 30 pixels to the
        ' tile's right on the same row, using that piece's g-suffixed key. Exact equality is used
        ' because the snap just set the tile to whole anchor offsets.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle45_1.Left + 30 = ctrl2.Left And triangle45_1.Top = ctrl2.Top Then
                                    ' Only couleur 2 or 4 is accepted here. Any other value undoes
                                    ' a placement whose anchor contact was itself valid.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g becomes the neighbour's operand in the second
                                        ' row, paired with the tile's chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle45_1.Top = triangle45_2.Top
                                        triangle45_1.Left = triangle45_2.Left
                                        ' The first stage locked the tile, so Enabled is restored
                                        ' here. Without this the returned tile would stay disabled
                                        ' and could not be dragged again.
                                        triangle45_1.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Lower probe: it looks for a locked piece exactly 53 pixels below the tile in the same
        ' column, using its h-suffixed key. A match sets trh1 and fills chiffre4h for the third
        ' row.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                If triangle45_1.Top + 53 = ctrl3.Top And triangle45_1.Left = ctrl3.Left Then
                                    ' The h-side rule accepts couleur 1 or 4, which is a different
                                    ' set from the g-side rule above.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle45_1.Top = triangle45_2.Top
                                        triangle45_1.Left = triangle45_2.Left
                                        triangle45_1.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check over the odd names triangle1_1 to triangle61_5: any other locked piece at
        ' exactly the tile's coordinates rejects the drop. It runs whether or not the tile
        ' snapped, and the name test excludes triangle45_1 itself, which, once locked, would
        ' always match its own position.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle45_1.Top = ctrl4.Top And triangle45_1.Left = ctrl4.Left And ctrl4.Name <> "triangle45_1" Then
                                triangle45_1.Enabled = True
                                triangle45_1.Top = triangle45_2.Top
                                triangle45_1.Left = triangle45_2.Left
                                triangle45_1.Enabled = True
                                ' Leaving here means no calculseul form opens and compteurtriangle
                                ' is not incremented.
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next
        ' Builds the form for a right-side contact. It is shown first and its labels are filled
        ' afterwards; row 1 always exists at this point, while rows 2 and 3 depend on trd1 and
        ' trh1.
        If trg1 = 1 Then
            calculseul1 = New calculseul
            calculseul1.Show()
            If operation = 1 Then
                ' For addition, the anchor's number goes in the first slot and the tile's own
                ' number in the second.
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then  ' soustraction
                ' Subtraction puts the larger value first so the shown difference is never
                ' negative; on a tie the tile's number leads. Example: chiffre2d 5 with chiffre1g
                ' 2 shows 5 - 2, while chiffre2d 1 shows 2 - 1.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then  ' multiplication
                ' Randomize reseeds from the system timer. Because Rnd returns a value in [0, 1),
                ' Int(2 * Rnd() + 1) gives 1 or 2, so the factors appear in random order without
                ' changing the product.
                Randomize()
                mul = Int((2 - 1 + 1) * Rnd() + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction, with ":" as the sign.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' The second row exists only when the right-hand neighbour matched. It pairs chiffre3g
            ' with the tile's chiffre1d using the per-operation ordering of row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then  ' soustraction
                    ' Example: chiffre3g 3 against chiffre1d 8 fails the test, so the row reads 8
                    ' - 3.
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then  ' multiplication
                    ' mul is rerolled for each row, so different rows of the same form can order
                    ' their factors differently.
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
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
            ' The third row pairs chiffre4h from the piece below with the tile's chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4h
                    calculseul1.chiffre6.Text = chiffre1b
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then  ' soustraction
                    If chiffre4h > chiffre1b Then
                        calculseul1.chiffre5.Text = chiffre4h
                        calculseul1.chiffre6.Text = chiffre1b
                    Else
                        calculseul1.chiffre5.Text = chiffre1b
                        calculseul1.chiffre6.Text = chiffre4h
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then  ' multiplication
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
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
            ' A row without a matching neighbour shows "/" in both operands and in its result box.
            ' That box is disabled so it cannot be filled in.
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
            ' With neither extra row in use there is nothing to combine, so the total box is
            ' blanked and disabled too.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each used operand gets a nombrechiffre prefix. For
            ' example, nombrechiffre 3 shows "3 x" beside each number, and the m labels of unused
            ' rows are left untouched.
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

        ' Second stage, tried only when no right-side anchor was found: it tests the tile against
        ' each locked anchor's left side, using the anchor's g-suffixed key.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height() Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The snap zone is centred on the anchor's left minus 30. Example:
                                ' with the anchor at Left 100 and Top 200, a tile at Left 62 and
                                ' Top 195 gives 62 - 70 = -8 and 195 - 200 = -5, so it snaps to
                                ' Left 70, Top 200.
                                If triangle45_1.Top - ctrl.Top <= 10 And triangle45_1.Top - ctrl.Top >= -10 And (triangle45_1.Left - (ctrl.Left - 30) <= 10 And triangle45_1.Left - (ctrl.Left - 30) >= -10) Then
                                    ' This g-side anchor contact follows the same couleur 2 or 4
                                    ' rule as the g-side probe of the first stage.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle45_1.Top = ctrl.Top
                                        triangle45_1.Left = ctrl.Left - 30
                                        triangle45_1.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only by this stage; nothing in this
                                        ' handler reads it back.
                                        gauche = 1
                                    Else
                                        triangle45_1.Top = triangle45_2.Top
                                        triangle45_1.Left = triangle45_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Side probe for this stage: it looks for a locked piece exactly 30 pixels to the
            ' tile's left, using its d key and accepting couleur 1 to 4. The result goes to
            ' chiffre3d and trd2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle45_1.Left - 30 = ctrl2.Left And triangle45_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle45_1.Top = triangle45_2.Top
                                            triangle45_1.Left = triangle45_2.Left
                                            triangle45_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Lower probe, mirroring the first stage: an exact 53-pixel offset in the same column,
            ' the h key, and couleur 1 or 4, with the result in chiffre4h and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle45_1.Top + 53 = ctrl3.Top And triangle45_1.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle45_1.Top = triangle45_2.Top
                                            triangle45_1.Left = triangle45_2.Left
                                            triangle45_1.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The overlap test runs again because this stage's snap may have moved the tile onto a
            ' locked odd-numbered piece since the first check.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle45_1.Top = ctrl4.Top And triangle45_1.Left = ctrl4.Left And ctrl4.Name <> "triangle45_1" Then
                                    triangle45_1.Enabled = True
                                    triangle45_1.Top = triangle45_2.Top
                                    triangle45_1.Left = triangle45_2.Left
                                    triangle45_1.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Form for a left-side contact: row 1 pairs the anchor's chiffre2g with chiffre1d, row
            ' 2 pairs chiffre3d with chiffre1g, and row 3 pairs chiffre4h with chiffre1b.
            If trg2 = 1 Then
                calculseul2 = New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then  ' soustraction
                    ' Example: chiffre2g 9 against chiffre1d 8 shows 9 - 8, while chiffre2g 4
                    ' shows 8 - 4.
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then  ' multiplication
                    ' Same coin flip as in the first stage, which picks the order of the two
                    ' factors.
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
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
                ' The second row is filled only if the left-hand neighbour probe matched.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then  ' soustraction
                        ' On a tie between chiffre3d and chiffre1g, the tile's chiffre1g is placed
                        ' first.
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then  ' multiplication
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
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
                ' The third row is filled only when the piece below matched in this stage.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4h
                        calculseul2.chiffre6.Text = chiffre1b
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then  ' soustraction
                        If chiffre4h > chiffre1b Then
                            calculseul2.chiffre5.Text = chiffre4h
                            calculseul2.chiffre6.Text = chiffre1b
                        Else
                            calculseul2.chiffre5.Text = chiffre1b
                            calculseul2.chiffre6.Text = chiffre4h
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then  ' multiplication
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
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
                ' The same blanking rule as the first form: missing rows show "/" and their result
                ' boxes are disabled.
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
                ' This prefixing follows the same rule as the first form, but uses the trd2 and
                ' trh2 flags.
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
        ' Third stage, only when neither side contact was found: it tests the tile as sitting 53
        ' pixels above a locked anchor, using the anchor's h key.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height() Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' Adding 53 measures the distance from the expected top, ctrl.Top
                                ' - 53. Example: with the anchor at Top 300 and Left 100, a tile
                                ' at Top 250 and Left 104 gives 250 - 300 + 53 = 3 and 4, so it
                                ' snaps to Top 247, Left 100.
                                If triangle45_1.Top - ctrl.Top + 53 <= 10 And triangle45_1.Top - ctrl.Top + 53 >= -10 And (triangle45_1.Left - ctrl.Left <= 10 And triangle45_1.Left - ctrl.Left >= -10) Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle45_1.Top = ctrl.Top - 53
                                        triangle45_1.Left = ctrl.Left
                                        triangle45_1.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle45_1.Top = triangle45_2.Top
                                        triangle45_1.Left = triangle45_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Left-side probe for this stage: it looks for a piece exactly 30 pixels to the left,
            ' using the d key and couleur 1 to 4. It fills chiffre3d and sets trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle45_1.Left - 30 = ctrl2.Left And triangle45_1.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle45_1.Top = triangle45_2.Top
                                            triangle45_1.Left = triangle45_2.Left
                                            triangle45_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right-side probe: it looks for a piece exactly 30 pixels to the right and needs
            ' couleur 2 or 4. A match also sets trd3, so a neighbour on either side turns on row
            ' 2.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle45_1.Left + 30 = ctrl3.Left And triangle45_1.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle45_1.Top = triangle45_2.Top
                                            triangle45_1.Left = triangle45_2.Left
                                            triangle45_1.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This overlap test covers the position just taken by this stage's snap.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle45_1.Top = ctrl4.Top And triangle45_1.Left = ctrl4.Left And ctrl4.Name <> "triangle45_1" Then
                                    triangle45_1.Enabled = True
                                    triangle45_1.Top = triangle45_2.Top
                                    triangle45_1.Left = triangle45_2.Left
                                    triangle45_1.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Form for a contact above an anchor: row 1 pairs the anchor's chiffre2h with the
            ' tile's chiffre1b.
            If trg3 = 1 Then
                calculseul3 = New calculseul
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2h
                    calculseul3.chiffre2.Text = chiffre1b
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then  ' soustraction
                    ' Example: chiffre2h 7 against chiffre1b 2 shows 7 - 2. A tie at 2 goes to the
                    ' else branch and shows 2 - 2.
                    If chiffre2h > chiffre1b Then
                        calculseul3.chiffre1.Text = chiffre2h
                        calculseul3.chiffre2.Text = chiffre1b
                    Else
                        calculseul3.chiffre1.Text = chiffre1b
                        calculseul3.chiffre2.Text = chiffre2h
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then  ' multiplication
                    Randomize()
                    mul = Int((2 - 1 + 1) * Rnd() + 1)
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
                ' Row 2 pairs chiffre3d with chiffre1g using the same per-operation ordering.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then  ' soustraction
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then  ' multiplication
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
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
                ' Row 3 pairs chiffre4h with chiffre1b and is filled only when trh3 is 1.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4h
                        calculseul3.chiffre6.Text = chiffre1b
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then  ' soustraction
                        If chiffre4h > chiffre1b Then
                            calculseul3.chiffre5.Text = chiffre4h
                            calculseul3.chiffre6.Text = chiffre1b
                        Else
                            calculseul3.chiffre5.Text = chiffre1b
                            calculseul3.chiffre6.Text = chiffre4h
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then  ' multiplication
                        Randomize()
                        mul = Int((2 - 1 + 1) * Rnd() + 1)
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
                ' Missing rows are blanked with "/" and their result boxes disabled, exactly as in
                ' the other two forms.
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
                ' The multiplier prefix is applied as in the other forms, here for the rows this
                ' stage marked as used.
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
        ' compteurtriangle rises by one for each accepted release, whichever stage accepted it,
        ' and compteur shows the new count. Rejected drops have already left the handler and never
        ' reach this.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle

        End If
        ' If no stage found an anchor, the tile returns to triangle45_2's position. None of the
        ' stages locked it on this path, so it stays enabled and can be dragged again.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle45_1.Top = triangle45_2.Top
            triangle45_1.Left = triangle45_2.Left
        End If
    End Sub
End Class
