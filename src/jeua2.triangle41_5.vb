' Handles the release of the mouse over the tile triangle41_5 on Panel1. A right click swaps it
' for triangle41_6; otherwise the tile tries to snap next to a tile already placed, which the code
' marks by disabling it. It tries three positions in order: to the right of a placed tile, to its
' left, then on top of it. Side colour codes and numbers are looked up with keys such as
' 'coul12_4d' passed through the fields couleur1 and chiffre. A colour mismatch or an occupied
' spot sends the tile back to triangle41_2's position. A successful snap opens a calculseul window
' with up to three number pairs and adds one to the placement counter.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs on each mouse release over triangle41_5. The flags and side numbers are not local
    ''' variables, so each release starts by resetting them. The three placement attempts run in a
    ''' fixed priority, and each later attempt runs only if the earlier ones did not snap, so at
    ''' most one of trg1, trg2 and trg3 ends up as 1.
    ''' </summary>
    Private Sub triangle41_5_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle41_5.MouseUpEvent
        ' A right click swaps this tile for triangle41_6. The placement checks below do not run for
        ' triangle41_5.
        If e.button = 2 Then
            triangle41_5.Visible = False
            triangle41_6.Visible = True
            ' BringToFront raises triangle41_6 to the top of its parent's z-order, so the tile it
            ' replaces cannot hide it.
            triangle41_6.BringToFront()
            Exit Sub
        End If
        ' Only a left-button release clears _mouseDown. A button code other than 1 or 2 skips this
        ' line but still reaches the placement checks, with the flag unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' trg1 to trg3 record which snap mode succeeded (right of, left of, or on top of a placed
        ' tile). The trd and trh flags record whether a second side and the bottom side also found
        ' a matching neighbour.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' Fixed side values for this tile: 5 on the left, 1 on the right and 1 on the bottom. Each
        ' one is paired with the number on the touching side of a neighbour when the calculation
        ' window is filled.
        chiffre1g = 5
        chiffre1d = 1
        chiffre1b = 1
        'début du triangle central
        'recherche pour coller le triangle du haut gauche en 1erchiffre du haut droite en 2ème
        'et le 3ème à gauche en bas
        For a = 1 To 61
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A candidate must be disabled, which is how this method marks a placed
                        ' tile. Its top must also lie above socle1.Top minus the height of
                        ' triangle1_1, so tiles resting at the base are not used as anchors.
                        If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of 'triangle' and keeps
                            ' the suffix. For triangle12_4 the key becomes 'coul12_4d'. The 'd'
                            ' side is the one that faces this tile's left side in this mode.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The colour code for that side is read from couleur right after this
                            ' call.
                            Call couleur_triangle()
                            ' Snap tolerance is 10 pixels each way around the spot 30 pixels right
                            ' of the candidate, at the same top. Example: a candidate at Left 200,
                            ' Top 100 and this tile at Left 237, Top 105 give differences of 7 and
                            ' 5, both in range, so the tile snaps to Left 230, Top 100.
                            If triangle41_5.Top - ctrl.Top <= 10 And triangle41_5.Top - ctrl.Top >= -10 And triangle41_5.Left - (ctrl.Left + 30) <= 10 And triangle41_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only colour codes 2 and 4 on the facing side accept this tile;
                                ' any other code rejects the drop.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' After chiffrage runs on the same key, the side's number is
                                    ' read from chiffred. It is kept in chiffre2d for the first
                                    ' calculation row, paired with chiffre1g.
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    triangle41_5.Top = ctrl.Top
                                    triangle41_5.Left = ctrl.Left + 30
                                    triangle41_5.Enabled = False
                                    ' The loops keep scanning after a snap, but any later
                                    ' candidate is compared with the new, already snapped
                                    ' position.
                                    trg1 = 1
                                Else
                                    triangle41_5.Top = triangle41_2.Top
                                    triangle41_5.Left = triangle41_2.Left
                                    ' Exit Sub here skips the overlap check and the counter, so a
                                    ' rejected drop opens no window and is not counted.
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'si le triangle a été mis 1 case à gauche on va le recoller à gauche puis en haut puis à droite 
        If trg1 = 1 Then
            ' Second side: with the tile now at an exact spot, look for a placed tile exactly 30
            ' pixels to its right at the same top. Exact equality is used instead of the 10-pixel
            ' window, because this tile's position was just copied from an anchor's coordinates.
            For c = 1 To 61
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The 'g' key names the neighbour's side that touches this tile's
                                ' right side. Codes 1 or 4 accept it.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle41_5.Left + 30 = ctrl2.Left And triangle41_5.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre3g is paired with this tile's right value
                                        ' chiffre1d in the second row.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle41_5.Top = triangle41_2.Top
                                        triangle41_5.Left = triangle41_2.Left
                                        ' Rejecting at this stage also re-enables the tile,
                                        ' undoing the Enabled = False set when it snapped.
                                        triangle41_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        'début triangle bas
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                Call couleur_triangle()
                                If triangle41_5.Top + 53 = ctrl3.Top And triangle41_5.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        Call chiffrage()
                                        ' chiffre4h is paired with chiffre1b in the third row.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        ' A code outside 1 to 4 sends the tile home and re-enables
                                        ' it.
                                        triangle41_5.Top = triangle41_2.Top
                                        triangle41_5.Left = triangle41_2.Left
                                        triangle41_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap check: if a disabled odd-suffix tile other than triangle41_5 is already at
        ' exactly this spot, the drop is cancelled. The name test is needed because triangle41_5
        ' itself has an odd suffix and, once snapped, is disabled at this very position. The check
        ' also runs when no snap happened, using the unsnapped drop position.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle41_5.Top = ctrl4.Top And triangle41_5.Left = ctrl4.Left And ctrl4.Name <> "triangle41_5" Then
                                triangle41_5.Enabled = True
                                triangle41_5.Top = triangle41_2.Top
                                triangle41_5.Left = triangle41_2.Left
                                triangle41_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        'envoi du triangle du centre pour verifier les chiffres 
        If trg1 = 1 Then
            Dim calcul1 As New calculseul()
            ' Show is non-modal, so the handler keeps filling the window's fields after it appears
            ' and returns without waiting for an answer.
            calcul1.Show()
            ' operation selects the arithmetic: 1 is addition, 2 subtraction, 3 multiplication and
            ' 4 division, each shown with its sign in signe1. Any other value leaves the row's
            ' numbers and sign untouched.
            If operation = 1 Then
                calcul1.chiffre1.Text = chiffre2d
                calcul1.chiffre2.Text = chiffre1g
                calcul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, so the difference is not negative.
                ' With chiffre2d = 3 and chiffre1g = 5, the row shows 5 - 3.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Int(2 * Rnd() + 1) gives 1 or 2 because
                ' Rnd returns a value in [0, 1). For example, Rnd = 0.7 gives Int(2.4) = 2, which
                ' puts chiffre1g first. Only the display order changes, since the product is the
                ' same.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger value first, so the dividend is never smaller than
                ' the divisor.
                If chiffre2d > chiffre1g Then
                    calcul1.chiffre1.Text = chiffre2d
                    calcul1.chiffre2.Text = chiffre1g
                Else
                    calcul1.chiffre1.Text = chiffre1g
                    calcul1.chiffre2.Text = chiffre2d
                End If
                calcul1.signe1.Text = ":"
            End If
            ' The second row pairs the right-hand neighbour's chiffre3g with this tile's
            ' chiffre1d, using the same ordering rules as the first row.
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
                    mul = Int((2 * Rnd()) + 1)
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
            ' The third row pairs the bottom neighbour's number with this tile's bottom value
            ' chiffre1b.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul1.chiffre5.Text = chiffre4h
                    calcul1.chiffre6.Text = chiffre1b
                    calcul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul1.chiffre5.Text = chiffre4h
                        calcul1.chiffre6.Text = chiffre1b
                    Else
                        calcul1.chiffre5.Text = chiffre1b
                        calcul1.chiffre6.Text = chiffre4h
                    End If
                    calcul1.signe3.Text = ":"
                End If
            End If
            ' Rows without a matching neighbour show '/' and their answer boxes are disabled, so
            ' only real pairs can be answered.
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
            ' The total box is disabled only when neither extra row exists, that is, when the
            ' window holds a single pair.
            If trd1 = 0 And trh1 = 0 Then
                calcul1.total.Text = "/"
                calcul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each shown number gets the multiplier label
            ' nombrechiffre, so nombrechiffre = 3 gives '3 x'. Labels m3 to m6 are set only for
            ' rows that are filled.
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
        ' Second attempt, reached only if the first did not snap: this tile sits just left of a
        ' placed tile. The target spot is 30 pixels left of the candidate at the same top, within
        ' the same 10-pixel window.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The candidate's 'g' side now faces this tile's right side, so
                                ' codes 1 or 4 are required.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                Call couleur_triangle()
                                If triangle41_5.Top - ctrl.Top <= 10 And triangle41_5.Top - ctrl.Top >= -10 And triangle41_5.Left - (ctrl.Left - 30) <= 10 And triangle41_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        Call chiffrage()
                                        ' chiffre2g is paired with chiffre1d, this tile's right
                                        ' value.
                                        chiffre2g = chiffreg
                                        triangle41_5.Top = ctrl.Top
                                        triangle41_5.Left = ctrl.Left - 30
                                        triangle41_5.Enabled = False
                                        trg2 = 1
                                        ' gauche records that the snap was to the left. The reset
                                        ' block at the top of this handler does not clear it.
                                        gauche = 1
                                    Else
                                        triangle41_5.Top = triangle41_2.Top
                                        triangle41_5.Left = triangle41_2.Left
                                        ' As in the first attempt, a mismatch exits before the
                                        ' overlap check and the counter.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'si le triangle a été mis 1 case à gauche on va le recoller à gauche puis en haut puis à droite 
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle41_5.Left - 30 = ctrl2.Left And triangle41_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle41_5.Top = triangle41_2.Top
                                            triangle41_5.Left = triangle41_2.Left
                                            triangle41_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            'début triangle bas
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    Call couleur_triangle()
                                    If triangle41_5.Top + 53 = ctrl3.Top And triangle41_5.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            Call chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle41_5.Top = triangle41_2.Top
                                            triangle41_5.Left = triangle41_2.Left
                                            triangle41_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The same overlap check as after the first attempt: the drop is cancelled if another
            ' placed odd-suffix tile is already on this spot.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle41_5.Top = ctrl4.Top And triangle41_5.Left = ctrl4.Left And ctrl4.Name <> "triangle41_5" Then
                                    triangle41_5.Enabled = True
                                    triangle41_5.Top = triangle41_2.Top
                                    triangle41_5.Left = triangle41_2.Left
                                    triangle41_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'envoi du triangle du centre pour verifier les chiffres 
            If trg2 = 1 Then
                ' The window layout is the same as calcul1, with the pairs turned round. Row one
                ' is chiffre2g against chiffre1d, and row two is chiffre3d against chiffre1g.
                Dim calcul2 As New calculseul()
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
                ' Unmatched rows and the total are blanked with '/' and disabled, using the same
                ' rules as the first window.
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
                ' The multiplier labels follow the same rule as in the first window.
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
        ' Third attempt, only when neither side snap succeeded: this tile sits on top of a placed
        ' tile. Top - ctrl.Top + 53 within 10 pixels means the tile's top is about 53 pixels above
        ' the candidate's. For a candidate at Top 300, a drop at Top 250 gives 3, so the tile
        ' snaps to Top 247.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < socle1.Top - triangle1_1.Height Then
                                ' The candidate's 'h' side is the one touching this tile, and any
                                ' code from 1 to 4 is accepted.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                Call couleur_triangle()
                                If triangle41_5.Top - ctrl.Top + 53 <= 10 And triangle41_5.Top - ctrl.Top + 53 >= -10 And triangle41_5.Left - ctrl.Left <= 10 And triangle41_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        Call chiffrage()
                                        ' chiffre2h is paired with this tile's bottom value
                                        ' chiffre1b in the first row.
                                        chiffre2h = chiffreh
                                        triangle41_5.Top = ctrl.Top - 53
                                        triangle41_5.Left = ctrl.Left
                                        triangle41_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle41_5.Top = triangle41_2.Top
                                        triangle41_5.Left = triangle41_2.Left
                                        ' A rejected code ends the handler with the tile back at
                                        ' triangle41_2's position, as in the other attempts.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'si le triangle a été mis 1 case à haut on va le recoller en haut à gauche 
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    Call couleur_triangle()
                                    If triangle41_5.Left - 30 = ctrl2.Left And triangle41_5.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle41_5.Top = triangle41_2.Top
                                            triangle41_5.Left = triangle41_2.Left
                                            triangle41_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Right-hand neighbour for this mode: a tile exactly 30 pixels to the right whose 'g'
            ' side carries code 1 or 4. The number is stored in chiffre3g.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    Call couleur_triangle()
                                    If triangle41_5.Left + 30 = ctrl3.Left And triangle41_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                            Call chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle41_5.Top = triangle41_2.Top
                                            triangle41_5.Left = triangle41_2.Left
                                            triangle41_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap check for the stacked position, as in the two previous attempts.
            For h = 1 To 61
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle41_5.Top = ctrl4.Top And triangle41_5.Left = ctrl4.Left And ctrl4.Name <> "triangle41_5" Then
                                    triangle41_5.Enabled = True
                                    triangle41_5.Top = triangle41_2.Top
                                    triangle41_5.Left = triangle41_2.Left
                                    triangle41_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'envoi du triangle du centre pour verifier les chiffres 
            If trg3 = 1 Then
                ' Row one pairs the supporting tile's chiffre2h with chiffre1b. Row two uses
                ' chiffre3d against chiffre1g when trd3 is 1.
                Dim calcul3 As New calculseul()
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
                ' The third row is filled only when trh3 is 1; otherwise the '/' block below
                ' blanks and disables it.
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
                ' Unmatched rows and the total are blanked the same way as in the other two
                ' windows.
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
                ' The multiplier labels follow the same rule as in the first window.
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
        ' A successful snap from any attempt adds one to compteurtriangle and shows it in
        ' compteur. Since at most one of trg1 to trg3 can be 1, a release is counted once.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' With no snap at all, the tile returns to triangle41_2's position. This line does not
        ' change its Enabled state.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle41_5.Top = triangle41_2.Top
            triangle41_5.Left = triangle41_2.Left
        End If
    End Sub
End Class
