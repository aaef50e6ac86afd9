' Handles the release of a draggable triangle piece over a board of triangle controls in Panel1.
' It tries to snap the piece next to an already placed triangle and checks that the touching edges
' have compatible colours; otherwise it sends the piece back to triangle39_2's position. There are
' three placement orders: right of an anchor, left of one, then above one. Each order keeps its
' own trg/trd/trh flags, and a later order runs only when the earlier ones did not snap. A
' successful drop opens a calculseul form with one arithmetic exercise per matched edge and raises
' the placement counter. Colour and number lookups pass through shared fields: couleur1 is set
' before couleur_triangle and read back as couleur, and chiffre is set before chiffrage and read
' back as chiffreg, chiffred or chiffreh.
Partial Public Class seul
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse release over triangle39_3. Only the right button leaves early; any other
    ''' button goes through the placement logic. That logic compares pixel positions against every
    ''' control named "triangle" plus a number from 1 to 61, an underscore and a suffix.
    ''' </summary>
    Private Sub triangle39_3_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle39_3.MouseUpEvent
        ' There is one form variable per placement order. At most one form opens per drop, because
        ' the second order runs only when trg1 is 0 and the third only when trg1 and trg2 are both
        ' 0.
        Dim calcul As calculseul
        Dim calcul2 As calculseul
        Dim calcul3 As calculseul
        ' The right button swaps this piece for triangle39_4. The handler leaves here, so the snap
        ' checks below do not run on the now hidden triangle39_3.
        If e.button = 2 Then
            triangle39_3.Visible = False
            triangle39_4.Visible = True
            ' Brings the swapped piece to the top of the drawing order so neighbouring controls do
            ' not cover it.
            triangle39_4.BringToFront()
            Exit Sub
        End If

        ' Only a left-button release clears the shared drag flag. A middle-button release still
        ' runs the snap logic below but leaves the flag as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' None of these flags are declared in this method, so they keep their values between
        ' events. They are zeroed first so that a previous drop's matches cannot steer this drop's
        ' branch choices or form contents. The g flags mark the anchor match, d the side neighbour
        ' and h the lower neighbour; the digit is the placement order.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0


        ' These are the fixed numbers on this piece's left, right and bottom edges. Each exercise
        ' pairs one of them with the number chiffrage returns for the neighbour edge that touches
        ' it.
        chiffre1g = 3 ' si la case est arrêtée la, il doit afficher 3
        chiffre1d = 6 ' si la case est arrêtée ici, il doit afficher 6
        chiffre1b = 9

        ' First order: the code looks for a placed triangle with an even suffix (_2, _4 or _6)
        ' that the piece was dropped just to the right of. A disabled triangle counts as placed,
        ' because this piece disables itself once it snaps. Triangles whose Top is not above
        ' socle1.Top minus one piece height are never used as anchors.
        For a = 1 To 61 ' vérifier si la case de gauche est libre on vérifie 2 cases: le haut et le bas: avec For qui se répète x fois

            For b = 2 To 6 Step 2

                ' For example, a = 12 and b = 4 give "triangle12_4". Each loop of this shape
                ' builds 61 × 3 = 183 names and scans all of Panel1's controls for each one.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then ' si la case est libre
                            ' Mid starting at character 9 skips the eight letters of "triangle",
                            ' so "triangle12_4" gives the key "coul12_4d". That key names the
                            ' right edge of the candidate for couleur_triangle, whose answer is
                            ' read back through couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The tolerance is 10 pixels either way around the slot 30 pixels
                            ' right of the anchor. Example: an anchor at Top 100, Left 200 and a
                            ' release at Top 106, Left 224 give 6 and 224 - 230 = -6. Both are in
                            ' range, so the piece snaps to Top 100, Left 230.
                            If triangle39_3.Top - ctrl.Top <= 10 And triangle39_3.Top - ctrl.Top >= -10 And triangle39_3.Left - (ctrl.Left + 30) <= 10 And triangle39_3.Left - (ctrl.Left + 30) >= -10 Then ' si la case est arrêtée en haut
                                ' Colour 4 passes every edge test in this handler. Otherwise each
                                ' edge has its own accepted value: 1 for a "g" edge, 2 for a "d"
                                ' edge and 3 for an "h" edge.
                                If couleur = 2 Or couleur = 4 Then ' si la case est de la bonne couleur
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage is given the key in chiffre, and the number is
                                    ' read back from chiffred. The same chiffred field is read
                                    ' again for other neighbours further down, so it is copied
                                    ' into chiffre2d right away.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is moved from the approximate drop point to exact
                                    ' slot coordinates. The neighbour tests below depend on this,
                                    ' because they use exact equality.
                                    triangle39_3.Top = ctrl.Top
                                    triangle39_3.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed. Later scans treat
                                    ' any disabled triangle as occupied, and the overlap guard
                                    ' excludes this piece only by its name.
                                    triangle39_3.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour at the chosen slot puts the piece back on
                                    ' triangle39_2's position and ends the handler, so no form
                                    ' opens and the counter stays as it was. The scan stops at the
                                    ' first anchor near enough to the drop point, even if a later
                                    ' anchor would have matched.
                                    triangle39_3.Top = triangle39_2.Top
                                    triangle39_3.Left = triangle39_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next

        Next


        ' The right and lower neighbours are looked for only after a successful snap, and by exact
        ' position, since the piece now sits on whole slot coordinates.
        If trg1 = 1 Then

            For c = 1 To 61 ' vérifier si la case de gauche est libre on vérifie 2 cases: le haut et le bas: avec For qui se répète x fois

                For d = 2 To 6 Step 2

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then ' si la case est libre

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The right neighbour must sit exactly 30 pixels to the right on
                                ' the same row. Its left edge, key ending in "g", is the one
                                ' touching this piece's right edge.
                                If triangle39_3.Left + 30 = ctrl2.Left And triangle39_3.Top = ctrl2.Top Then ' si la case est arrêtée a droite
                                    If couleur = 1 Or couleur = 4 Then ' si la case est de la bonne couleur
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's left-edge number is kept for the second
                                        ' exercise row, which pairs it with this piece's right
                                        ' value of 6.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' On a colour clash with a neighbour, the piece goes back
                                        ' and is also re-enabled. This undoes the disable done
                                        ' when it snapped, so the piece can be dragged again.
                                        triangle39_3.Top = triangle39_2.Top
                                        triangle39_3.Left = triangle39_2.Left
                                        triangle39_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        If trg1 = 1 Then ' si le réponse de gauche est bonne

            For f = 1 To 61 ' vérifier si la case de gauche est libre on vérifie 2 cases: le haut et le bas: avec For qui se répète x fois

                For g = 2 To 6 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then ' si la case est libre

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' The lower neighbour must sit exactly 53 pixels down in the same
                                ' column, and its "h" edge is tested.
                                If triangle39_3.Top + 53 = ctrl3.Top And triangle39_3.Left = ctrl3.Left Then ' si la case est arrêtée en haut
                                    If couleur = 3 Or couleur = 4 Then ' si la case est de la bonne couleur
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        ' The lower neighbour's number is kept for the third row,
                                        ' paired with this piece's bottom value of 9.
                                        chiffre4h = chiffreh
                                        trh1 = 1
                                    Else
                                        triangle39_3.Top = triangle39_2.Top
                                        triangle39_3.Left = triangle39_2.Left
                                        triangle39_3.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap guard: if a placed triangle with an odd suffix (_1, _3 or _5) has exactly the
        ' same Top and Left, the piece is sent back and re-enabled. The name test is needed
        ' because triangle39_3 has an odd suffix itself and, once snapped, is disabled at that
        ' very spot. This guard runs whether or not the first order snapped.
        For h = 1 To 61 ' vérifier si la case de gauche est libre on vérifie 2 cases: le haut et le bas: avec For qui se répète x fois

            For i = 1 To 5 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then ' si la case est libre

                            If triangle39_3.Top = ctrl4.Top And triangle39_3.Left = ctrl4.Left And ctrl4.Name <> "triangle39_3" Then ' si la case est arrêtée a droite
                                triangle39_3.Enabled = True
                                triangle39_3.Top = triangle39_2.Top
                                triangle39_3.Left = triangle39_2.Left
                                triangle39_3.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' A new calculseul form is opened for this drop. Its first row comes from the anchor
        ' match; rows without a matching neighbour are blanked further down.
        If trg1 = 1 Then
            calcul = New calculseul()
            calcul.Show()

            ' Each of the three form-opening branches sets these same two values whenever it shows
            ' a form.
            Timer2.Enabled = True
            valide.Text = "1"

            ' operation chooses the exercise type: 1 adds, 2 subtracts, 3 multiplies and 4
            ' divides. For any other value the operand and sign boxes of this row are left as the
            ' form created them.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' The larger number goes first. Example: chiffre2d 2 and chiffre1g 3 fall to the
                ' else branch and show "3 - 2". On a tie, the else branch puts this piece's own
                ' number first.
                If chiffre2d > chiffre1g Then ' si c'est une soustraction , on calcule le plus grand chiffre moins le plus petit
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds the generator. Int(2 * Rnd() + 1) maps Rnd's range [0, 1) onto
                ' 1 or 2, so the two factors appear in either order with equal odds.
                Randomize()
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
                ' Division orders its operands the same way as subtraction. For example, 6 and 2
                ' show as "6 : 2" whichever of them comes from this piece.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If
                calcul.signe1.Text = ":"
            End If


            ' The second row is filled only when the right neighbour matched. It pairs that
            ' neighbour's left-edge number with this piece's right value of 6, ordered by the same
            ' per-operation rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then ' si c'est une soustraction , on calcule le plus grand chiffre moins le plus petit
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

            ' The third row pairs the lower neighbour's "h" number with this piece's bottom value
            ' of 9, using the same ordering rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then ' si c'est une soustraction , on calcule le plus grand chiffre moins le plus petit
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If
                    calcul.signe3.Text = ":"
                End If
            End If

            ' A row with no matched neighbour shows "/" in both operands and in its result box,
            ' and the result box is disabled.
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

            ' The total box is shown only when at least one row beyond the first is filled. With
            ' neither neighbour it is set to "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand of a filled row gets the prefix
            ' nombrechiffre followed by " x". The m labels of blanked rows are left as the form
            ' created them.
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

        ' Second order, tried only when the first did not snap: the piece is dropped 30 pixels
        ' left of an even-suffixed anchor. Its right edge (6) then touches the anchor's left edge,
        ' which is read with the key ending in "g".
        If trg1 = 0 Then
            For a = 1 To 61 ' vérifier si la case de gauche est libre on vérifie 2 cases: le haut et le bas: avec For qui se répète x fois

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then ' si la case est libre

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The same 10-pixel window is used, centred on ctrl.Left - 30.
                                ' Example: an anchor at Top 100, Left 200 and a release at Top 95,
                                ' Left 175 give -5 and 175 - 170 = 5, so the piece snaps to Top
                                ' 100, Left 170.
                                If triangle39_3.Top - ctrl.Top <= 10 And triangle39_3.Top - ctrl.Top >= -10 And triangle39_3.Left - (ctrl.Left - 30) <= 10 And triangle39_3.Left - (ctrl.Left - 30) >= -10 Then ' si la case est arrêtée a droite
                                    If couleur = 1 Or couleur = 4 Then ' si la case est de la bonne couleur
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle39_3.Top = ctrl.Top
                                        triangle39_3.Left = ctrl.Left - 30
                                        triangle39_3.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this order; the other two orders
                                        ' in this handler never assign it.
                                        gauche = 1
                                    Else
                                        triangle39_3.Top = triangle39_2.Top
                                        triangle39_3.Left = triangle39_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' In this order the side neighbour is looked for exactly 30 pixels to the left. That
            ' neighbour's right edge, key ending in "d", touches this piece's left edge (3).
            If trg2 = 1 Then

                For c = 1 To 61 ' vérifier si la case de gauche est libre on vérifie 2 cases: le haut et le bas: avec For qui se répète x fois

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then ' si la case est libre

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle39_3.Left - 30 = ctrl2.Left And triangle39_3.Top = ctrl2.Top Then ' si la case est arrêtée a gauche
                                        If couleur = 2 Or couleur = 4 Then ' si la case est de la bonne couleur
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle39_3.Top = triangle39_2.Top
                                            triangle39_3.Left = triangle39_2.Left
                                            triangle39_3.Enabled = True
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

                For f = 1 To 61 ' vérifier si la case de gauche est libre on vérifie 2 cases: le haut et le bas: avec For qui se répète x fois

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then ' si la case est libre

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    ' The lower neighbour is found the same way as in the first
                                    ' order: 53 pixels down, same column, "h" edge.
                                    If triangle39_3.Top + 53 = ctrl3.Top And triangle39_3.Left = ctrl3.Left Then ' si la case est arrêtée en haut
                                        If couleur = 3 Or couleur = 4 Then ' si la case est de la bonne couleur
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh
                                            trh2 = 1
                                        Else
                                            triangle39_3.Top = triangle39_2.Top
                                            triangle39_3.Left = triangle39_2.Left
                                            triangle39_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' This is the same overlap guard as after the first order, run once the second order's
            ' neighbour checks have passed.
            For h = 1 To 61 ' vérifier si la case de gauche est libre on vérifie 2 cases: le haut et le bas: avec For qui se répète x fois

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then ' si la case est libre

                                If triangle39_3.Top = ctrl4.Top And triangle39_3.Left = ctrl4.Left And ctrl4.Name <> "triangle39_3" Then ' si la case est arrêtée a droite
                                    triangle39_3.Enabled = True
                                    triangle39_3.Top = triangle39_2.Top
                                    triangle39_3.Left = triangle39_2.Left
                                    triangle39_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the second order: the anchor row pairs chiffre2g with this piece's right
            ' value of 6. The side row pairs chiffre3d with its left value of 3, and the lower row
            ' again uses 9.
            If trg2 = 1 Then
                calcul2 = New calculseul()
                calcul2.Show()

                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul2.chiffre1.Text = chiffre2g
                    calcul2.chiffre2.Text = chiffre1d
                    calcul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then ' si c'est une soustraction , on calcule le plus grand chiffre moins le plus petit
                        calcul2.chiffre1.Text = chiffre2g
                        calcul2.chiffre2.Text = chiffre1d
                    Else
                        calcul2.chiffre1.Text = chiffre1d
                        calcul2.chiffre2.Text = chiffre2g
                    End If
                    calcul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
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
                        If chiffre3d > chiffre1g Then ' si c'est une soustraction , on calcule le plus grand chiffre moins le plus petit
                            calcul2.chiffre3.Text = chiffre3d
                            calcul2.chiffre4.Text = chiffre1g
                        Else
                            calcul2.chiffre3.Text = chiffre1g
                            calcul2.chiffre4.Text = chiffre3d
                        End If
                        calcul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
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
                        If chiffre4h > chiffre1b Then ' si c'est une soustraction , on calcule le plus grand chiffre moins le plus petit
                            calcul2.chiffre5.Text = chiffre4h
                            calcul2.chiffre6.Text = chiffre1b
                        Else
                            calcul2.chiffre5.Text = chiffre1b
                            calcul2.chiffre6.Text = chiffre4h
                        End If
                        calcul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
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

        ' Third order, only when neither side placement snapped: the piece is dropped directly
        ' above an even-suffixed anchor. The anchor's "h" edge is tested against this piece.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 ' vérifier si la case de gauche est libre on vérifie 2 cases: le haut et le bas: avec For qui se répète x fois

                For b = 2 To 6 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then ' si la case est libre

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The window is centred 53 pixels above the anchor in the same
                                ' column. Example: an anchor at Top 200, Left 120 and a release at
                                ' Top 150, Left 125 give 150 - 200 + 53 = 3 and 5, so the piece
                                ' snaps to Top 147, Left 120.
                                If triangle39_3.Top - ctrl.Top + 53 <= 10 And triangle39_3.Top - ctrl.Top + 53 >= -10 And triangle39_3.Left - ctrl.Left <= 10 And triangle39_3.Left - ctrl.Left >= -10 Then ' si la case est arrêtée en bas gauche
                                    If couleur = 3 Or couleur = 4 Then ' si la case est de la bonne couleur
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle39_3.Top = ctrl.Top - 53
                                        triangle39_3.Left = ctrl.Left
                                        triangle39_3.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle39_3.Top = triangle39_2.Top
                                        triangle39_3.Left = triangle39_2.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' This order tests both side neighbours: first the left one ("d" edge, into
            ' chiffre3d), then the right one ("g" edge, into chiffre3g). Either match sets the
            ' same trd3 flag, and a colour clash on either side sends the piece back.
            If trg3 = 1 Then

                For c = 1 To 61 ' vérifier si la case de gauche est libre on vérifie 2 cases: le haut et le bas: avec For qui se répète x fois

                    For d = 2 To 6 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then ' si la case est libre

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle39_3.Left - 30 = ctrl2.Left And triangle39_3.Top = ctrl2.Top Then ' si la case est arrêtée a gauche
                                        If couleur = 2 Or couleur = 4 Then ' si la case est de la bonne couleur
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle39_3.Top = triangle39_2.Top
                                            triangle39_3.Left = triangle39_2.Left
                                            triangle39_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            If trg3 = 1 Then

                For f = 1 To 61 ' vérifier si la case de gauche est libre on vérifie 2 cases: le haut et le bas: avec For qui se répète x fois

                    For g = 2 To 6 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then ' si la case est libre

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' The right neighbour must be exactly 30 pixels to the right
                                    ' on the same row, as in the first order.
                                    If triangle39_3.Left + 30 = ctrl3.Left And triangle39_3.Top = ctrl3.Top Then ' si la case est arrêtée a droite
                                        If couleur = 1 Or couleur = 4 Then ' si la case est de la bonne couleur
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg
                                            trd3 = 1
                                        Else
                                            triangle39_3.Top = triangle39_2.Top
                                            triangle39_3.Left = triangle39_2.Left
                                            triangle39_3.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The overlap guard runs once more after the third order's side checks have passed.
            For h = 1 To 61 ' vérifier si la case de gauche est libre on vérifie 2 cases: le haut et le bas: avec For qui se répète x fois

                For i = 1 To 5 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then ' si la case est libre

                                If triangle39_3.Top = ctrl4.Top And triangle39_3.Left = ctrl4.Left And ctrl4.Name <> "triangle39_3" Then ' si la case est arrêtée a droite
                                    triangle39_3.Enabled = True
                                    triangle39_3.Top = triangle39_2.Top
                                    triangle39_3.Left = triangle39_2.Left
                                    triangle39_3.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Form for the third order: the first row pairs the anchor's chiffre2h with this
            ' piece's bottom value of 9. The second row is built from chiffre3d and this piece's
            ' left value of 3.
            If trg3 = 1 Then
                calcul3 = New calculseul()
                calcul3.Show()

                Timer2.Enabled = True
                valide.Text = "1"

                If operation = 1 Then
                    calcul3.chiffre1.Text = chiffre2h
                    calcul3.chiffre2.Text = chiffre1b
                    calcul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then ' si c'est une soustraction , on calcule le plus grand chiffre moins le plus petit
                        calcul3.chiffre1.Text = chiffre2h
                        calcul3.chiffre2.Text = chiffre1b
                    Else
                        calcul3.chiffre1.Text = chiffre1b
                        calcul3.chiffre2.Text = chiffre2h
                    End If
                    calcul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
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
                        If chiffre3d > chiffre1g Then ' si c'est une soustraction , on calcule le plus grand chiffre moins le plus petit
                            calcul3.chiffre3.Text = chiffre3d
                            calcul3.chiffre4.Text = chiffre1g
                        Else
                            calcul3.chiffre3.Text = chiffre1g
                            calcul3.chiffre4.Text = chiffre3d
                        End If
                        calcul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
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

                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul3.chiffre5.Text = chiffre4h
                        calcul3.chiffre6.Text = chiffre1b
                        calcul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then ' si c'est une soustraction , on calcule le plus grand chiffre moins le plus petit
                            calcul3.chiffre5.Text = chiffre4h
                            calcul3.chiffre6.Text = chiffre1b
                        Else
                            calcul3.chiffre5.Text = chiffre1b
                            calcul3.chiffre6.Text = chiffre4h
                        End If
                        calcul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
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

                ' The same blanking rules as in the other two forms apply: "/" in the operands and
                ' the result box, and the result box disabled.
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

        ' At most one of the three anchor flags can be 1, because each later order needs the
        ' earlier flags to be 0. So a successful drop raises the counter by exactly one and shows
        ' it in compteur. A drop that exits early on a colour clash or an overlap never reaches
        ' this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

        ' No order snapped the piece, so it returns to triangle39_2's position without a form or a
        ' count.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle39_3.Top = triangle39_2.Top
            triangle39_3.Left = triangle39_2.Left

        End If
    End Sub
End Class
