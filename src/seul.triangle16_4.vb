' Handles the mouse release on the draggable triangle triangle16_4 of the seul form. A
' right-button release swaps it for triangle16_5. Otherwise it tries to lock the piece against a
' triangle already lying on Panel1. Placed pieces are found by rebuilding control names of the
' form triangle{n}_{k} and matching Enabled = False. The piece snaps to the right of such a
' neighbor, to its left, or below it, tried in that order, and only when the couleur value read
' after couleur_triangle suits the touching side. Once anchored, its two other sides are checked
' against neighbors at fixed offsets of 30 and 53 pixels; each neighbor digit, read after
' chiffrage, is paired with this piece's own digits 8, 2 and 5 in a calculseul dialog whose sign
' depends on operation. A colour mismatch or an exact overlap with an even-numbered triangle sends
' the piece back to triangle16_1's position and leaves the handler, while a successful placement
' increments compteurtriangle.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    'évènement de relâchement de la souris=> déplacement du triangle
    'appel du calcul après déplacement 
    'appel des procédures : calcul,chiffrage,couleur_triangle 

    Private Sub triangle16_4_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle16_4.MouseUpEvent
        'e.button : bouton de souris gauche (1)
        ' bouton de souris droit (2)

        If e.button = 2 Then
            ' A right-button release only swaps the visible piece: triangle16_4 is hidden and
            ' triangle16_5 is shown in its place, with no placement test, dialog or counter
            ' update.
            triangle16_4.Visible = False
            triangle16_5.Visible = True
            ' BringToFront keeps the newly shown triangle16_5 drawn above any overlapping control
            ' in the panel, so it is the one the user sees and can grab next.
            triangle16_5.BringToFront()
            ' Leaving here is what stops a right release from being treated as a drop; without it
            ' the snapping tests below would run on the hidden piece.
            Exit Sub
        End If

        If e.button = 1 Then
            ' Only a left release clears _mouseDown. The placement tests that follow run for any
            ' button value other than 2.
            _mouseDown = False

        End If

        'Initialisation des drapeaux
        trg1 = 0
        ' The nine flags are form-level fields, so they keep their values between releases.
        ' Without this reset, a 1 left over from an earlier drop would reopen the dialog or bump
        ' the counter for a piece that no longer touches anything.
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        'chiffre2d (unité de début) => colorié gauche triangle supérieur
        'chiffre1g (dizaine de début) => colorié droit triangle inférieur gauche
        'chiffre1h (centaine de début) => colorié gauche triangle inférieur droit 
        chiffre1g = 8
        ' These are the three digits carried by this piece itself: 8 on its g side, 2 on its d
        ' side and 5 on its h side. Each neighbor digit found below is paired with the digit of
        ' the side it touches.
        chiffre1d = 2
        chiffre1h = 5

        'test triangle supérieur
        For a = 1 To 61

            ' Step 2 restricts the scan to suffixes 1, 3 and 5, so the names built run from
            ' triangle1_1 to triangle61_5, 183 names in all. Each name costs a full pass over
            ' Panel1.Controls; even suffixes are checked separately by the overlap test further
            ' down.
            For b = 1 To 5 Step 2

                ' The name is rebuilt from the loop counters, and the inner For Each finds the
                ' control whose Name matches it. A name with no such control simply matches
                ' nothing.
                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls
                    ' A control counts as a candidate only when it is disabled, which this code
                    ' uses to mark a piece already placed. The drop must also be high enough: with
                    ' socle1.Top = 500 and a piece height of 50 (taken from triangle1_1),
                    ' triangle16_4.Top must be below 450 for any snap to happen.
                    If ctrl.Name = triangle And ctrl.Enabled = False And triangle16_4.Top < socle1.Top - Me.triangle1_1.Height Then
                        ' Mid from position 9 skips the eight letters of "triangle", so
                        ' "triangle16_2" gives "16_2" and couleur1 becomes "coul16_2d", naming the
                        ' d side of that neighbor.
                        couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                        couleur_triangle()
                        ' The drop is accepted within 10 pixels in each direction of the slot just
                        ' right of the neighbor. Example: neighbor at Left 100, Top 200 gives a
                        ' slot at Left 130, Top 200; a drop at Left 135, Top 195 differs by 5 and
                        ' -5 and passes.
                        If triangle16_4.Top - ctrl.Top <= 10 And triangle16_4.Top - ctrl.Top >= -10 And triangle16_4.Left - (ctrl.Left + 30) <= 10 And triangle16_4.Left - (ctrl.Left + 30) >= -10 Then

                            ' For a right-hand slot, only colour codes 3 or 4 are accepted on the
                            ' neighbor's d side. Code 4 is accepted by every side test in this
                            ' handler.
                            If couleur = 3 Or couleur = 4 Then
                                chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                ' chiffrage is called with chiffre naming the same d side, and the
                                ' digit is then read from chiffred.
                                chiffrage()
                                chiffre2d = chiffred

                                ' The piece is moved exactly onto the slot, Top equal to the
                                ' neighbor and Left 30 pixels further. Every later neighbor test
                                ' relies on this, since those tests compare positions with strict
                                ' equality instead of the 10-pixel tolerance.
                                triangle16_4.Top = ctrl.Top
                                triangle16_4.Left = ctrl.Left + 30
                                ' Disabling the piece marks it as placed, the same Enabled = False
                                ' test this code uses to recognise pieces on the board. The later
                                ' rejection paths have to turn it back on.
                                triangle16_4.Enabled = False
                                trg1 = 1
                            Else
                                ' A touching but incompatible colour sends the piece back to
                                ' triangle16_1's position and leaves at once, so no flag is set,
                                ' no dialog opens and the counter is unchanged.
                                triangle16_4.Top = triangle16_1.Top
                                triangle16_4.Left = triangle16_1.Left
                                Exit Sub
                            End If

                        End If

                    End If
                Next
            Next
        Next

        'si le triangle de dizaines est identifié, on teste si un triangle des unités est aussi identifié
        If trg1 = 1 Then

            ' The second neighbor is looked for only after the piece has been anchored by the
            ' first, because its position is computed from the snapped coordinates.
            For c = 1 To 61

                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 And ctrl2.Enabled = False Then
                            ' The g side of this candidate is read, because a triangle lying to
                            ' the right touches this piece's d side with its own g side.
                            couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                            couleur_triangle()

                            ' The match must be exact. Example: with the piece snapped at Left
                            ' 130, Top 200, only a placed triangle at Left 160, Top 200 is taken
                            ' as its right-hand neighbor.
                            If (triangle16_4.Left + 30 = ctrl2.Left And triangle16_4.Top = ctrl2.Top) Then
                                ' The g side of this right-hand neighbor is accepted only with
                                ' colour codes 2 or 4; the digit read after chiffrage is then kept
                                ' in chiffre3g for the second row of the dialog.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                    chiffrage()
                                    chiffre3g = chiffreg
                                    trd1 = 1

                                Else
                                    triangle16_4.Top = triangle16_1.Top
                                    triangle16_4.Left = triangle16_1.Left
                                    ' The piece was disabled when it snapped, so rejecting it here
                                    ' must re-enable it, or it would stay marked as placed while
                                    ' sitting back at triangle16_1's position.
                                    triangle16_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        'test de la centaine
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 And ctrl3.Enabled = False Then
                            ' The b side of the candidate is read, because the triangle sitting
                            ' directly above touches this piece along that side.
                            couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                            couleur_triangle()
                            ' The neighbor above lies exactly 53 pixels higher at the same Left.
                            ' Example: the piece at Top 200, Left 130 matches only a placed
                            ' triangle at Top 147, Left 130.
                            If triangle16_4.Top - 53 = ctrl3.Top And triangle16_4.Left = ctrl3.Left Then
                                ' The b side is accepted only with colour codes 1 or 4; its digit
                                ' goes into chiffre4b for the third row and sets trh1.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                    chiffrage()
                                    chiffre4b = chiffreb
                                    trh1 = 1

                                Else
                                    triangle16_4.Top = triangle16_1.Top
                                    triangle16_4.Left = triangle16_1.Left
                                    triangle16_4.Enabled = True
                                    Exit Sub
                                End If

                            End If

                        End If

                    Next
                Next
            Next


        End If

        'Test du triangle central si chiffre des dizaines et/ou unités et/ou centaines est activé
        For h = 1 To 61
            ' Step 2 from 2 gives suffixes 2, 4 and 6. This pass runs even when trg1 is 0, and it
            ' includes triangle16_4 itself, which is why its own name is excluded below.
            For i = 2 To 6 Step 2


                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 And ctrl4.Enabled = False Then

                        ' An exact overlap with another even-suffixed placed triangle rejects the
                        ' drop. triangle16_4 must be excluded by name because, once disabled by
                        ' the snap, it would otherwise match its own position and always be
                        ' rejected.
                        If triangle16_4.Top = ctrl4.Top And triangle16_4.Left = ctrl4.Left And ctrl4.Name <> "triangle16_4" Then 'si les triangles sont en 2 étages imbriqués
                            ' Enabled is restored before the move so the returned piece is no
                            ' longer seen as placed; the second identical assignment has no
                            ' further effect.
                            triangle16_4.Enabled = True
                            triangle16_4.Top = triangle16_1.Top
                            triangle16_4.Left = triangle16_1.Left
                            triangle16_4.Enabled = True
                            ' Leaving here also skips the dialog and the counter, even though the
                            ' side tests above may have set trg1, trd1 or trh1.
                            Exit Sub 'on quitte la procédure

                        End If

                    End If

                Next
            Next
        Next

        'affichage de la boite dialogue si addition triangle centrale et/ou dizaine et unité et/ou centaine
        If trg1 = 1 Then
            ' A new calculseul dialog is created and shown each time a piece is accepted through
            ' its left neighbor. The steps after Show fill its rows, and operation decides the
            ' sign.
            Dim calcul As New calculseul()
            calcul.Show()
            ' Timer2 is started and valide set to "1" whenever a dialog is opened; the same pair
            ' of steps appears in each of the three placement branches.
            Timer2.Enabled = True
            valide.Text = "1"


            'résultat = à additionner au Top si activé
            If operation = 1 Then
                ' For addition, the first row always holds the neighbor's digit first and this
                ' piece's g digit (8) second.
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction, the value that compares greater goes first. Example: chiffre2d
                ' = 3 and chiffre1g = 8 fails the test, so the row reads 8 - 3.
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
                ' Rnd returns a value from 0 up to but not including 1, so 2 * Rnd() + 1 lies in
                ' [1, 3) and Int gives 1 or 2. Example: Rnd = 0.7 gives 2.4, so mul = 2 and this
                ' piece's digit is shown first.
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
                ' Division uses the same ordering as subtraction, placing the value that compares
                ' greater before the ":" sign.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g

                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If

            'résultat = à additionner au Top si activé
            If trd1 = 1 Then
                ' The second row is filled only when a right-hand neighbor was accepted, pairing
                ' its g digit in chiffre3g with this piece's d digit, 2.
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

            If trh1 = 1 Then
                ' The third row pairs the digit of the triangle above (chiffre4b) with this
                ' piece's h digit, 5, and is filled only when trh1 was set.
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
            'pour chaque boite de dialogue non utilisée "/" est affiché et grisée
            If trd1 = 0 Then
                ' Rows left empty show "/" in both operands and in their result box. Disabling the
                ' result box means nothing can be typed where no sum was set.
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

            'le "/" est aussi accessible après remise à zéro des boites de dialogue
            If trd1 = 0 And trh1 = 0 Then
                ' The total box is disabled only when neither extra row is filled, that is when
                ' the dialog holds the first row alone.
                calcul.total.Text = "/"
                calcul.total.Enabled = False

            End If

            'si opération multiplicative activée les chiffres multiplicateur sont affichés
            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, each filled row gets the nombrechiffre prefix; m3 to
                ' m6 are written only for rows that were actually filled, so empty rows keep their
                ' "/" layout.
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

        'si triangle des dizaines non activé
        'est ce qu'un triangle est 2 crans à droite?
        'chiffre2g (gauche)

        If trg1 = 0 Then
            ' This branch is tried only when no neighbor was found to the left, so the three
            ' anchoring branches are exclusive: left neighbor first, then right, then above.
            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle And ctrl.Enabled = False And triangle16_4.Top < socle1.Top - Me.triangle1_1.Height Then
                            ' The candidate's g side is read this time, because the piece is
                            ' dropped to the left of it, where its own d side touches that g side.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                            couleur_triangle()
                            ' The slot now lies 30 pixels left of the neighbor, with the same
                            ' 10-pixel tolerance. Example: neighbor at Left 100 gives a slot at
                            ' Left 70, so a drop at Left 75 passes.
                            If triangle16_4.Top - ctrl.Top <= 10 And triangle16_4.Top - ctrl.Top >= -10 And triangle16_4.Left - (ctrl.Left - 30) <= 10 And triangle16_4.Left - (ctrl.Left - 30) >= -10 Then

                                ' The neighbor's g side must carry colour code 2 or 4; its digit
                                ' is stored in chiffre2g and the piece snaps to Left - 30 and is
                                ' disabled.
                                If couleur = 2 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                    chiffrage()
                                    chiffre2g = chiffreg
                                    triangle16_4.Top = ctrl.Top
                                    triangle16_4.Left = ctrl.Left - 30
                                    triangle16_4.Enabled = False
                                    trg2 = 1
                                    ' gauche is set to 1 only on this path, recording that the
                                    ' piece was anchored to the left of its neighbor.
                                    gauche = 1
                                Else
                                    ' As in the first scan, a colour mismatch returns the piece to
                                    ' triangle16_1's position and leaves; the piece has not been
                                    ' disabled yet on this path.
                                    triangle16_4.Top = triangle16_1.Top
                                    triangle16_4.Left = triangle16_1.Left
                                    Exit Sub
                                End If

                            End If

                        End If
                    Next
                Next
            Next
            'si chiffre des dizaines = 0
            'test des unités
            'chiffre3d (droite)
            If trg2 = 1 Then

                ' With the piece anchored to the left of a neighbor, the other horizontal neighbor
                ' is searched 30 pixels further left, and its d side is read.
                For c = 1 To 61

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 And ctrl2.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                couleur_triangle()

                                ' This is an exact match. Example: the piece at Left 70, Top 200
                                ' pairs only with a placed triangle at Left 40, Top 200.
                                If triangle16_4.Left - 30 = ctrl2.Left And triangle16_4.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                        chiffrage()
                                        ' Colour codes 3 or 4 accept the d side; its digit goes to
                                        ' chiffre3d and later pairs with this piece's g digit, 8.
                                        chiffre3d = chiffred
                                        trd2 = 1

                                    Else
                                        triangle16_4.Top = triangle16_1.Top
                                        triangle16_4.Left = triangle16_1.Left
                                        ' Re-enabling undoes the snap made above, so the piece
                                        ' does not stay marked as placed after being sent back.
                                        triangle16_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If
            'si chiffres des dizaines et des unités =0
            'test de la centaine
            'chiffre4b (gauche)
            If trg2 = 1 Then
                ' The test for the triangle above is the same as in the first branch: 53 pixels
                ' higher, same Left, b side with colour 1 or 4. It fills the same chiffre4b field.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 And ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle16_4.Top - 53 = ctrl3.Top And triangle16_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh2 = 1

                                    Else
                                        triangle16_4.Top = triangle16_1.Top
                                        triangle16_4.Left = triangle16_1.Left
                                        ' The piece is re-enabled before the handler leaves, since
                                        ' the left-side snap disabled it.
                                        triangle16_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next


            End If


            'Test du triangle central avec centaine activé
            For h = 1 To 61
                ' The overlap test is repeated for this branch, again excluding triangle16_4 by
                ' name because the snap has just disabled it.
                For i = 2 To 6 Step 2


                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 And ctrl4.Enabled = False Then

                            If triangle16_4.Top = ctrl4.Top And triangle16_4.Left = ctrl4.Left And ctrl4.Name <> "triangle16_4" Then 'si les triangles sont en 2 étages imbriqués
                                triangle16_4.Enabled = True

                                triangle16_4.Top = triangle16_1.Top
                                triangle16_4.Left = triangle16_1.Left
                                triangle16_4.Enabled = True
                                ' Leaving here skips the dialog and counter even if trg2 was set,
                                ' so an overlapping drop never counts.
                                Exit Sub 'on quitte la procédure
                            End If
                        End If
                    Next
                Next
            Next

            'affichage de la boite dialogue si addition triangle centrale et/ou dizaines et/ou centaines
            If trg2 = 1 Then
                ' The dialog rows for this branch are: the right-hand neighbor's g digit against
                ' this piece's d digit 2, the left neighbor's d digit against 8, and the digit
                ' above against 5.
                Dim calcul As New calculseul()
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                'résultat = à additionner au Top si activé
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction again places the value that compares greater first. Example:
                    ' chiffre2g = 6 against chiffre1d = 2 gives 6 - 2.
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
                    ' Int(2 * Rnd() + 1) gives 1 or 2, so the order of the two factors is a coin
                    ' toss; Randomize reseeds the generator before the draw.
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

                'résultat = à additionner au Top si activé
                If trd2 = 1 Then
                    ' The second row appears only when a left-hand neighbor was found, pairing
                    ' chiffre3d with this piece's g digit, 8.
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

                ' The third row uses chiffre4b and chiffre1h exactly as in the first branch,
                ' filled only when trh2 was set.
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
                ' Empty rows are marked with "/" and their result boxes disabled, matching the
                ' layout used in the first branch.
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

                ' The total box is disabled only when both optional rows are empty.
                If trd2 = 0 And trh2 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False

                End If

                ' Multiplier prefixes are written for the first row always and for rows two and
                ' three only when they were filled.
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

        'si triangle des dizaines et unités non activés
        'est ce qu'un triangle est 2 trous en bas ?

        'test trg3
        If trg1 = 0 And trg2 = 0 Then 'test sens bas

            ' This last branch is reached only when neither horizontal neighbor anchored the
            ' piece. It looks for a placed triangle directly above, into whose lower slot the
            ' piece drops.
            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle And ctrl.Enabled = False And triangle16_4.Top < socle1.Top - Me.triangle1_1.Height Then
                            ' The candidate's b side is read, since the piece will sit beneath it.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                            couleur_triangle()
                            ' The slot lies 53 pixels below the neighbor with a 10-pixel
                            ' tolerance. Example: neighbor at Top 147, Left 130; a drop at Top
                            ' 206, Left 128 gives 206 - 147 - 53 = 6 and -2, so it passes.
                            If triangle16_4.Top - ctrl.Top - 53 <= 10 And triangle16_4.Top - ctrl.Top - 53 >= -10 And triangle16_4.Left - ctrl.Left <= 10 And triangle16_4.Left - ctrl.Left >= -10 Then

                                ' Only colour codes 1 or 4 accept the b side; its digit goes to
                                ' chiffre2b and the piece snaps to Top + 53 and is disabled.
                                If couleur = 1 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                    chiffrage()
                                    chiffre2b = chiffreb
                                    triangle16_4.Top = ctrl.Top + 53
                                    triangle16_4.Left = ctrl.Left
                                    triangle16_4.Enabled = False
                                    trg3 = 1
                                Else
                                    triangle16_4.Top = triangle16_1.Top
                                    triangle16_4.Left = triangle16_1.Left
                                    ' On a mismatch the piece has not yet been disabled, so it is
                                    ' only moved back before leaving.
                                    Exit Sub
                                End If

                            End If

                        End If
                    Next
                Next
            Next
            'si chiffre des dizaines et des unités =0
            'test des unités

            If trg3 = 1 Then

                ' Once the piece sits below a neighbor, a triangle 30 pixels to its left is tested
                ' through its d side, which touches this piece's g side.
                For c = 1 To 61

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 And ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                couleur_triangle()
                                ' This is an exact match. Example: the piece at Left 130, Top 200
                                ' pairs only with a placed triangle at Left 100, Top 200.
                                If triangle16_4.Left - 30 = ctrl2.Left And triangle16_4.Top = ctrl2.Top Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                        chiffrage()
                                        chiffre3d = chiffred
                                        ' The d digit is kept in chiffre3d, later shown against
                                        ' chiffre1g (8), and trd3 marks the second row as used.
                                        trd3 = 1
                                    Else
                                        triangle16_4.Top = triangle16_1.Top
                                        triangle16_4.Left = triangle16_1.Left
                                        ' Re-enabling reverses the disable done by the snap, so a
                                        ' rejected piece is movable again.
                                        triangle16_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            If trg3 = 1 Then

                ' The third side is tested against a triangle 30 pixels to the right, reading its
                ' g side with colour codes 2 or 4.
                For f = 1 To 61

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 And ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                couleur_triangle()
                                ' With the piece at Left 130, only a placed triangle at Left 160
                                ' on the same Top qualifies; its g digit goes to chiffre4g for the
                                ' third row.
                                If triangle16_4.Left + 30 = ctrl3.Left And triangle16_4.Top = ctrl3.Top Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                        chiffrage()
                                        chiffre4g = chiffreg
                                        trh3 = 1
                                    Else
                                        triangle16_4.Top = triangle16_1.Top
                                        triangle16_4.Left = triangle16_1.Left
                                        triangle16_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap test closes this branch, excluding triangle16_4 by name because it
            ' was disabled when it snapped.
            For h = 1 To 61
                For i = 2 To 6 Step 2


                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 And ctrl4.Enabled = False Then


                            If triangle16_4.Top = ctrl4.Top And triangle16_4.Left = ctrl4.Left And ctrl4.Name <> "triangle16_4" Then 'si les triangles sont en 2 étages imbriqués
                                triangle16_4.Enabled = True
                                triangle16_4.Top = triangle16_1.Top
                                triangle16_4.Left = triangle16_1.Left
                                triangle16_4.Enabled = True
                                ' Leaving here discards the placement: no dialog opens and
                                ' compteurtriangle is not increased.
                                Exit Sub 'on quitte la procédure
                            End If

                        End If
                    Next
                Next
            Next

            'affichage de la boite dialogue si addition triangle centrale et/ou dizaine ou unité ou centaine
            If trg3 = 1 Then
                ' The rows for this branch are: the digit above (chiffre2b) against this piece's h
                ' digit 5, the left neighbor against 8, and the right neighbor against 2.
                Dim calcul As New calculseul()
                calcul.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                'résultat = à additionner au Top
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Subtraction shows the value that compares greater first. Example: chiffre2b
                    ' = 2 against chiffre1h = 5 gives 5 - 2.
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
                    ' As elsewhere, mul is 1 or 2 and only decides which factor is written first.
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

                ' The second row holds the left neighbor's d digit against 8 and is filled only
                ' when trd3 was set.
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

                ' The third row holds the right neighbor's g digit against this piece's d digit,
                ' 2.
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
                ' Unused rows get "/" placeholders and disabled result boxes, as in the other two
                ' branches.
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

                ' The total box is disabled only when both the second and third rows are empty.
                If trd3 = 0 And trh3 = 0 Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False

                End If

                ' Multiplier prefixes follow the same rule as the other branches: row one always,
                ' rows two and three only when filled.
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

        ' When no branch anchored the piece, for example after a drop too far from any placed
        ' triangle, it is returned to triangle16_1's position. Its enabled state is left as it
        ' was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle16_4.Top = triangle16_1.Top
            triangle16_4.Left = triangle16_1.Left
        End If

        ' compteurtriangle grows by one for each accepted placement and is mirrored in compteur.
        ' Every rejection path left the handler earlier, so only a drop that passed all the tests
        ' reaches this point with a flag set.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
