' Handles the mouse-up on the piece triangle3_2 in Panel1 by trying to lock it beside a disabled
' piece, which this code treats as already fixed, when that piece's touching edge has an accepted
' couleur value. It then checks the piece's other two edges against further fixed pieces and opens
' a calculseul window with one arithmetic row per matched edge. Placement is tried in a fixed
' order: a neighbour 30 pixels to the left, then 30 pixels to the right, then 53 pixels above.
' Each later attempt runs only if the earlier ones found nothing. Form-level fields carry the
' state between steps: the tr* flags record matches, couleur is tested after couleur_triangle, and
' chiffred, chiffreg and chiffreb are read after chiffrage. A wrong colour or an overlap sends the
' piece back to triangle3_1's position, and any successful placement raises the compteur counter.
Partial Public Class jeua4
    Inherits Form

    ''' <summary>
    ''' Every exit path either leaves the piece snapped and disabled or moves it back onto
    ''' triangle3_1's Top and Left. Only a path that reaches the end without Exit Sub can open a
    ''' calculseul window or change the counter.
    ''' </summary>
    Private Sub triangle3_2_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle3_2.MouseUpEvent
        ' Right button swaps the piece for triangle3_3. The rest of the handler does not run
        ' afterwards.
        If e.button = 2 Then
            ' The swap only toggles visibility and z-order. triangle3_2 keeps its current position
            ' and enabled state.
            triangle3_2.Visible = False
            triangle3_3.Visible = True
            triangle3_3.BringToFront()
            Exit Sub

        End If
        ' Only button 1 clears the shared _mouseDown flag. Any other button except 2 still runs
        ' the placement logic below without clearing it.
        If e.button = 1 Then
            _mouseDown = False

        End If
        ' The nine flags are cleared on every release. A match from an earlier drop must not make
        ' this drop open a calculation window or count as a placement. trg*, trd* and trh* go with
        ' the left-neighbour, right-neighbour and above-neighbour attempts, numbered 1, 2 and 3.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' The piece's own three edge numbers are reassigned on every call because the chiffre1*
        ' fields are form-level. A value left there by other code is overwritten before the rows
        ' below pair these numbers with the neighbours' numbers.
        chiffre1g = 1
        chiffre1d = 6
        chiffre1h = 7

        ' Builds every candidate name triangle1_1 through triangle61_5 with an odd suffix (1, 3,
        ' 5) and compares it against each control in Panel1. The search is a full scan of 61 x 3
        ' names times all panel controls, and it keeps going after a match.
        For a = 1 To 61
            For b = 1 To 5 Step 2 'for pour couleurdroite
                ' Names only in this odd-suffix family are candidates as the first neighbour.
                ' triangle3_2 itself has an even suffix, so it can never match itself here.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls 'controls pour couleurdroite
                    If ctrl.Name = triangle Then 'name pour couleurdroite


                        ' A neighbour counts only if it is disabled and the dropped piece's Top is
                        ' above socle1.Top minus one piece height. A piece released at or below
                        ' that line is never snapped here, and the code falls through to the next
                        ' attempts and finally the return to triangle3_1.
                        If ctrl.Enabled = False And triangle3_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from character 9 strips the 8-letter prefix "triangle". For
                            ' example, triangle12_3 gives "12_3" and couleur1 becomes "coul12_3d".
                            ' couleur_triangle is then called with that key, and couleur is tested
                            ' right after it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap test with a 10-pixel tolerance on both axes against the spot 30
                            ' pixels right of the neighbour. Example: a neighbour at Top 200, Left
                            ' 110 and the piece released at Top 205, Left 142 gives differences 5
                            ' and 2, so it matches and the piece moves to exactly 200 and 140.
                            If triangle3_2.Top - ctrl.Top <= 10 And triangle3_2.Top - ctrl.Top >= -10 And triangle3_2.Left - (ctrl.Left + 30) <= 10 And triangle3_2.Left - (ctrl.Left + 30) >= -10 Then 'confirmation
                                ' On this edge couleur 1 or 4 is accepted. 4 is accepted by every
                                ' edge test in this handler.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffre gets the same key as couleur1, and chiffrage is then
                                    ' called. Its result is read from chiffred for the "d" key,
                                    ' chiffreg for "g" and chiffreb for "b".
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is moved onto exact grid coordinates. The later
                                    ' neighbour tests use exact equality, not the 10-pixel
                                    ' tolerance, so they depend on this alignment.
                                    triangle3_2.Top = ctrl.Top
                                    triangle3_2.Left = ctrl.Left + 30
                                    ' Disabling marks the piece as fixed, the same state the
                                    ' searches look for in other pieces. It also means any later
                                    ' failure must re-enable it before sending it back.
                                    triangle3_2.Enabled = False
                                    trg1 = 1


                                Else 'mauvais couleur to origine
                                    ' The piece has not been disabled at this point, so only its
                                    ' position is restored. Returning here skips every later
                                    ' attempt, the calculation window and the counter.
                                    triangle3_2.Top = triangle3_1.Top
                                    triangle3_2.Left = triangle3_1.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' With the piece locked to a left neighbour, this search looks for a fixed piece starting
        ' exactly 30 pixels to its right at the same Top. Finding none leaves trd1 at 0, which is
        ' allowed and only blanks the second row.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2 'for pour couleurdroite
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls 'controls2 pour couleurgauche
                        If ctrl2.Name = triangle2 Then 'name2 pour couleurgauche
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is used because the piece was just aligned to
                                ' grid coordinates. A neighbour off by even one pixel is ignored
                                ' and counts as no neighbour, not as a wrong colour.
                                If triangle3_2.Left + 30 = ctrl2.Left And triangle3_2.Top = ctrl2.Top Then 'confirmation
                                    ' A present neighbour with the wrong couleur undoes the whole
                                    ' placement, even though the first edge matched.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g and chiffre1d form the second calculation row
                                        ' below.
                                        chiffre3g = chiffreg
                                        trd1 = 1



                                    Else 'mauvais couleur origine
                                        triangle3_2.Top = triangle3_1.Top
                                        triangle3_2.Left = triangle3_1.Left
                                        ' Re-enabling is required because the piece was disabled
                                        ' when it snapped. Without it, the piece would be returned
                                        ' but stay in the fixed state.
                                        triangle3_2.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Checks for a fixed piece exactly 53 pixels above at the same Left, whose "b" key is
        ' tested. 53 is the same vertical offset used by the third placement attempt.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2 'for pour couleurdroite
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls 'controls2 pour couleurbas
                        If ctrl3.Name = triangle3 Then 'name2 pour couleurbas
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle3_2.Top - 53 = ctrl3.Top And triangle3_2.Left = ctrl3.Left Then 'confirmation
                                    ' Accepts couleur 3 or 4 for this edge. trh1 then enables the
                                    ' third calculation row.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1



                                    Else 'mauvais couleur origine
                                        triangle3_2.Top = triangle3_1.Top
                                        triangle3_2.Left = triangle3_1.Left
                                        ' This failure mirrors the previous one: the position is
                                        ' restored and the piece re-enabled, so no partial
                                        ' placement survives a wrong colour.
                                        triangle3_2.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        ' Overlap check against the even-suffix family (_2, _4, _6). If the piece now sits exactly
        ' on a fixed piece of that family, it is sent back. This runs whether or not the piece
        ' snapped.
        For h = 1 To 61
            For i = 2 To 6 Step 2 'for sans couleur
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls 'control4 pour sans couleur
                    If ctrl4.Name = triangle4 Then 'name4 pour sans couleur
                        If ctrl4.Enabled = False Then
                            ' The name test excludes triangle3_2 itself. After snapping it is
                            ' disabled and would otherwise always match its own position and be
                            ' rejected.
                            If triangle3_2.Top = ctrl4.Top And triangle3_2.Left = ctrl4.Left And ctrl4.Name <> "triangle3_2" Then
                                triangle3_2.Enabled = True
                                triangle3_2.Top = triangle3_1.Top
                                triangle3_2.Left = triangle3_1.Left
                                triangle3_2.Enabled = True
                                ' Leaving here after a successful snap drops that placement. No
                                ' window is opened and the counter is not raised.
                                Exit Sub
                            End If

                        End If
                    End If
                Next
            Next
        Next

        ' The window opens only if the left-neighbour attempt succeeded. The fields are filled
        ' after Show, on a new calculseul instance created for each placement.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' Values 1 to 4 choose +, -, x and :. For any other operation value, no branch writes
            ' chiffre1, chiffre2 or signe1.
            If operation = 1 Then

                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, so the shown difference is never
                ' negative. Example: chiffre2d = 3 and chiffre1g = 1 shows 3 - 1. Equal values
                ' take the Else branch, which gives the same result.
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
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. That is an even coin flip deciding which factor is shown first.
                mul = Int((2 * Rnd()) + 1) 'ners 2 chiffres
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division puts the larger number first as dividend, in the same way as
                ' subtraction.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d

                End If

                calcul.signe1.Text = ":"

            End If
            'deuxieme chiffre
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
                    '2 nombre 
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

            ' The third row pairs the above-neighbour's "b" number with the piece's own chiffre1h.
            ' Its ordering rules per operation are the same as for the first row.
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

                    mul = Int((2 * Rnd()) + 1) 'ners 2 chiffres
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
            ' A missing right neighbour blanks the second row with "/" and disables its result
            ' box, so no answer can be typed there.
            If trd1 = 0 Then
                calcul.chiffre3.Text = "/"
                calcul.chiffre4.Text = "/"
                calcul.resultat2.Text = "/"
                calcul.resultat2.Enabled = False

            End If
            ' This does the same for a missing neighbour above, on the third row.
            If trh1 = 0 Then
                calcul.chiffre5.Text = "/"
                calcul.chiffre6.Text = "/"
                calcul.resultat3.Text = "/"
                calcul.resultat3.Enabled = False

            End If
            ' With only the first row filled, the total box is also blanked and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False

            End If
            ' When chiffremultiple is 1, each filled row's labels get a prefix such as "3 x" for
            ' nombrechiffre 3. m1 and m2 are always set, while m3 to m6 are set only for rows that
            ' matched.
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
        ' Second attempt, reached only when no left neighbour was found. It looks for a fixed
        ' piece 30 pixels to the right, whose "g" key is tested.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2 'for pour couleurdroite
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls 'controls pour couleurdroite
                        If ctrl.Name = triangle Then 'name pour couleurdroite
                            If ctrl.Enabled = False And triangle3_2.Top < socle1.Top - triangle1_1.Height Then
                                ' The key here ends in "g" instead of "d" because the neighbour
                                ' now touches the piece from the other side.
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' This uses the same 10-pixel tolerance as the first attempt, but
                                ' the target spot is 30 pixels left of the neighbour. Example: a
                                ' neighbour at Left 170 and a drop at Left 135 gives a difference
                                ' of -5, so the piece snaps to Left 140.
                                If triangle3_2.Top - ctrl.Top <= 10 And triangle3_2.Top - ctrl.Top >= -10 And triangle3_2.Left - (ctrl.Left - 30) <= 10 And triangle3_2.Left - (ctrl.Left - 30) >= -10 Then 'confirmation
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle3_2.Top = ctrl.Top
                                        ' Grid alignment again makes the exact-equality tests
                                        ' below possible.
                                        triangle3_2.Left = ctrl.Left - 30
                                        triangle3_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is never reset in
                                        ' this handler.
                                        gauche = 1

                                    Else 'mauvais couleur to origine
                                        triangle3_2.Top = triangle3_1.Top
                                        triangle3_2.Left = triangle3_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' After locking to the right neighbour, this searches for a fixed piece exactly 30
            ' pixels to the left, tested on its "d" key with couleur 1 or 4.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2 'for pour couleurdroite
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls 'controls2 pour couleurgauche
                            If ctrl2.Name = triangle2 Then 'name2 pour couleurgauche
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' Again an exact position match is needed. A missing neighbour
                                    ' just leaves trd2 at 0.
                                    If triangle3_2.Left - 30 = ctrl2.Left And triangle3_2.Top = ctrl2.Top Then 'confirmation
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1


                                        Else 'mauvais couleur origine
                                            triangle3_2.Top = triangle3_1.Top
                                            triangle3_2.Left = triangle3_1.Left
                                            triangle3_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The above-neighbour check repeats the first attempt's rule: exact offset 53, "b"
            ' key, couleur 3 or 4. It writes the same chiffre4b field.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2 'for pour couleurdroite
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls 'controls2 pour couleurbas
                            If ctrl3.Name = triangle3 Then 'name2 pour couleurbas
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle3_2.Top - 53 = ctrl3.Top And triangle3_2.Left = ctrl3.Left Then 'confirmation
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            ' chiffre4b is shared with the first attempt. Only one
                                            ' attempt can run per drop, so the value read later is
                                            ' the one set here.
                                            chiffre4b = chiffreb
                                            trh2 = 1


                                        Else 'mauvais couleur origine
                                            triangle3_2.Top = triangle3_1.Top
                                            triangle3_2.Left = triangle3_1.Left
                                            triangle3_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next


            End If
            ' The same self-excluding overlap check as before, now applied after the
            ' right-neighbour attempt.
            For h = 1 To 61
                For i = 2 To 6 Step 2 'for pour couleurdroite
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls 'control4 pour couleurcentre
                        If ctrl4.Name = triangle4 Then 'name4 pour couleurcentre
                            If ctrl4.Enabled = False Then
                                If triangle3_2.Top = ctrl4.Top And triangle3_2.Left = ctrl4.Left And ctrl4.Name <> "triangle3_2" Then
                                    triangle3_2.Enabled = True
                                    triangle3_2.Top = triangle3_1.Top
                                    triangle3_2.Left = triangle3_1.Left
                                    triangle3_2.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' The window layout matches the first attempt, but row one pairs chiffre2g with
            ' chiffre1d and row two pairs chiffre3d with chiffre1g. The sides are swapped because
            ' the anchor neighbour is on the other side.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger value goes first. Example: chiffre2g = 4 and chiffre1d = 6 shows
                    ' 6 - 4.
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

                    mul = Int((2 * Rnd()) + 1) 'ners 2 chiffres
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
                        '2 nombre 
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

                ' The third row is built from chiffre4b and chiffre1h, as in the first attempt.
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
                        '2 nombre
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

                ' This applies the same blanking rules as before, keyed on trd2 and trh2.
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
                ' The "x" prefixes are applied only to rows that hold numbers.
                If chiffremultiple = 1 Then
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        ' Third attempt, reached only when neither side neighbour was found. It looks for a fixed
        ' piece 53 pixels above, tested on its "b" key with couleur 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2 'for pour couleurdroite
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls 'controls pour couleurdroite
                        If ctrl.Name = triangle Then 'name pour couleurdroite
                            ' This keeps the same height guard against socle1 as the other
                            ' first-step searches.
                            If ctrl.Enabled = False And triangle3_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The tolerance window is centred 53 pixels below the neighbour's
                                ' Top. Example: a neighbour Top of 200 and a drop at 258 gives 258
                                ' - 200 - 53 = 5, which matches, and the piece snaps to 253.
                                If triangle3_2.Top - ctrl.Top - 53 <= 10 And triangle3_2.Top - ctrl.Top - 53 >= -10 And triangle3_2.Left - ctrl.Left <= 10 And triangle3_2.Left - ctrl.Left >= -10 Then 'confirmation
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The piece is placed directly below the neighbour with
                                        ' the same Left, so the exact side-neighbour tests that
                                        ' follow can work.
                                        triangle3_2.Top = ctrl.Top + 53
                                        triangle3_2.Left = ctrl.Left
                                        triangle3_2.Enabled = False
                                        trg3 = 1


                                    Else 'mauvais couleur to origine
                                        triangle3_2.Top = triangle3_1.Top
                                        triangle3_2.Left = triangle3_1.Left
                                        Exit Sub

                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' With the piece locked below a neighbour, this checks for a fixed piece exactly 30
            ' pixels to the left, using its "d" key.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2 'for pour couleurdroite
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls 'controls2 pour couleurgauche
                            If ctrl2.Name = triangle2 Then 'name2 pour couleurgauche
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' A match sets chiffre3d, which fills the second row paired
                                    ' with chiffre1g.
                                    If triangle3_2.Left - 30 = ctrl2.Left And triangle3_2.Top = ctrl2.Top Then 'confirmation
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1


                                        Else 'mauvais couleur origine
                                            triangle3_2.Top = triangle3_1.Top
                                            triangle3_2.Left = triangle3_1.Left
                                            triangle3_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' This checks for a fixed piece exactly 30 pixels to the right, using its "g" key. A
            ' match fills the third row.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2 'for pour couleurdroite
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls 'controls2 pour couleurgauche
                            If ctrl3.Name = triangle3 Then 'name2 pour couleurgauche
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Here the third row comes from a side neighbour, not from one
                                    ' above, so it pairs chiffre4g with chiffre1d.
                                    If triangle3_2.Left + 30 = ctrl3.Left And triangle3_2.Top = ctrl3.Top Then 'confirmation
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            ' chiffre4g is set only on this path, and the third
                                            ' row of this attempt's window reads it.
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else 'mauvais couleur origine
                                            triangle3_2.Top = triangle3_1.Top
                                            triangle3_2.Left = triangle3_1.Left
                                            triangle3_2.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next

            End If
            ' The same self-excluding overlap check as before, now run after the above-neighbour
            ' attempt.
            For h = 1 To 61
                For i = 2 To 6 Step 2 'for pour couleurdroite
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls 'control4 pour couleurcentre
                        If ctrl4.Name = triangle4 Then 'name4 pour couleurcentre
                            If ctrl4.Enabled = False Then
                                If triangle3_2.Top = ctrl4.Top And triangle3_2.Left = ctrl4.Left And ctrl4.Name <> "triangle3_2" Then
                                    triangle3_2.Enabled = True
                                    triangle3_2.Top = triangle3_1.Top
                                    triangle3_2.Left = triangle3_1.Left
                                    triangle3_2.Enabled = True
                                    Exit Sub
                                End If

                            End If
                        End If
                    Next
                Next
            Next
            ' Row one pairs the above-neighbour's chiffre2b with the piece's chiffre1h. Rows two
            ' and three come from the side neighbours found after snapping.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                ' The operator and ordering rules are the same as in the other two windows: +
                ' keeps the order, - and : put the larger first, and x is ordered at random.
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
                    mul = Int((2 * Rnd()) + 1) 'ners 2 chiffres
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
                ' The second row pairs chiffre3d with chiffre1g, in the same way as the
                ' right-neighbour attempt.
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
                        '2 nombre 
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
                ' The third row pairs chiffre4g with chiffre1d and follows the same ordering rules
                ' as the rows above.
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
                        '2 nombre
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
                ' Missing side neighbours blank their rows in the same way as in the other
                ' attempts.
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
                    calcul.m1.Text = nombrechiffre & " x"
                    calcul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calcul.m3.Text = nombrechiffre & " x"
                        calcul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calcul.m5.Text = nombrechiffre & " x"
                        calcul.m6.Text = nombrechiffre & " x"
                    End If

                End If
            End If
        End If
        ' No attempt snapped, for example after a drop below the socle line or away from any fixed
        ' piece. The piece goes back to triangle3_1's position and stays enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle3_2.Top = triangle3_1.Top
            triangle3_2.Left = triangle3_1.Left
        End If

        ' The counter rises once per successful placement that reaches this line. A placement
        ' undone by a wrong colour or an overlap left through Exit Sub earlier and is not counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
