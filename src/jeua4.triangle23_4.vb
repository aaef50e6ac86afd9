' Handles the release of the draggable triangle piece triangle23_4 on Panel1. It snaps the piece
' beside an already placed (disabled) piece and checks that the touching edges carry compatible
' colour codes. It then opens a calculseul form with one arithmetic exercise for each matched
' edge. Three anchor orders are tried in turn: a placed piece on the left, then one on the right,
' then one 53 pixels above, and each later order runs only when no earlier one anchored. Within an
' order the steps are: snap to the anchor, check the two other neighbours at exact positions,
' check that the spot is free, then fill the form; any colour mismatch or occupied spot sends the
' piece back to triangle23_1's position and ends the handler. State passes through shared fields:
' the tr* flags, couleur1 and couleur around couleur_triangle, chiffre and the chiffre* fields
' around chiffrage, and operation, chiffremultiple, nombrechiffre and compteurtriangle.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every neighbour edge number read through chiffrage is paired with this piece's own number on
    ''' the facing edge, and each pair becomes one exercise row. The code looks at button values 1
    ''' and 2 only: any button other than 2 runs the search, and only button 1 clears _mouseDown.
    ''' </summary>
    Private Sub triangle23_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle23_4.MouseUpEvent
        ' The right button swaps this piece for triangle23_5 and brings that one to the front. The
        ' left button ends the drag. The snap search below does not run after a right release.
        If e.button = 2 Then
            triangle23_4.Visible = False
            triangle23_5.Visible = True
            triangle23_5.BringToFront()
            Exit Sub
        End If
        ' _mouseDown is drag state kept outside this handler. Clearing it only for button 1 means
        ' a release with some other button still runs the search but leaves the flag as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' None of these nine flags is declared in this handler, so they would carry over from the
        ' previous release if not zeroed here. trgN records that order N anchored the piece, and
        ' trdN and trhN record that its second and third neighbours matched.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own edge numbers. By the pairings below, chiffre1g faces a
        ' neighbour on the left, chiffre1d faces one on the right, and chiffre1h faces the piece
        ' 53 pixels above.
        chiffre1g = 8
        chiffre1d = 7
        chiffre1h = 3
        ' Left-neighbour order. Candidate names triangle1_1 to triangle61_5, with odd suffixes 1,
        ' 3 and 5 only, are built one at a time, and the whole Panel1 collection is rescanned for
        ' each name to find the control that bears it.
        For a = 1 To 61 'recherche de la bonne place en Z1
            For b = 1 To 5 Step 2
                triangle = "triangle" + a.ToString + "_" + b.ToString
                For Each ctrl In Panel1.Controls 'balayage de toutes les pieces du panel
                    If ctrl.Name = triangle Then
                        ' A disabled control counts as placed, because this handler disables a
                        ' piece when it snaps. The Top test lets a drop count only when the piece
                        ' sits more than one triangle1_1 height above socle1's top, so drops lower
                        ' than that never snap.
                        If ctrl.Enabled = False And triangle23_4.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 strips the 8-letter prefix "triangle", so
                            ' triangle12_3 gives the key coul12_3d for that piece's right edge.
                            ' couleur is tested right after couleur_triangle runs on this key.
                            couleur1 = "coul" + Mid(triangle, 9, 12) + "d"
                            couleur_triangle()
                            ' The snap window is ±10 pixels in both axes around the spot 30 pixels
                            ' right of the placed piece, at its Top. Example: a placed piece at
                            ' Left 100, Top 200 and a drop at Left 136, Top 195 give 136 - 130 = 6
                            ' and 195 - 200 = -5, both in range, so the piece moves to Left 130,
                            ' Top 200.
                            If triangle23_4.Top - ctrl.Top <= 10 And triangle23_4.Top - ctrl.Top >= -10 And triangle23_4.Left - (ctrl.Left + 30) <= 10 And triangle23_4.Left - (ctrl.Left + 30) >= -10 Then 'aimantation en Z1
                                ' Right edges accept codes 3 and 4. Further down, left edges
                                ' accept 2 or 4 and bottom edges accept 1 or 4, so code 4 passes
                                ' on every edge.
                                If couleur = 3 Or couleur = 4 Then 'et bonne couleur trouvee et trg1=1 obligatoirement car trd1>0 ne peut se produire QUE si trg1=1
                                    ' chiffre gets the same key as couleur1. After chiffrage runs,
                                    ' the number is read from chiffred and kept in chiffre2d,
                                    ' which is paired with chiffre1g in row 1.
                                    chiffre = "coul" + Mid(triangle, 9, 12) + "d" 'rappel de la couleur choisie
                                    chiffrage()
                                    chiffre2d = chiffred 'pour opération interne bas
                                    triangle23_4.Top = ctrl.Top
                                    triangle23_4.Left = ctrl.Left + 30
                                    ' Locking the piece makes it a placed piece for later drops,
                                    ' since the searches only consider disabled controls.
                                    triangle23_4.Enabled = False 'verrou d'ou on retire le triangle
                                    trg1 = 1 'nécessaire pour la continuation du programme
                                Else
                                    ' The scan does not stop at the first hit. A wrong-coloured
                                    ' piece inside the window therefore sends this piece home and
                                    ' ends the handler even after an earlier hit in the same scan
                                    ' snapped it. No exercise or counter change follows.
                                    triangle23_4.Top = triangle23_1.Top 'piece non prise si couleur non correcte
                                    triangle23_4.Left = triangle23_1.Left
                                    Exit Sub 'fin du programme
                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' The piece now sits on exact grid coordinates, so this check needs an exact match: a
        ' placed piece 30 pixels to the right at the same Top, tested on its left-edge key.
        If trg1 = 1 Then 'recherche place correcte en Z2 car séquence G B D H
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" + c.ToString + "_" + d.ToString
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle2, 9, 12) + "g"
                                couleur_triangle()
                                If triangle23_4.Left + 30 = ctrl2.Left And triangle23_4.Top = ctrl2.Top Then
                                    ' A match stores the left-edge number in chiffre3g, which is
                                    ' paired with chiffre1d in row 2.
                                    If couleur = 2 Or couleur = 4 Then 'et bonne couleur
                                        chiffre = "coul" + Mid(triangle2, 9, 12) + "g"
                                        chiffrage()
                                        chiffre3g = chiffreg 'pour opération interne bas
                                        trd1 = 1 'pour indiquer qu'une pièce a été déplacée dans Z2
                                    Else
                                        ' A mismatch re-enables the piece before sending it home,
                                        ' which undoes the lock set by the anchor snap. The
                                        ' handler then ends without a form or a count.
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

        ' Third neighbour: a placed piece exactly 53 pixels above, in the same column, tested on
        ' its bottom-edge key. Its number goes to chiffre4b and is paired with chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" + f.ToString + "_" + g.ToString
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                couleur_triangle()
                                ' Top - 53 equals ctrl3.Top only when the other piece lies exactly
                                ' 53 pixels higher. The snap placed this piece on exact grid
                                ' values, so no tolerance is needed here.
                                If triangle23_4.Top - 53 = ctrl3.Top And triangle23_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then 'et bonne couleur
                                        chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                        chiffrage()
                                        chiffre4b = chiffreb 'pour opération interne bas
                                        trh1 = 1  'pour chiffre en z3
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

        ' Occupancy check, which runs even when no anchor was found. Placed pieces with even
        ' suffixes 2, 4 and 6 are compared against this piece's exact position. The name test
        ' keeps the piece from matching its own entry, because triangle23_4 has an even suffix and
        ' sits disabled at its own position once snapped.
        For h = 1 To 61 'remettre pièce à la place initiale sur Z3
            For i = 2 To 6 Step 2
                triangle4 = "triangle" + h.ToString + "_" + i.ToString
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle23_4.Top = ctrl4.Top And triangle23_4.Left = ctrl4.Left And ctrl4.Name <> "triangle23_4" Then
                                ' Landing exactly on a placed even-suffixed piece means the spot
                                ' is taken. The piece is unlocked and returned to triangle23_1's
                                ' position, and the handler ends before any form opens or the
                                ' counter changes.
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

        ' A new calculseul form is created and shown for each anchored release. Rows 1 to 3 hold
        ' chiffre1/chiffre2 with signe1, chiffre3/chiffre4 with signe2, and chiffre5/chiffre6 with
        ' signe3.
        If trg1 = 1 Then
            Dim calcul As New calculseul
            calcul.Show()
            ' operation picks the exercise: 1 adds, 2 subtracts, 3 multiplies and 4 divides. For 2
            ' and 4 the larger number goes first, and on a tie this piece's number goes first.
            ' Example for operation 2 with chiffre2d = 5: 5 > 8 fails, so the row reads 8 - 5.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd() + 1) is 1 or 2. A 1 puts the neighbour's number first and a 2 puts this
                ' piece's number first, which gives a random order for the product.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                ' Division uses the same larger-first rule as subtraction, with ":" as its sign.
                ' Example: chiffre2d = 9 gives 9 > 8, so the row reads 9 : 8.
                calcul.signe1.Text = ":"
            End If
            ' Row 2 is filled only when the right-hand neighbour matched. Otherwise it is left to
            ' the slash block below.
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
            ' Row 3 is filled only when the piece above matched, pairing its bottom number with
            ' chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b 'résulat pièce de la rangée 2
                    calcul.chiffre6.Text = chiffre1h 'chiffre pièce de la ligne 1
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
            ' Each unmatched row shows "/" and gets its result box disabled, so only rows backed
            ' by a real neighbour can be answered.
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
            ' When neither extra row matched, the total box is disabled too, leaving the first
            ' exercise as the only one to answer.
            If (trd1 = 0 And trh1 = 0) Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' With chiffremultiple = 1, each active operand gets a "nombrechiffre x" prefix label.
            ' Labels m3 to m6 are set only for matched rows and are otherwise left untouched.
            If chiffremultiple = 1 Then 'pour affichage facteur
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

        ' Right-neighbour order, tried only when the left-neighbour order found no anchor. It
        ' mirrors that order: the target spot is 30 pixels left of a placed piece, whose left-edge
        ' key must hold 2 or 4.
        If trg1 = 0 Then 'séquence GDH si droit entré avant
            For a = 1 To 61 'recherche de la bonne place en Z1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle23_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "g"
                                couleur_triangle()
                                ' The same ±10 window, now centred on ctrl.Left - 30. Example: a
                                ' placed piece at Left 100, Top 200 and a drop at Left 62, Top 207
                                ' give 62 - 70 = -8 and 7, so the piece moves to Left 70, Top 200.
                                If triangle23_4.Top - ctrl.Top <= 10 And triangle23_4.Top - ctrl.Top >= -10 And triangle23_4.Left - (ctrl.Left - 30) <= 10 And triangle23_4.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then 'et bonne couleur
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "g"
                                        chiffrage()
                                        ' The left-edge number of the piece on the right is paired
                                        ' with chiffre1d in row 1 of this order.
                                        chiffre2g = chiffreg
                                        triangle23_4.Top = ctrl.Top
                                        triangle23_4.Left = ctrl.Left - 30
                                        triangle23_4.Enabled = False 'verrou d'ou on retire le triangle
                                        trg2 = 1 'nécessaire pour la continuation du programme
                                        ' gauche is a shared field set only on this path. This
                                        ' handler never clears it, so it stays at 1 after later
                                        ' releases.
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

            ' Second neighbour for this order: a placed piece exactly 30 pixels to the left,
            ' right-edge key, codes 3 or 4. Its number goes to chiffre3d and is paired with
            ' chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle23_4.Left - 30 = ctrl2.Left And triangle23_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then 'et bonne couleur
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1 'pour indiquer qu'une pièce a été déplacée dans Z2
                                        Else
                                            ' As in the first order, a mismatch on an extra
                                            ' neighbour unlocks the piece, sends it home and ends
                                            ' the handler without a form or a count.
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

            ' Third neighbour, the same test as in the first order: the placed piece exactly 53
            ' pixels above, bottom-edge key, codes 1 or 4, stored in chiffre4b.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "b"
                                    couleur_triangle()
                                    If triangle23_4.Top - 53 = ctrl3.Top And triangle23_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then 'et bonne couleur
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "b"
                                            chiffrage()
                                            chiffre4b = chiffreb 'pour opération interne bas
                                            trh2 = 1  'pour chiffre en z3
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

            ' The same occupancy check, now on this order's snapped position. When this order also
            ' found no anchor, it repeats on the unchanged drop position already checked once.
            For h = 1 To 61 'remettre pièce à la place initiale sur Z3
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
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


            ' Exercise form for this order. Row 1 pairs chiffre2g with chiffre1d, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4b with chiffre1h, under the same
            ' operation, slash and factor rules as the first order.
            If trg2 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger number first for subtraction. Example: chiffre2g = 4 gives 4 > 7
                    ' false, so the row reads 7 - 4.
                    If chiffre2g > chiffre1d Then
                        calcul.chiffre1.Text = chiffre2g
                        calcul.chiffre2.Text = chiffre1d
                    Else
                        calcul.chiffre1.Text = chiffre1d
                        calcul.chiffre2.Text = chiffre2g
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The same coin flip as in the first order: 1 puts the neighbour's number
                    ' first.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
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
                ' Row 2 appears only when the left neighbour matched, with chiffre3d against this
                ' piece's left-edge number.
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
                ' Row 3 uses the piece above, exactly as in the first order.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4b 'résulat pièce de la rangée 2
                        calcul.chiffre6.Text = chiffre1h 'chiffre pièce de la ligne 1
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
                ' Slash placeholders and disabled result boxes for the rows of this order that
                ' found no neighbour.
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
                If (trd2 = 0 And trh2 = 0) Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                ' Factor labels are added only for rows of this order that carry real numbers.
                If chiffremultiple = 1 Then 'pour affichage facteur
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
        ' Above-neighbour order, reached only when neither side order anchored. The anchor is a
        ' placed piece above, and the snap puts this piece 53 pixels below it in the same column.
        If trg1 = 0 And trg2 = 0 Then 'sequence en DBH si haut entré le premier
            For a = 1 To 61 'recherche de la bonne place en Z1
                For b = 1 To 5 Step 2
                    triangle = "triangle" + a.ToString + "_" + b.ToString
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle23_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" + Mid(triangle, 9, 12) + "b"
                                couleur_triangle()
                                ' The window is ±10 around ctrl.Top + 53 and ctrl.Left. Example: a
                                ' placed piece at Top 200, Left 100 and a drop at Top 260, Left 95
                                ' give 260 - 200 - 53 = 7 and -5, so the piece moves to Top 253,
                                ' Left 100.
                                If triangle23_4.Top - ctrl.Top - 53 <= 10 And triangle23_4.Top - ctrl.Top - 53 >= -10 And triangle23_4.Left - ctrl.Left <= 10 And triangle23_4.Left - ctrl.Left >= -10 Then ' aimantation en Z1
                                    ' The bottom edge of the piece above must hold 1 or 4. Its
                                    ' number, read via chiffreb, becomes chiffre2b and is paired
                                    ' with chiffre1h in row 1.
                                    If couleur = 1 Or couleur = 4 Then 'et bonne couleur trouvee
                                        chiffre = "coul" + Mid(triangle, 9, 12) + "b" 'rappel de la couleur choisie
                                        chiffrage()
                                        chiffre2b = chiffreb 'pour opération interne bas
                                        triangle23_4.Top = ctrl.Top + 53
                                        triangle23_4.Left = ctrl.Left
                                        triangle23_4.Enabled = False 'verrou d'ou on retire le triangle
                                        trg3 = 1 'nécessaire pour la continuation du programme
                                    Else
                                        triangle23_4.Top = triangle23_1.Top
                                        triangle23_4.Left = triangle23_1.Left
                                        Exit Sub 'fin du programme
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Second neighbour: a placed piece exactly 30 pixels to the left, right-edge key,
            ' codes 3 or 4, stored in chiffre3d for pairing with chiffre1g.
            If trg3 = 1 Then 'recherche place correcte en Z2
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" + c.ToString + "_" + d.ToString
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle2, 9, 12) + "d"
                                    couleur_triangle()
                                    If triangle23_4.Left - 30 = ctrl2.Left And triangle23_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then 'et bonne couleur
                                            chiffre = "coul" + Mid(triangle2, 9, 12) + "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1 'pour indiquer qu'une pièce a été déplacée dans Z2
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

            ' In this order the third neighbour is on the right rather than above: exactly 30
            ' pixels to the right, left-edge key, codes 2 or 4, stored in chiffre4g for pairing
            ' with chiffre1d.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" + f.ToString + "_" + g.ToString
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" + Mid(triangle3, 9, 12) + "g"
                                    couleur_triangle()
                                    If triangle23_4.Left + 30 = ctrl3.Left And triangle23_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then 'et bonne couleur
                                            chiffre = "coul" + Mid(triangle3, 9, 12) + "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1 'pour chiffre en z3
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

            ' Occupancy check at this order's final position. When no order anchored, this is its
            ' third run on the same drop spot.
            For h = 1 To 61 'remettre pièce à la place initiale sur Z3
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" + h.ToString + "_" + i.ToString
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


            ' Exercise form for this order. Row 1 pairs chiffre2b with chiffre1h, row 2 pairs
            ' chiffre3d with chiffre1g, and row 3 pairs chiffre4g with chiffre1d.
            If trg3 = 1 Then
                Dim calcul As New calculseul
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Larger first. Example: chiffre2b = 6 gives 6 > 3, so the row reads 6 - 3.
                    If chiffre2b > chiffre1h Then
                        calcul.chiffre1.Text = chiffre2b
                        calcul.chiffre2.Text = chiffre1h
                    Else
                        calcul.chiffre1.Text = chiffre1h
                        calcul.chiffre2.Text = chiffre2b
                    End If
                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    ' The coin flip again: 1 puts the number of the piece above first, 2 puts
                    ' chiffre1h first.
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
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
                ' Row 2 appears only when the left neighbour matched in this order.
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
                ' Row 3 appears only when the right neighbour matched in this order.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4g 'résulat pièce de la rangée 2
                        calcul.chiffre6.Text = chiffre1d 'chiffre pièce de la ligne 1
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
                ' Unmatched rows of this order get slashes and disabled result boxes, and the
                ' total box is disabled as well when both rows are missing.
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
                If (trd3 = 0 And trh3 = 0) Then
                    calcul.total.Text = "/"
                    calcul.total.Enabled = False
                End If
                ' Factor labels for this order's active rows, as in the other two orders.
                If chiffremultiple = 1 Then 'pour affichage facteur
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
        ' No order anchored, so the piece returns to triangle23_1's position and no exercise form
        ' was opened on this release.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then 'cas ou l'on a retiré la piece le triangle revient au subitement meme la position juste avant
            triangle23_4.Top = triangle23_1.Top
            triangle23_4.Left = triangle23_1.Left
        End If
        ' Each anchored release adds one to compteurtriangle and shows it in compteur. Every Exit
        ' Sub path returns before this point, so a drop that is sent home is never counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
