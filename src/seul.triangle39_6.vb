' Handles the mouse button being released on the draggable piece triangle39_6 inside Panel1, and
' decides whether the drop attaches it beside a piece that is already placed. A right button swaps
' the piece for triangle39_1. Otherwise the handler tries three ways of fitting against a disabled
' odd-suffixed control, in this order: to its right, to its left, then below it. Each way snaps
' the piece, checks colours against up to two more neighbours through couleur_triangle, and reads
' their values through chiffrage, all through shared form fields. A fit opens a calculseul window
' with one operation row per touching side; a colour mismatch or an occupied spot sends the piece
' back to triangle39_1's position.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every button release over triangle39_6. The helpers couleur_triangle and chiffrage
    ''' take no arguments. Each scan sets couleur1 or chiffre just before calling one of them and
    ''' reads couleur or a chiffre* field just after it, so the order of those assignments and calls
    ''' must be kept.
    ''' </summary>
    Private Sub triangle39_6_MouseUpEvent(sender As System.Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle39_6.MouseUpEvent
        ' Button value 2 is the right button here. The piece is hidden and triangle39_1 is shown
        ' and raised above the other panel controls in its place. All of the drop logic below is
        ' skipped.
        If e.button = 2 Then
            triangle39_6.Visible = False
            triangle39_1.Visible = True
            triangle39_1.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears the drag flag. Any other button value except 2 still falls
        ' through to the placement logic with _mouseDown unchanged.
        If e.button = 1 Then
            _mouseDown = False
        End If


        ' Every flag starts at 0 on each release. trg1, trg2 and trg3 record which of the three
        ' attempts snapped the piece. The trd* and trh* flags record whether the second or third
        ' neighbour of that attempt matched, and they decide which calculseul rows are filled and
        ' whether the counter grows.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the piece's own three values, used as the other operand of each calculseul
        ' row. chiffre1g is paired with a neighbour's d value, chiffre1d with a g value, and
        ' chiffre1h with a b value.
        chiffre1g = 6
        chiffre1d = 3
        chiffre1h = 9


        'On recherche s'il est posé au dessus d'une case
        For a = 1 To 61 Step 1
            ' First attempt: the piece placed to the right of a neighbour. The names triangle1_1
            ' to triangle61_5 are built with odd suffixes only (1, 3, 5), and each is looked up by
            ' walking all of Panel1.Controls, so a name that does not exist matches nothing. The
            ' loops do not stop at a match, so later candidates are still compared with the
            ' piece's snapped position.
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only disabled controls count as placed neighbours. They count only while
                        ' the piece's top is higher than socle1's top minus one triangle1_1
                        ' height, so a lower drop never attaches in this attempt.
                        If ctrl.Enabled = False And triangle39_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle" and keeps
                            ' the rest of the name, so triangle12_3 gives couleur1 = "coul12_3d".
                            ' couleur_triangle runs for every disabled candidate, before the
                            ' distance test.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d" 'ici on a les 2 dernier chiffre du nom du triangle pour définir la couleur
                            couleur_triangle()
                            ' The drop must lie within 10 pixels, both vertically and
                            ' horizontally, of the spot 30 pixels right of the candidate. Example:
                            ' a candidate at Left 200, Top 100 and the piece at Left 236, Top 95
                            ' give 236 - 230 = 6 and 95 - 100 = -5, both in range, so the piece
                            ' snaps.
                            If triangle39_6.Top - ctrl.Top <= 10 And triangle39_6.Top - ctrl.Top >= -10 And triangle39_6.Left - (ctrl.Left + 30) <= 10 And triangle39_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 1 or 4 is accepted on a neighbour's d side in this
                                ' attempt. Any other colour rejects the drop.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d" 'ici on a les 2 dernier chiffre du nom du triangle pour définir le prix
                                    ' chiffrage is given the same coul...d name, and the
                                    ' neighbour's value is read back from chiffred and kept as
                                    ' chiffre2d for row 1 of the window.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The snap to the exact offset matters because the two
                                    ' follow-up scans and the occupied-spot check compare
                                    ' positions with = rather than with a tolerance.
                                    triangle39_6.Top = ctrl.Top
                                    triangle39_6.Left = ctrl.Left + 30
                                    ' The scans here treat disabled controls as placed pieces, so
                                    ' disabling marks this piece as placed. For that reason the
                                    ' occupied-spot check must skip it by name.
                                    triangle39_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour puts the piece back at triangle39_1's
                                    ' position and leaves at once. Neither the left attempt nor
                                    ' the below attempt runs for this release.
                                    triangle39_6.Top = triangle39_1.Top
                                    triangle39_6.Left = triangle39_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' This is the second neighbour of the first attempt, searched only once the piece has
        ' snapped. It is a disabled odd-suffixed control exactly 30 pixels to the right on the
        ' same row. Its g side must be colour 2 or 4, its value goes to chiffre3g, and trd1 is
        ' set.
        If trg1 = 1 Then
            'On recherche s'il est posé au dessus d'une case
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g" 'ici on a les 2 dernier chiffre du nom du triangle pour définir la couleur
                                couleur_triangle()
                                ' Exact equality works here because the piece now sits at a
                                ' neighbour-relative offset, and a second neighbour on the right
                                ' has the same Top and a Left 30 pixels larger.
                                If triangle39_6.Left + 30 = ctrl2.Left And triangle39_6.Top = ctrl2.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g" 'ici on a les 2 dernier chiffre du nom du triangle pour définir le prix
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch on this side undoes the snap. The piece
                                        ' returns to triangle39_1's spot and is enabled again, so
                                        ' later scans no longer see it as placed.
                                        triangle39_6.Top = triangle39_1.Top
                                        triangle39_6.Left = triangle39_1.Left
                                        triangle39_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'on le fait 2 fois car il ne trouve qu'une case en haut
        If trg1 = 1 Then
            'On recherche s'il est posé au dessus d'une case
            For f = 1 To 61 Step 1
                ' This is the third neighbour of the first attempt: a disabled control exactly 53
                ' pixels above, with the same Left. Its b side must be colour 3 or 4, its value
                ' goes to chiffre4b, and trh1 is set.
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b" 'ici on a les 2 dernier chiffre du nom du triangle pour définir la couleur
                                couleur_triangle()
                                If triangle39_6.Top - 53 = ctrl3.Top And triangle39_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b" 'ici on a les 2 dernier chiffre du nom du triangle pour définir le prix
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        ' This is the same undo as for a mismatch on the
                                        ' right-hand neighbour, so no window opens and the counter
                                        ' does not change.
                                        triangle39_6.Top = triangle39_1.Top
                                        triangle39_6.Left = triangle39_1.Left
                                        triangle39_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        For h = 1 To 61 Step 1
            ' This occupied-spot check scans even-suffixed names (2, 4, 6). If another disabled
            ' control of that kind sits exactly where the piece now is, the piece is sent back and
            ' re-enabled. The check runs whether or not trg1 is set, and always before any
            ' calculseul window opens.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test is needed because, after snapping, the piece is itself
                            ' disabled and at its own position, so it would always match itself.
                            If triangle39_6.Top = ctrl4.Top And triangle39_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle39_6" Then
                                triangle39_6.Enabled = True
                                triangle39_6.Top = triangle39_1.Top
                                triangle39_6.Left = triangle39_1.Left
                                triangle39_6.Enabled = True

                                'On sort de la sub
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        'il permet de faire appartatre la bonne fenetre de calcul:
        If trg1 = 1 Then
            ' A fit to the right of a neighbour opens a new calculseul window. Timer2 is started
            ' and valide is set to "1" before the rows are filled.
            Dim fenetre As New calculseul
            fenetre.Show()
            Timer2.Enabled = True
            valide.Text = "1"
            'PAS GAUCHE
            If operation = 1 Then ' ici on sait que les 2 chiffre s'additionne
                ' Row 1 pairs the neighbour's d value with the piece's g value. Operation 1 shows
                ' them in that order with a + sign.
                fenetre.chiffre1.Text = chiffre2d
                fenetre.chiffre2.Text = chiffre1g
                fenetre.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For - the operand that compares greater is shown first. With chiffre2d at 2 and
                ' chiffre1g at 6, the row reads 6 - 2.
                If chiffre2d > chiffre1g Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If
                fenetre.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer before the draw, so the operand order
                ' for x can differ from one window to the next.
                Randomize()
                ' Rnd gives a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int yields 1 or
                ' 2. A 1 keeps the neighbour's value first; a 2 swaps the order.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If
                fenetre.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' For : the operand that compares greater also goes first. With chiffre2d at 3 and
                ' chiffre1g at 6, the row reads 6 : 3.
                If chiffre2d > chiffre1g Then
                    fenetre.chiffre1.Text = chiffre2d
                    fenetre.chiffre2.Text = chiffre1g
                Else
                    fenetre.chiffre1.Text = chiffre1g
                    fenetre.chiffre2.Text = chiffre2d
                End If
                fenetre.signe1.Text = ":"
            End If

            'PAS DROIT
            If trd1 = 1 Then
                ' Row 2 is filled only when a neighbour matched on the right. It pairs that
                ' neighbour's g value (chiffre3g) with the piece's d value and follows the same
                ' ordering rules as row 1.
                If operation = 1 Then ' ici on sait que les 2 chiffre s'additionne
                    fenetre.chiffre3.Text = chiffre3g
                    fenetre.chiffre4.Text = chiffre1d
                    fenetre.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        fenetre.chiffre3.Text = chiffre3g
                        fenetre.chiffre4.Text = chiffre1d
                    Else
                        fenetre.chiffre3.Text = chiffre1d
                        fenetre.chiffre4.Text = chiffre3g
                    End If
                    fenetre.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre.chiffre3.Text = chiffre3g
                        fenetre.chiffre4.Text = chiffre1d
                    Else
                        fenetre.chiffre3.Text = chiffre1d
                        fenetre.chiffre4.Text = chiffre3g
                    End If
                    fenetre.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        fenetre.chiffre3.Text = chiffre3g
                        fenetre.chiffre4.Text = chiffre1d
                    Else
                        fenetre.chiffre3.Text = chiffre1d
                        fenetre.chiffre4.Text = chiffre3g
                    End If
                    fenetre.signe2.Text = ":"
                End If
            End If

            'PAS HAUT
            If trh1 = 1 Then
                ' Row 3 is filled only when a neighbour matched above. It pairs that neighbour's b
                ' value (chiffre4b) with the piece's h value.
                If operation = 1 Then ' ici on sait que les 2 chiffre s'additionne
                    fenetre.chiffre5.Text = chiffre4b
                    fenetre.chiffre6.Text = chiffre1h
                    fenetre.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        fenetre.chiffre5.Text = chiffre4b
                        fenetre.chiffre6.Text = chiffre1h
                    Else
                        fenetre.chiffre5.Text = chiffre1h
                        fenetre.chiffre6.Text = chiffre4b
                    End If
                    fenetre.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre.chiffre5.Text = chiffre4b
                        fenetre.chiffre6.Text = chiffre1h
                    Else
                        fenetre.chiffre5.Text = chiffre1h
                        fenetre.chiffre6.Text = chiffre4b
                    End If
                    fenetre.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        fenetre.chiffre5.Text = chiffre4b
                        fenetre.chiffre6.Text = chiffre1h
                    Else
                        fenetre.chiffre5.Text = chiffre1h
                        fenetre.chiffre6.Text = chiffre4b
                    End If
                    fenetre.signe3.Text = ":"
                End If
            End If

            'si aucune ligne par tel sens alors on met des "/"
            If trd1 = 0 Then
                ' A row without a matching neighbour is shown as "/" and its result box is
                ' disabled, so only touching sides can be answered.
                fenetre.chiffre3.Text = "/"
                fenetre.chiffre4.Text = "/"
                fenetre.resultat2.Text = "/"
                fenetre.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                fenetre.chiffre5.Text = "/"
                fenetre.chiffre6.Text = "/"
                fenetre.resultat3.Text = "/"
                fenetre.resultat3.Enabled = False
            End If

            ' When only row 1 is in use, the total box is also set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                fenetre.total.Text = "/"
                fenetre.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row gets the nombrechiffre value followed by
            ' " x" in front of both operands. Rows 2 and 3 get it only when their neighbour
            ' matched.
            If chiffremultiple = 1 Then
                fenetre.m1.Text = nombrechiffre & " x"
                fenetre.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    fenetre.m3.Text = nombrechiffre & " x"
                    fenetre.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    fenetre.m5.Text = nombrechiffre & " x"
                    fenetre.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        'si on ouvre la fenetre à gauche ou à droite
        If trg1 = 0 Then
            ' Second attempt, reached only when the right-side attempt did not snap: the piece is
            ' tried to the left of a neighbour. This uses that neighbour's g side, which must be
            ' colour 2 or 4, and keeps the same height guard against socle1.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle39_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g" 'ici on a les 2 dernier chiffre du nom du triangle pour définir la couleur
                                couleur_triangle()
                                ' Example: a candidate at Left 200, Top 100 and the piece at Left
                                ' 165, Top 104 give 165 - 170 = -5 and 4, both in range. The piece
                                ' then snaps to Left 170, Top 100.
                                If triangle39_6.Top - ctrl.Top <= 10 And triangle39_6.Top - ctrl.Top >= -10 And triangle39_6.Left - (ctrl.Left - 30) <= 10 And triangle39_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g" 'ici on a les 2 dernier chiffre du nom du triangle pour définir le prix
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle39_6.Top = ctrl.Top
                                        triangle39_6.Left = ctrl.Left - 30
                                        triangle39_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this attempt, and nothing in
                                        ' this handler sets it back to 0.
                                        gauche = 1
                                    Else
                                        triangle39_6.Top = triangle39_1.Top
                                        triangle39_6.Left = triangle39_1.Left
                                        ' As in the first attempt, a wrong colour ends the
                                        ' handler, so the below attempt is never tried.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Follow-up neighbours of the left-side fit: one exactly 30 pixels further left with a
            ' d side of colour 1 or 4 (chiffre3d, trd2), and one exactly 53 pixels above with a b
            ' side of colour 3 or 4 (chiffre4b, trh2).
            If trg2 = 1 Then
                'On recherche s'il est posé au dessus d'une case
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'ici on a les 2 dernier chiffre du nom du triangle pour définir la couleur
                                    couleur_triangle()
                                    ' The piece was snapped to ctrl.Left - 30, so a second
                                    ' neighbour further left must sit at exactly piece.Left - 30
                                    ' on the same Top.
                                    If triangle39_6.Left - 30 = ctrl2.Left And triangle39_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" 'ici on a les 2 dernier chiffre du nom du triangle pour définir le prix
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle39_6.Top = triangle39_1.Top
                                            triangle39_6.Left = triangle39_1.Left
                                            triangle39_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            If trg2 = 1 Then
                'On recherche s'il est posé au dessus d'une case
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b" 'ici on a les 2 dernier chiffre du nom du triangle pour définir la couleur
                                    couleur_triangle()
                                    ' The upper neighbour uses the same 53-pixel offset and the
                                    ' same Left as in the first attempt.
                                    If triangle39_6.Top - 53 = ctrl3.Top And triangle39_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b" 'ici on a les 2 dernier chiffre du nom du triangle pour définir le prix
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle39_6.Top = triangle39_1.Top
                                            triangle39_6.Left = triangle39_1.Left
                                            triangle39_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The occupied-spot check is repeated for the left-side snap. Like the first one, it
            ' also runs when trg2 stayed 0.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle39_6.Top = ctrl4.Top And triangle39_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle39_6" Then
                                    triangle39_6.Enabled = True
                                    triangle39_6.Top = triangle39_1.Top
                                    triangle39_6.Left = triangle39_1.Left
                                    triangle39_6.Enabled = True

                                    'On sort de la sub
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'il permet de faire appartatre la bonne triangle2:
            If trg2 = 1 Then
                ' This window is set up the same way as the first one, but the rows differ. Row 1
                ' pairs the neighbour's g value with the piece's d value, row 2 pairs the left
                ' neighbour's d value with the piece's g value, and row 3 pairs the upper
                ' neighbour's b value with the piece's h value.
                Dim fenetre As New calculseul
                fenetre.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                'PAS GAUCHE
                If operation = 1 Then ' ici on sait que les 2 chiffre s'additionne
                    ' For + the neighbour's value (chiffre2g) stays first. For - and : the operand
                    ' that compares greater goes first, as in the first window.
                    fenetre.chiffre1.Text = chiffre2g
                    fenetre.chiffre2.Text = chiffre1d
                    fenetre.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        fenetre.chiffre1.Text = chiffre2g
                        fenetre.chiffre2.Text = chiffre1d
                    Else
                        fenetre.chiffre1.Text = chiffre1d
                        fenetre.chiffre2.Text = chiffre2g
                    End If
                    fenetre.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre.chiffre1.Text = chiffre2g
                        fenetre.chiffre2.Text = chiffre1d
                    Else
                        fenetre.chiffre1.Text = chiffre1d
                        fenetre.chiffre2.Text = chiffre2g
                    End If
                    fenetre.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        fenetre.chiffre1.Text = chiffre2g
                        fenetre.chiffre2.Text = chiffre1d
                    Else
                        fenetre.chiffre1.Text = chiffre1d
                        fenetre.chiffre2.Text = chiffre2g
                    End If
                    fenetre.signe1.Text = ":"
                End If

                'PAS DROIT
                If trd2 = 1 Then
                    ' Row 2 uses chiffre3d and chiffre1g. It is filled only when the further-left
                    ' neighbour matched.
                    If operation = 1 Then ' ici on sait que les 2 chiffre s'additionne
                        fenetre.chiffre3.Text = chiffre3d
                        fenetre.chiffre4.Text = chiffre1g
                        fenetre.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = ":"
                    End If
                End If

                'PAS HAUT
                If trh2 = 1 Then
                    If operation = 1 Then ' ici on sait que les 2 chiffre s'additionne
                        ' Row 3 uses the same chiffre4b and chiffre1h as in the first window, but
                        ' it is gated by trh2.
                        fenetre.chiffre5.Text = chiffre4b
                        fenetre.chiffre6.Text = chiffre1h
                        fenetre.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            fenetre.chiffre5.Text = chiffre4b
                            fenetre.chiffre6.Text = chiffre1h
                        Else
                            fenetre.chiffre5.Text = chiffre1h
                            fenetre.chiffre6.Text = chiffre4b
                        End If
                        fenetre.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre.chiffre5.Text = chiffre4b
                            fenetre.chiffre6.Text = chiffre1h
                        Else
                            fenetre.chiffre5.Text = chiffre1h
                            fenetre.chiffre6.Text = chiffre4b
                        End If
                        fenetre.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            fenetre.chiffre5.Text = chiffre4b
                            fenetre.chiffre6.Text = chiffre1h
                        Else
                            fenetre.chiffre5.Text = chiffre1h
                            fenetre.chiffre6.Text = chiffre4b
                        End If
                        fenetre.signe3.Text = ":"
                    End If
                End If

                'si aucune ligne par tel sens alors on met des "/"
                If trd2 = 0 Then
                    ' Blank rows here are keyed on trd2 and trh2, so flags left over from the
                    ' first attempt cannot leak into this window.
                    fenetre.chiffre3.Text = "/"
                    fenetre.chiffre4.Text = "/"
                    fenetre.resultat2.Text = "/"
                    fenetre.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    fenetre.chiffre5.Text = "/"
                    fenetre.chiffre6.Text = "/"
                    fenetre.resultat3.Text = "/"
                    fenetre.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    fenetre.total.Text = "/"
                    fenetre.total.Enabled = False
                End If

                ' The nombrechiffre prefixes follow the same rule, gated by trd2 and trh2.
                If chiffremultiple = 1 Then
                    fenetre.m1.Text = nombrechiffre & " x"
                    fenetre.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        fenetre.m3.Text = nombrechiffre & " x"
                        fenetre.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        fenetre.m5.Text = nombrechiffre & " x"
                        fenetre.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        'si on ouvre la fenetre en haut ou en bas
        If trg1 = 0 And trg2 = 0 Then
            ' Third attempt, reached only when neither side attempt snapped: the piece is tried
            ' one row below a neighbour. This uses that neighbour's b side, which must be colour 3
            ' or 4.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle39_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b" 'ici on a les 2 dernier chiffre du nom du triangle pour définir la couleur
                                couleur_triangle()
                                ' Subtracting 53 compares the drop with the spot one row below the
                                ' candidate. Example: a candidate at Top 100, Left 200 and the
                                ' piece at Top 160, Left 195 give 160 - 100 - 53 = 7 and -5, both
                                ' in range. The piece then snaps to Top 153, Left 200.
                                If triangle39_6.Top - ctrl.Top - 53 <= 10 And triangle39_6.Top - ctrl.Top - 53 >= -10 And triangle39_6.Left - ctrl.Left <= 10 And triangle39_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b" 'ici on a les 2 dernier chiffre du nom du triangle pour définir le prix
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle39_6.Top = ctrl.Top + 53
                                        triangle39_6.Left = ctrl.Left
                                        triangle39_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        ' A wrong colour on this first neighbour sends the piece
                                        ' back. This is the last attempt, so the release ends with
                                        ' no fit.
                                        triangle39_6.Top = triangle39_1.Top
                                        triangle39_6.Left = triangle39_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Follow-up neighbours of the below fit are looked for on the piece's new row. One is
            ' exactly 30 pixels to the left with a d side of colour 1 or 4 (chiffre3d, trd3); the
            ' other is exactly 30 pixels to the right with a g side of colour 2 or 4 (chiffre4g,
            ' trh3).
            If trg3 = 1 Then
                'On recherche s'il est posé au dessus d'une case
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d" 'ici on a les 2 dernier chiffre du nom du triangle pour définir la couleur
                                    couleur_triangle()
                                    If triangle39_6.Left - 30 = ctrl2.Left And triangle39_6.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d" 'ici on a les 2 dernier chiffre du nom du triangle pour définir le prix
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle39_6.Top = triangle39_1.Top
                                            triangle39_6.Left = triangle39_1.Left
                                            triangle39_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' In this attempt trh3 marks the right-hand neighbour, so row 3 of this window holds a
            ' side value rather than the value of a piece above.
            If trg3 = 1 Then
                'On recherche s'il est posé au dessus d'une case
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g" 'ici on a les 2 dernier chiffre du nom du triangle pour définir la couleur
                                    couleur_triangle()
                                    If triangle39_6.Left + 30 = ctrl3.Left And triangle39_6.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g" 'ici on a les 2 dernier chiffre du nom du triangle pour définir le prix
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle39_6.Top = triangle39_1.Top
                                            triangle39_6.Left = triangle39_1.Left
                                            triangle39_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The occupied-spot check is repeated for the below snap, before this window opens.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle39_6.Top = ctrl4.Top And triangle39_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle39_6" Then
                                    triangle39_6.Enabled = True
                                    triangle39_6.Top = triangle39_1.Top
                                    triangle39_6.Left = triangle39_1.Left
                                    triangle39_6.Enabled = True

                                    'On sort de la sub
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            'il permet de faire appartatre la bonne triangle3:
            If trg3 = 1 Then
                ' Rows for the below fit: row 1 pairs the upper neighbour's b value with the
                ' piece's h value, row 2 the left neighbour's d value with the piece's g value,
                ' and row 3 the right neighbour's g value with the piece's d value.
                Dim fenetre As New calculseul
                fenetre.Show()
                Timer2.Enabled = True
                valide.Text = "1"
                'PAS GAUCHE
                If operation = 1 Then ' ici on sait que les 2 chiffre s'additionne
                    ' chiffre2b comes from the neighbour the piece was snapped under. For - and :
                    ' the greater operand still goes first.
                    fenetre.chiffre1.Text = chiffre2b
                    fenetre.chiffre2.Text = chiffre1h
                    fenetre.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        fenetre.chiffre1.Text = chiffre2b
                        fenetre.chiffre2.Text = chiffre1h
                    Else
                        fenetre.chiffre1.Text = chiffre1h
                        fenetre.chiffre2.Text = chiffre2b
                    End If
                    fenetre.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        fenetre.chiffre1.Text = chiffre2b
                        fenetre.chiffre2.Text = chiffre1h
                    Else
                        fenetre.chiffre1.Text = chiffre1h
                        fenetre.chiffre2.Text = chiffre2b
                    End If
                    fenetre.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        fenetre.chiffre1.Text = chiffre2b
                        fenetre.chiffre2.Text = chiffre1h
                    Else
                        fenetre.chiffre1.Text = chiffre1h
                        fenetre.chiffre2.Text = chiffre2b
                    End If
                    fenetre.signe1.Text = ":"
                End If

                'PAS DROIT
                If trd3 = 1 Then
                    If operation = 1 Then ' ici on sait que les 2 chiffre s'additionne
                        fenetre.chiffre3.Text = chiffre3d
                        fenetre.chiffre4.Text = chiffre1g
                        fenetre.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            fenetre.chiffre3.Text = chiffre3d
                            fenetre.chiffre4.Text = chiffre1g
                        Else
                            fenetre.chiffre3.Text = chiffre1g
                            fenetre.chiffre4.Text = chiffre3d
                        End If
                        fenetre.signe2.Text = ":"
                    End If
                End If

                'PAS HAUT
                If trh3 = 1 Then
                    If operation = 1 Then ' ici on sait que les 2 chiffre s'additionne
                        ' Row 3 here uses chiffre4g and chiffre1d, not the b and h values that the
                        ' other two windows use.
                        fenetre.chiffre5.Text = chiffre4g
                        fenetre.chiffre6.Text = chiffre1d
                        fenetre.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            fenetre.chiffre5.Text = chiffre4g
                            fenetre.chiffre6.Text = chiffre1d
                        Else
                            fenetre.chiffre5.Text = chiffre1d
                            fenetre.chiffre6.Text = chiffre4g
                        End If
                        fenetre.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            fenetre.chiffre5.Text = chiffre4g
                            fenetre.chiffre6.Text = chiffre1d
                        Else
                            fenetre.chiffre5.Text = chiffre1d
                            fenetre.chiffre6.Text = chiffre4g
                        End If
                        fenetre.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            fenetre.chiffre5.Text = chiffre4g
                            fenetre.chiffre6.Text = chiffre1d
                        Else
                            fenetre.chiffre5.Text = chiffre1d
                            fenetre.chiffre6.Text = chiffre4g
                        End If
                        fenetre.signe3.Text = ":"
                    End If
                End If

                'si aucune ligne par tel sens alors on met des "/"
                If trd3 = 0 Then
                    ' Blank rows and the total follow the same rules as in the other two windows,
                    ' keyed on trd3 and trh3.
                    fenetre.chiffre3.Text = "/"
                    fenetre.chiffre4.Text = "/"
                    fenetre.resultat2.Text = "/"
                    fenetre.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    fenetre.chiffre5.Text = "/"
                    fenetre.chiffre6.Text = "/"
                    fenetre.resultat3.Text = "/"
                    fenetre.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    fenetre.total.Text = "/"
                    fenetre.total.Enabled = False
                End If
                ' The nombrechiffre prefixes are again added only to rows that were filled.
                If chiffremultiple = 1 Then
                    fenetre.m1.Text = nombrechiffre & " x"
                    fenetre.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        fenetre.m3.Text = nombrechiffre & " x"
                        fenetre.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        fenetre.m5.Text = nombrechiffre & " x"
                        fenetre.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If

        ' No attempt snapped, so the piece is moved back to triangle39_1's position. The rejection
        ' and occupied-spot paths have already returned earlier.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle39_6.Top = triangle39_1.Top
            triangle39_6.Left = triangle39_1.Left
        End If

        ' Only a release that reaches this point after a snap adds one to compteurtriangle and
        ' shows it in compteur, even when a follow-up neighbour was missing. Any rejected or
        ' occupied drop has exited before this, so it is not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
