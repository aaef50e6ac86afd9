' Handles the release of the draggable triangle18_5 piece on Panel1 and tries to lock it against a
' piece that is already placed (disabled). It tries three snaps in a fixed order, each running
' only if the earlier ones failed: to the right of a placed piece, then to its left, then one row
' above it. After a snap, exact-position scans find more touching neighbours, and edge colours are
' checked through couleur_triangle. Edge numbers are read through chiffrage and stored in shared
' chiffre* variables. A placed odd-suffix piece already on the same spot cancels the drop. A
' successful drop opens a calculseul form with one arithmetic row per matched edge pair and raises
' compteurtriangle.
Partial Public Class jeua3
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Every rejection returns the piece to triangle18_2's position and leaves through Exit Sub.
    ''' That skips the exercise form and the counter at the end, so only a complete, accepted
    ''' placement is counted.
    ''' </summary>
    Private Sub triangle18_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle18_5.MouseUpEvent
        ' Right button hides this control and shows triangle18_6 on top in its place. The placement
        ' scans below do not run.
        If e.button = 2 Then
            triangle18_5.Visible = False
            triangle18_6.Visible = True
            triangle18_6.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown. A button value other than 1 or 2 leaves
        ' _mouseDown as it is but still runs all the placement scans below.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' These flags record which snap succeeded (trg1/trg2/trg3) and which extra side (trd*) or
        ' bottom (trh*) neighbour matched. They are read at the end for the counter and the
        ' fallback, so they must be cleared on every release or a previous drop's results would
        ' leak in.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' This piece's own edge numbers. Each one is paired in the exercises with the number read
        ' from the touching edge of a neighbour: chiffre1g with a neighbour's 'd' edge, chiffre1d
        ' with a neighbour's 'g' edge, and chiffre1b with a neighbour's 'h' edge.
        chiffre1g = 9
        chiffre1d = 9
        chiffre1b = 3


        ' **********VERIFICATION1*************
        For a = 1 To 61
            ' First attempt: snap to the right of a placed piece. Only names ending in _2, _4 or
            ' _6 are tried as anchors, for 61 × 3 = 183 names. The whole of Panel1.Controls is
            ' walked once for each name, and a name with no matching control is simply skipped.
            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then

                        ' A disabled control counts as a placed piece. The anchor must also sit
                        ' higher than socle1.Top minus one triangle height, so controls lying in
                        ' that band above socle1 are never used as first-attempt anchors.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from position 9 drops the eight-letter "triangle" prefix. For
                            ' example, "triangle7_4" gives "7_4", so couleur1 becomes "coul7_4d".
                            ' A length of 12 is more than the longest suffix, "61_6", needs.
                            ' couleur is read right after the call, so couleur_triangle must leave
                            ' couleur set for the edge named in couleur1.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The piece must lie within 10 pixels, in both directions, of the spot
                            ' 30 pixels right of the anchor. For example, with the anchor at Left
                            ' 120, Top 200 and the piece dropped at Left 155, Top 195: 155 − 150 =
                            ' 5 and 195 − 200 = −5, so it snaps to Left 150, Top 200.
                            If triangle18_5.Top - ctrl.Top <= 10 And triangle18_5.Top - ctrl.Top >= -10 And triangle18_5.Left - (ctrl.Left + 30) <= 10 And triangle18_5.Left - (ctrl.Left + 30) >= -10 Then
                                ' The anchor's 'd' edge accepts colour 3 or 4. Any other colour on
                                ' an anchor within tolerance rejects the whole drop at once, even
                                ' if a later anchor in the scan might have matched.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    ' chiffrage works like couleur_triangle: it is fed through the
                                    ' shared chiffre name, and its answer for a 'd' edge is read
                                    ' from chiffred.
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The piece is snapped to exact coordinates so that the later
                                    ' neighbour and overlap scans, which compare positions with
                                    ' plain equality, line up with other placed pieces. Disabling
                                    ' it gives it the same "placed" mark these scans look for.
                                    triangle18_5.Top = ctrl.Top
                                    triangle18_5.Left = ctrl.Left + 30
                                    triangle18_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A wrong colour sends the piece back to triangle18_2's
                                    ' coordinates. This is the same home position used by every
                                    ' rejection path in this handler.
                                    triangle18_5.Top = triangle18_2.Top
                                    triangle18_5.Left = triangle18_2.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next

            Next
        Next
        ' **********FIN VERIFICATION1*************
        If trg1 = 1 Then
            '*******recherche de triangle essaie à droite*****************
            For c = 1 To 61
                ' With the piece now snapped, this looks for a placed piece exactly 30 pixels to
                ' its right on the same row. No tolerance is needed because both positions are
                ' snapped values.
                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, with the snapped piece at Left 150, Top 200, only a
                                ' placed piece at exactly Left 180, Top 200 counts as its right
                                ' neighbour.
                                If triangle18_5.Left + 30 = ctrl2.Left And triangle18_5.Top = ctrl2.Top Then
                                    ' The neighbour's 'g' edge must be colour 1 or 4. chiffre3g is
                                    ' kept for row two of the exercise, against chiffre1d.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else
                                        ' On a colour mismatch the snap is undone: the piece goes
                                        ' home and is re-enabled, which removes the placed mark
                                        ' set at the snap.
                                        triangle18_5.Top = triangle18_2.Top
                                        triangle18_5.Left = triangle18_2.Left
                                        triangle18_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next

                Next
            Next
        End If

        ' *********recherche eventuel hautgauche**************
        If trg1 = 1 Then
            ' Looks for a placed piece exactly one row, 53 pixels, below the snapped piece in the
            ' same column. Its 'h' edge must be colour 2 or 4, and its number is kept in chiffre4h
            ' for row three.
            For f = 1 To 61
                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                couleur_triangle()
                                ' For example, with the piece snapped at Top 200, Left 150, a
                                ' match needs a placed piece at exactly Top 253, Left 150.
                                If triangle18_5.Top + 53 = ctrl3.Top And triangle18_5.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                        chiffrage()
                                        chiffre4h = chiffreh

                                        trh1 = 1

                                    Else
                                        triangle18_5.Top = triangle18_2.Top
                                        triangle18_5.Left = triangle18_2.Left
                                        triangle18_5.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next

                Next
            Next
        End If



        ' Overlap check. It runs whether or not the first snap succeeded and scans only the odd
        ' suffixes _1, _3 and _5. Any placed one of these sitting at exactly the same Top and Left
        ' cancels the drop before a form is opened or the counter changes.
        For h = 1 To 61
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then


                        If ctrl4.Enabled = False Then
                            ' The name test is needed because triangle18_5 has an odd suffix
                            ' itself and would always match its own coordinates.
                            If triangle18_5.Top = ctrl4.Top And triangle18_5.Left = ctrl4.Left And ctrl4.Name <> "triangle18_5" Then
                                triangle18_5.Enabled = True
                                triangle18_5.Top = triangle18_2.Top
                                triangle18_5.Left = triangle18_2.Left
                                triangle18_5.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next
        Next

        ' Builds the exercise form. Show is modeless, so the handler keeps running and fills the
        ' labels after the form appears. Row one always uses this snap's pair, chiffre2d against
        ' chiffre1g.
        If trg1 = 1 Then
            Dim calcul As New calculseul()
            calcul.Show()
            ' operation chooses the sign: 1 is '+', 2 is '-', 3 is 'x' and 4 is ':'. Any other
            ' value leaves the row's labels untouched.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first. For example, with chiffre2d 4 and
                ' chiffre1g 9, the row reads 9 - 4. When the two are equal the Else branch runs,
                ' which gives the same pair in either order.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. This is a coin flip for the operand order of a multiplication. Randomize
                ' reseeds first.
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

                ' Division also puts the larger number first, in the same way as subtraction.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d
                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g
                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = ":"
            End If


            ' Row two is filled only when a right-hand neighbour matched, and it pairs that
            ' neighbour's left-edge number chiffre3g with this piece's chiffre1d.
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

            ' Row three is filled only when a piece below matched, and it pairs chiffre4h with
            ' chiffre1b.
            If trh1 = 1 Then

                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4h
                    calcul.chiffre6.Text = chiffre1b
                    calcul.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                    Else
                        calcul.chiffre5.Text = chiffre1b
                        calcul.chiffre6.Text = chiffre4h
                    End If

                    calcul.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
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

            ' A row without a matched neighbour shows "/" in every field, and its result control
            ' is disabled so it cannot be filled in.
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

            ' The total is disabled only when neither extra row exists, leaving row one alone.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each filled row gets a "n x" prefix built from
            ' nombrechiffre. For example, nombrechiffre 3 gives "3 x". Row one always gets the
            ' prefix, and rows two and three get it only if they were matched.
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

        '***********DEPLACEMENT GAUCHE**************
        If trg1 = 0 Then
            '*******recherche de triangle essaie à gauche*****************
            For a = 1 To 61
                ' Second attempt, run only when the first did not snap. It is the mirror case: the
                ' piece is dropped to the left of a placed anchor, and that anchor's 'g' edge must
                ' be colour 1 or 4.
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target spot is 30 pixels left of the anchor, with the same
                                ' 10-pixel tolerance as before. For example, with the anchor at
                                ' Left 120, the target is Left 90, and a drop at Left 97 gives 97
                                ' − 90 = 7, so it snaps to 90.
                                If triangle18_5.Top - ctrl.Top <= 10 And triangle18_5.Top - ctrl.Top >= -10 And triangle18_5.Left - (ctrl.Left - 30) <= 10 And triangle18_5.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle18_5.Top = ctrl.Top
                                        triangle18_5.Left = ctrl.Left - 30
                                        triangle18_5.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 here, and nothing in this handler
                                        ' sets it back to 0.
                                        gauche = 1
                                    Else
                                        triangle18_5.Top = triangle18_2.Top
                                        triangle18_5.Left = triangle18_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next

                Next
            Next
            '******** Verif droite********************
            If trg2 = 1 Then
                '*******recherche de triangle essaie à droite*****************
                For c = 1 To 61
                    ' Looks for a placed piece exactly 30 pixels to the left of the snapped piece,
                    ' whose 'd' edge must be colour 3 or 4. Its number goes to chiffre3d, for row
                    ' two against chiffre1g.
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle18_5.Left - 30 = ctrl2.Left And triangle18_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1

                                        Else
                                            triangle18_5.Top = triangle18_2.Top
                                            triangle18_5.Left = triangle18_2.Left
                                            triangle18_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next
                Next
            End If

            '****************Verif bas****************
            If trg2 = 1 Then
                ' Same test for a piece below as in the first attempt: exactly 53 pixels lower,
                ' with an 'h' colour of 2 or 4. It reuses chiffre4h and sets trh2.
                For f = 1 To 61
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "h"
                                    couleur_triangle()
                                    If triangle18_5.Top + 53 = ctrl3.Top And triangle18_5.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "h"
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1

                                        Else
                                            triangle18_5.Top = triangle18_2.Top
                                            triangle18_5.Left = triangle18_2.Left
                                            triangle18_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next
                Next
            End If
            '*********RECHERCHE DU TRIANGLE SOUS CELUI PRIS ET LIBERER*****************
            For h = 1 To 61
                ' The same overlap check is repeated after this attempt, so a snap onto an
                ' occupied spot is cancelled before the form opens.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = False Then
                                If triangle18_5.Top = ctrl4.Top And triangle18_5.Left = ctrl4.Left And ctrl4.Name <> "triangle18_5" Then
                                    triangle18_5.Enabled = True
                                    triangle18_5.Top = triangle18_2.Top
                                    triangle18_5.Left = triangle18_2.Left
                                    triangle18_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' ************APPARITION DE L'OPERATION POUR LES 2 TRIANGLES A LA FOIS gauche et droite ************
            If trg2 = 1 Then
                ' Row one here pairs the anchor's left-edge number chiffre2g with this piece's
                ' right-edge number chiffre1d, because the piece sits to the anchor's left.
                Dim calcul As New calculseul()
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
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


                ' Row two pairs the left neighbour's chiffre3d with chiffre1g, using the same
                ' operation rules as row one.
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

                If trh2 = 1 Then

                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If

                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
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

                ' The "/" fill, the disabled result controls and the prefix labels follow the same
                ' rules as in the first attempt, but use trd2 and trh2.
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
        ' Third attempt, run only when neither side snap succeeded. The piece is dropped one row
        ' above a placed anchor, and that anchor's 'h' edge must be colour 2 or 4.
        If trg1 = 0 And trg2 = 0 Then
            '*******recherche de triangle haut gauche***************
            For a = 1 To 61
                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "h"
                                couleur_triangle()
                                ' The piece's Top plus 53 must lie within 10 pixels of the
                                ' anchor's Top, and the Left values within 10 pixels of each
                                ' other. For example, with the anchor at Top 200 and the piece at
                                ' Top 143: 143 − 200 + 53 = −4, so it snaps to Top 147.
                                If triangle18_5.Top - ctrl.Top + 53 <= 10 And triangle18_5.Top - ctrl.Top + 53 >= -10 And triangle18_5.Left - ctrl.Left <= 10 And triangle18_5.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "h"
                                        chiffrage()
                                        chiffre2h = chiffreh
                                        triangle18_5.Top = ctrl.Top - 53
                                        triangle18_5.Left = ctrl.Left
                                        triangle18_5.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle18_5.Top = triangle18_2.Top
                                        triangle18_5.Left = triangle18_2.Left
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next

                Next
            Next
            If trg3 = 1 Then
                '**************RECHERCHE **********************
                For c = 1 To 61
                    ' After snapping above, looks for a placed piece exactly 30 pixels to the left
                    ' whose 'd' edge is colour 3 or 4. Its number goes to chiffre3d.
                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle18_5.Left - 30 = ctrl2.Left And triangle18_5.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else
                                            triangle18_5.Top = triangle18_2.Top
                                            triangle18_5.Left = triangle18_2.Left
                                            triangle18_5.Enabled = True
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
                '******************RECHERCHE**************************
                For f = 1 To 61
                    ' Then looks for a placed piece exactly 30 pixels to the right whose 'g' edge
                    ' is colour 1 or 4. Its number goes to chiffre3g, and it sets the same trd3
                    ' flag as the left-hand scan.
                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle18_5.Left + 30 = ctrl3.Left And triangle18_5.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1

                                        Else
                                            triangle18_5.Top = triangle18_2.Top
                                            triangle18_5.Left = triangle18_2.Left
                                            triangle18_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next
                Next
            End If

            '*********RECHERCHE DU TRIANGLE SOUS CELUI PRIS ET LIBERER*****************
            For h = 1 To 61
                ' The overlap check runs a third time before this attempt's form is built.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then


                            If ctrl4.Enabled = False Then
                                If triangle18_5.Top = ctrl4.Top And triangle18_5.Left = ctrl4.Left And ctrl4.Name <> "triangle18_5" Then
                                    triangle18_5.Enabled = True
                                    triangle18_5.Top = triangle18_2.Top
                                    triangle18_5.Left = triangle18_2.Left
                                    triangle18_5.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next
            Next

            ' ************APPARITION DE L'OPERATION POUR LES 3 TRIANGLES A LA FOIS gauche droite et bas ************
            If trg3 = 1 Then
                ' Row one pairs the anchor's 'h' number chiffre2h with this piece's chiffre1b.
                ' Whenever trd3 is 1, row two reads chiffre3d against chiffre1g.
                Dim calcul As New calculseul()
                calcul.Show()
                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2h
                    calcul.chiffre2.Text = chiffre1b
                    calcul.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If

                    calcul.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
                    End If
                    calcul.signe1.Text = "x"
                ElseIf operation = 4 Then

                    If chiffre2h > chiffre1b Then
                        calcul.chiffre1.Text = chiffre2h
                        calcul.chiffre2.Text = chiffre1b
                    Else
                        calcul.chiffre1.Text = chiffre1b
                        calcul.chiffre2.Text = chiffre2h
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

                If trh3 = 1 Then

                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4h
                        calcul.chiffre6.Text = chiffre1b
                        calcul.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            calcul.chiffre5.Text = chiffre4h
                            calcul.chiffre6.Text = chiffre1b
                        Else
                            calcul.chiffre5.Text = chiffre1b
                            calcul.chiffre6.Text = chiffre4h
                        End If

                        calcul.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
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

                ' The "/" fill, the disabled result controls and the prefix labels follow the same
                ' rules as in the other two attempts, but use trd3 and trh3.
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
        ' The counter goes up by exactly one per accepted drop, because only one of the three
        ' attempts can set its flag. Every Exit Sub rejection leaves it unchanged.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
        ' If no anchor was within tolerance in any attempt, the piece goes back to triangle18_2's
        ' position. It was never disabled in this call, so nothing needs to be re-enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle18_5.Top = triangle18_2.Top
            triangle18_5.Left = triangle18_2.Left
        End If
    End Sub

End Class
