' Handles the release of the triangle3_6 piece on Panel1. It tries to snap the piece against an
' already placed odd-numbered triangle, checks that each touching edge is accepted, and then opens
' a calculseul window with one calculation row per touching edge. Three placement cases are tried
' in order, and a later case runs only if no earlier one snapped: a placed piece 30 to the left,
' 30 to the right, or 53 above. Edge data comes from couleur_triangle and chiffrage, which take
' their input from the couleur1 and chiffre fields; the code then reads couleur and chiffreg,
' chiffred or chiffreb right after each call, so every call must directly follow the assignment of
' its key. A rejected edge, or an exact overlap with another placed even-numbered piece, sends the
' piece back to triangle3_1's position and ends the handler.
Partial Public Class jeua2
    Inherits Form

    ''' <summary>
    ''' Runs on every mouse-button release over triangle3_6. Apart from the right-click swap, it
    ''' ends in one of two ways. The piece is either snapped, disabled and counted with a
    ''' calculation window open, or it is moved back to triangle3_1's spot.
    ''' </summary>
    Private Sub triangle3_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle3_6.MouseUpEvent
        ' A right click swaps this piece for triangle3_1. The rest of the handler does not run after
        ' a right click.
        If e.button = 2 Then
            ' triangle3_6 is hidden where it is, so its Top and Left keep their last values.
            ' triangle3_1 appears at its own location, which the rest of the handler also uses as
            ' the home slot for this piece.
            triangle3_6.Visible = False
            triangle3_1.Visible = True
            ' BringToFront puts the newly shown piece above any overlapping siblings in Panel1, so
            ' it is not drawn underneath them.
            triangle3_1.BringToFront()
            Exit Sub
        End If
        ' Only a release with button value 1 clears the drag flag. Other non-right buttons still
        ' fall through to the placement checks, with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags are fields, so values left over from an earlier release must be cleared
        ' first; every later test treats 1 as set by this release. The trg flag of each group
        ' marks the snap of case 1 (piece on the left), case 2 (piece on the right) or case 3
        ' (piece above). The trd and trh flags of the same group mark the extra neighbours found
        ' for that case.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the fixed values of this piece's three edges. Each one is paired in the
        ' calculation window with the value read from the touching neighbour edge. chiffre1g goes
        ' with the piece on the left, chiffre1d with the piece on the right, and chiffre1h with
        ' the piece above, in all three cases.
        chiffre1g = 7
        chiffre1d = 1
        chiffre1h = 6

        ' Case 1 scans the 183 names triangle1_1 through triangle61_5 whose second number is odd.
        ' For each name it makes a full pass over Panel1.Controls to find the control with that
        ' name. Names with no such control simply find nothing.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                ' The name is built from the loop counters, e.g. a = 12 and b = 3 gives
                ' "triangle12_3".
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then
                        ' A disabled odd piece counts as one already placed. The Top test allows a
                        ' snap only while the drop lies above socle1.Top minus triangle1_1.Height.
                        ' A drop at or below that line never snaps in any case and ends up at the
                        ' home slot.
                        If ctrl.Enabled = False And triangle3_6.Top < socle1.Top - triangle1_1.Height Then
                            'couleur trace dans le collage traingle figure de base
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' couleur_triangle runs for every placed odd piece before the position
                            ' test. Because of that, the couleur value checked below always
                            ' belongs to the piece being examined, not to one seen earlier in the
                            ' scan.
                            couleur_triangle()
                            'couleur trace dans le collage traingle figure de base

                            If triangle3_6.Top - ctrl.Top <= 10 And triangle3_6.Top - ctrl.Top >= -10 And triangle3_6.Left - (ctrl.Left + 30) <= 10 And triangle3_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' This line is reached when the drop lies within 10 of the spot 30
                                ' right of the placed piece, on both axes. For example, a piece at
                                ' Left 100, Top 200 accepts drops with Left 120 to 140 and Top 190
                                ' to 210. Its "d" edge must report couleur 3 or 4 for the snap to
                                ' be accepted.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffrage gets the same edge key through chiffre, and the
                                    ' value for that edge is then read from chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact offset matters because the neighbour
                                    ' and overlap scans below compare positions with =, without
                                    ' the tolerance of 10.
                                    triangle3_6.Top = ctrl.Top
                                    triangle3_6.Left = ctrl.Left + 30
                                    ' Disabling marks this piece as placed, using the same marker
                                    ' the scans look for on other pieces. This is also why the
                                    ' overlap scan must skip triangle3_6 by name.
                                    triangle3_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' If the edge is not accepted, the piece goes back to the home
                                    ' slot and the handler ends. No window opens and the counter
                                    ' is left unchanged.
                                    triangle3_6.Top = triangle3_1.Top
                                    triangle3_6.Left = triangle3_1.Left
                                    Exit Sub
                                End If


                            End If
                        End If

                    End If

                Next
            Next
        Next
        'cote droit
        If trg1 = 1 Then
            ' After a case-1 snap, this looks for a placed odd piece exactly 30 further right at
            ' the same Top. Its "g" edge must report couleur 1 or 4. A match stores its value in
            ' chiffre3g and sets trd1; a mismatch undoes the whole placement.
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' The key takes the "g" suffix here because the neighbour on the
                                ' right touches this piece with that edge; e.g. "triangle12_5"
                                ' gives "coul12_5g".
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is enough because the piece has just been
                                ' snapped. For example, with triangle3_6 at Left 130, Top 200, the
                                ' neighbour must be at Left 160, Top 200.
                                If triangle3_6.Left + 30 = ctrl2.Left And triangle3_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle3_6.Top = triangle3_1.Top
                                        triangle3_6.Left = triangle3_1.Left
                                        ' Re-enabling reverses the disable done at the snap, so
                                        ' the piece can be dragged again from its home slot.
                                        triangle3_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If

                    Next
                Next
            Next
        End If

        'au-dessus 
        If trg1 = 1 Then
            ' Next, a placed odd piece exactly 53 higher at the same Left is checked. Its "b" edge
            ' must report couleur 2 or 4. On a match its value goes to chiffre4b and trh1 is set;
            ' otherwise the placement is undone.
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' For example, a snapped Top of 253 looks for a placed piece at
                                ' Top 200 in the same column.
                                If triangle3_6.Top - 53 = ctrl3.Top And triangle3_6.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle3_6.Top = triangle3_1.Top
                                        triangle3_6.Left = triangle3_1.Left
                                        triangle3_6.Enabled = True
                                        Exit Sub
                                    End If

                                End If
                            End If

                        End If

                    Next
                Next
            Next
        End If

        ' The overlap scan covers every even-numbered name (_2, _4, _6). If another placed even
        ' piece sits at exactly this position, the piece is sent home and the handler ends. This
        ' also runs when case 1 did not snap, and an exact match then skips cases 2 and 3 as well.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle3_6 is itself even-numbered and, once snapped, disabled at
                            ' this very spot. Without the name test it would always match itself
                            ' and could never stay placed.
                            If triangle3_6.Top = ctrl4.Top And triangle3_6.Left = ctrl4.Left And ctrl4.Name <> "triangle3_6" Then
                                triangle3_6.Enabled = True
                                triangle3_6.Top = triangle3_1.Top
                                triangle3_6.Left = triangle3_1.Left
                                triangle3_6.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If

                Next
            Next
        Next
        'calcul vertical
        If trg1 = 1 Then
            ' A new calculseul window is created for each successful placement. Its text fields
            ' are written below, after Show has been called.
            Dim calcul As New calculseul

            calcul.Show()

            ' Row 1 pairs chiffre2d, from the piece on the left, with chiffre1g. The value of
            ' operation picks the sign. With 1 it is addition in fixed order, with 2 subtraction
            ' and with 4 division, both larger operand first. With 3 it is multiplication in
            ' random order, and any other value leaves row 1 untouched.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d
                calcul.chiffre2.Text = chiffre1g
                calcul.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' The larger value is written first so the row never starts with the smaller
                    ' operand. For example, chiffre2d = 3 against chiffre1g = 7 gives 7 - 3. Equal
                    ' values take the Else branch, which puts chiffre1g first.
                    If chiffre2d > chiffre1g Then
                        calcul.chiffre1.Text = chiffre2d
                        calcul.chiffre2.Text = chiffre1g
                    Else
                        calcul.chiffre1.Text = chiffre1g
                        calcul.chiffre2.Text = chiffre2d
                    End If

                    calcul.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        Randomize()
                        ' Rnd returns a value in [0,1), so 2 * Rnd() + 1 lies in [1,3) and Int
                        ' gives 1 or 2. For example, Rnd = 0.73 gives 2.46, then 2, which swaps
                        ' the order. Randomize reseeds the generator before each draw.
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calcul.chiffre1.Text = chiffre2d
                            calcul.chiffre2.Text = chiffre1g
                        Else
                            calcul.chiffre1.Text = chiffre1g
                            calcul.chiffre2.Text = chiffre2d
                        End If

                        calcul.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            ' Division follows the same rule as subtraction. For example,
                            ' chiffre2d = 2 against chiffre1g = 7 gives 7 : 2.
                            If chiffre2d > chiffre1g Then
                                calcul.chiffre1.Text = chiffre2d
                                calcul.chiffre2.Text = chiffre1g
                            Else
                                calcul.chiffre1.Text = chiffre1g
                                calcul.chiffre2.Text = chiffre2d
                            End If

                            calcul.signe1.Text = ":"
                        End If
                    End If
                End If

            End If
            ' Row 2 is filled only when a right neighbour was found, pairing its chiffre3g with
            ' chiffre1d under the same sign and ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g
                    calcul.chiffre4.Text = chiffre1d
                    calcul.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        ' For example, chiffre3g = 4 against chiffre1d = 1 gives 4 - 1. If
                        ' chiffre3g were 1, the tie would put chiffre1d first.
                        If chiffre3g > chiffre1d Then
                            calcul.chiffre3.Text = chiffre3g
                            calcul.chiffre4.Text = chiffre1d
                        Else
                            calcul.chiffre3.Text = chiffre1d
                            calcul.chiffre4.Text = chiffre3g
                        End If

                        calcul.signe2.Text = "-"
                    Else
                        If operation = 3 Then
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
                        Else
                            If operation = 4 Then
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
                    End If

                End If
            End If
            ' Row 3 is filled only when a piece above was found, pairing chiffre4b with chiffre1h
            ' under the same rules.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b
                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calcul.chiffre5.Text = chiffre4b
                            calcul.chiffre6.Text = chiffre1h
                        Else
                            calcul.chiffre5.Text = chiffre1h
                            calcul.chiffre6.Text = chiffre4b
                        End If

                        calcul.signe3.Text = "-"
                    Else
                        If operation = 3 Then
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
                        Else
                            If operation = 4 Then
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
                    End If

                End If
            End If

            ' Rows with no touching neighbour are shown as "/" and their answer box is disabled.
            ' Row 1 never gets this treatment here, because this block runs only when trg1 = 1.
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
            ' The total box is disabled only when both extra rows are missing. With a single row
            ' there is nothing to add up.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled operand gets a prefix label. For example,
            ' nombrechiffre = 5 gives "5 x". Row 1 is always labelled, and rows 2 and 3 only when
            ' they hold a pair.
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
        ' Case 2 runs only when case 1 did not snap. It looks for a placed odd piece whose drop
        ' spot is 30 to its left, so that piece ends up on the right of triangle3_6.
        If trg1 = 0 Then
            'vers la gauche gros triangle
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle3_6.Top < socle1.Top - triangle1_1.Height Then
                                ' The "g" edge is used because the placed piece touches this one
                                ' from the right; e.g. "triangle8_1" gives "coul8_1g".
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' For example, a placed piece at Left 100, Top 200 accepts drops
                                ' with Left 60 to 80 and Top 190 to 210, and snaps the piece to
                                ' Left 70, Top 200.
                                If triangle3_6.Top - ctrl.Top <= 10 And triangle3_6.Top - ctrl.Top >= -10 And triangle3_6.Left - (ctrl.Left - 30) <= 10 And triangle3_6.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Here the "g" edge must report couleur 1 or 4. Any other
                                    ' value sends the piece home without disabling it.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle3_6.Top = ctrl.Top
                                        triangle3_6.Left = ctrl.Left - 30
                                        triangle3_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this case. This handler never
                                        ' clears it.
                                        gauche = 1
                                    Else
                                        triangle3_6.Top = triangle3_1.Top
                                        triangle3_6.Left = triangle3_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If

                        End If

                    Next
                Next
            Next
            'cote droit
            If trg2 = 1 Then
                ' The left neighbour of a case-2 placement is a placed odd piece exactly 30
                ' further left at the same Top. Its "d" edge must report couleur 3 or 4, and on a
                ' match its value goes to chiffre3d and trd2 is set.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    ' For example, with triangle3_6 snapped at Left 70, the
                                    ' neighbour must be at Left 40 at the same Top.
                                    If triangle3_6.Left - 30 = ctrl2.Left And triangle3_6.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle3_6.Top = triangle3_1.Top
                                            triangle3_6.Left = triangle3_1.Left
                                            triangle3_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If

            'au-dessus 
            If trg2 = 1 Then
                ' The piece above is checked exactly as in case 1: 53 higher at the same Left,
                ' with a "b" edge of couleur 2 or 4. It fills chiffre4b and sets trh2.
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle3_6.Top - 53 = ctrl3.Top And triangle3_6.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle3_6.Top = triangle3_1.Top
                                            triangle3_6.Left = triangle3_1.Left
                                            triangle3_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If

                        Next
                    Next
                Next
            End If

            ' This overlap scan runs after case 2 whether or not it snapped. An exact match with
            ' another placed even piece sends the piece home and skips case 3.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                ' The name test keeps the snapped, disabled triangle3_6 from
                                ' matching its own position.
                                If triangle3_6.Top = ctrl4.Top And triangle3_6.Left = ctrl4.Left And ctrl4.Name <> "triangle3_6" Then
                                    triangle3_6.Enabled = True
                                    triangle3_6.Top = triangle3_1.Top
                                    triangle3_6.Left = triangle3_1.Left
                                    triangle3_6.Enabled = True
                                    Exit Sub
                                End If
                            End If

                        End If

                    Next
                Next
            Next
            'calcul vertical
            If trg2 = 1 Then
                ' The window rows for case 2 are: row 1 pairs chiffre2g (right piece) with
                ' chiffre1d, row 2 pairs chiffre3d (left piece) with chiffre1g, and row 3 pairs
                ' chiffre4b (piece above) with chiffre1h.
                Dim calcul As New calculseul

                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g
                    calcul.chiffre2.Text = chiffre1d
                    calcul.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' For example, chiffre2g = 9 against chiffre1d = 1 gives 9 - 1. A tie puts
                        ' chiffre1d first.
                        If chiffre2g > chiffre1d Then
                            calcul.chiffre1.Text = chiffre2g
                            calcul.chiffre2.Text = chiffre1d
                        Else
                            calcul.chiffre1.Text = chiffre1d
                            calcul.chiffre2.Text = chiffre2g
                        End If

                        calcul.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            ' As in case 1, this yields 1 or 2. With 2 the operand order is
                            ' swapped.
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calcul.chiffre1.Text = chiffre2g
                                calcul.chiffre2.Text = chiffre1d
                            Else
                                calcul.chiffre1.Text = chiffre1d
                                calcul.chiffre2.Text = chiffre2g
                            End If

                            calcul.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calcul.chiffre1.Text = chiffre2g
                                    calcul.chiffre2.Text = chiffre1d
                                Else
                                    calcul.chiffre1.Text = chiffre1d
                                    calcul.chiffre2.Text = chiffre2g
                                End If

                                calcul.signe1.Text = ":"
                            End If
                        End If
                    End If

                End If
                ' Row 2 is filled only when trd2 was set by the left-neighbour scan of case 2.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul.chiffre3.Text = chiffre3d
                                calcul.chiffre4.Text = chiffre1g
                            Else
                                calcul.chiffre3.Text = chiffre1g
                                calcul.chiffre4.Text = chiffre3d
                            End If

                            calcul.signe2.Text = "-"
                        Else
                            If operation = 3 Then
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
                            Else
                                If operation = 4 Then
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
                        End If

                    End If
                End If
                ' Row 3 reuses chiffre4b, which only the above scan of case 2 wrote during this
                ' pass.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4b
                        calcul.chiffre6.Text = chiffre1h
                        calcul.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                calcul.chiffre5.Text = chiffre4b
                                calcul.chiffre6.Text = chiffre1h
                            Else
                                calcul.chiffre5.Text = chiffre1h
                                calcul.chiffre6.Text = chiffre4b
                            End If

                            calcul.signe3.Text = "-"
                        Else
                            If operation = 3 Then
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
                            Else
                                If operation = 4 Then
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
                        End If

                    End If
                End If

                ' Missing rows are blanked and disabled the same way as in case 1. Row 1 always
                ' holds the pair that produced the snap.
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
                ' The labels are applied only to rows that hold a pair, following the flags of
                ' case 2.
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
        ' Case 3 runs only when neither earlier case snapped. It looks for a placed odd piece 53
        ' above the drop, with the same 10 tolerance.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle3_6.Top < socle1.Top - triangle1_1.Height Then
                                ' The "b" edge of the piece above is the one that touches this
                                ' piece; e.g. "triangle5_3" gives "coul5_3b".
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' For example, a placed piece at Left 70, Top 200 accepts drops
                                ' with Top 243 to 263 and Left 60 to 80.
                                If triangle3_6.Top - ctrl.Top - 53 <= 10 And triangle3_6.Top - ctrl.Top - 53 >= -10 And triangle3_6.Left - ctrl.Left <= 10 And triangle3_6.Left - ctrl.Left >= -10 Then
                                    ' The "b" edge must report couleur 2 or 4. Otherwise the piece
                                    ' goes home and the handler ends.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The snap sets Top to exactly 53 below the piece above;
                                        ' in the example, to 253 at Left 70.
                                        triangle3_6.Top = ctrl.Top + 53
                                        triangle3_6.Left = ctrl.Left
                                        triangle3_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle3_6.Top = triangle3_1.Top
                                        triangle3_6.Left = triangle3_1.Left
                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'cote droit
            If trg3 = 1 Then
                ' The neighbour for case 3 is a placed odd piece exactly 30 further left at the
                ' same Top. Its "d" edge must report couleur 3 or 4; on a match its value goes to
                ' chiffre3d and trd3 is set.
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle3_6.Left - 30 = ctrl2.Left And triangle3_6.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle3_6.Top = triangle3_1.Top
                                            triangle3_6.Left = triangle3_1.Left
                                            triangle3_6.Enabled = True
                                            Exit Sub
                                        End If

                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' This scan looks for a placed odd piece exactly 30 further right at the same Top. Its
            ' "g" edge must report couleur 1 or 4. On a match its value goes to chiffre4g and the
            ' flag trh3 is set, even though this neighbour is horizontal.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' For example, with triangle3_6 at Left 70, the neighbour must
                                    ' be at Left 100 at the same Top.
                                    If triangle3_6.Left + 30 = ctrl3.Left And triangle3_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle3_6.Top = triangle3_1.Top
                                            triangle3_6.Left = triangle3_1.Left
                                            triangle3_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If
                        Next
                    Next
                Next
            End If

            ' This is the last overlap scan. It runs whether or not case 3 snapped, and an exact
            ' match with a placed even piece sends the piece home before the counter is reached.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle3_6.Top = ctrl4.Top And triangle3_6.Left = ctrl4.Left And ctrl4.Name <> "triangle3_6" Then
                                    triangle3_6.Enabled = True
                                    triangle3_6.Top = triangle3_1.Top
                                    triangle3_6.Left = triangle3_1.Left
                                    triangle3_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            'calcul vertical
            If trg3 = 1 Then
                ' The window rows for case 3 are: row 1 pairs chiffre2b (piece above) with
                ' chiffre1h, row 2 pairs chiffre3d (left piece) with chiffre1g, and row 3 pairs
                ' chiffre4g (right piece) with chiffre1d.
                Dim calcul As New calculseul

                calcul.Show()

                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b
                    calcul.chiffre2.Text = chiffre1h
                    calcul.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' For example, chiffre2b = 2 against chiffre1h = 6 gives 6 - 2.
                        If chiffre2b > chiffre1h Then
                            calcul.chiffre1.Text = chiffre2b
                            calcul.chiffre2.Text = chiffre1h
                        Else
                            calcul.chiffre1.Text = chiffre1h
                            calcul.chiffre2.Text = chiffre2b
                        End If

                        calcul.signe1.Text = "-"
                    Else
                        If operation = 3 Then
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
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    calcul.chiffre1.Text = chiffre2b
                                    calcul.chiffre2.Text = chiffre1h
                                Else
                                    calcul.chiffre1.Text = chiffre1h
                                    calcul.chiffre2.Text = chiffre2b
                                End If

                                calcul.signe1.Text = ":"
                            End If
                        End If
                    End If

                End If
                ' Row 2 is filled only when trd3 was set by the left-neighbour scan of case 3.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre3.Text = chiffre3d
                        calcul.chiffre4.Text = chiffre1g
                        calcul.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calcul.chiffre3.Text = chiffre3d
                                calcul.chiffre4.Text = chiffre1g
                            Else
                                calcul.chiffre3.Text = chiffre1g
                                calcul.chiffre4.Text = chiffre3d
                            End If

                            calcul.signe2.Text = "-"
                        Else
                            If operation = 3 Then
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
                            Else
                                If operation = 4 Then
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
                        End If

                    End If
                End If
                ' Row 3 is filled only when trh3 was set by the right-neighbour scan.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calcul.chiffre5.Text = chiffre4g
                        calcul.chiffre6.Text = chiffre1d
                        calcul.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            ' For example, chiffre4g = 5 against chiffre1d = 1 gives 5 - 1, and 5
                            ' : 1 under operation 4.
                            If chiffre4g > chiffre1d Then
                                calcul.chiffre5.Text = chiffre4g
                                calcul.chiffre6.Text = chiffre1d
                            Else
                                calcul.chiffre5.Text = chiffre1d
                                calcul.chiffre6.Text = chiffre4g
                            End If
                            calcul.signe3.Text = "-"
                        Else
                            If operation = 3 Then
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
                            Else
                                If operation = 4 Then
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
                        End If

                    End If
                End If

                ' Missing rows are blanked and disabled as in the other cases, following the trd3
                ' and trh3 flags.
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
                ' The labels follow the flags of case 3.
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
        ' Nothing snapped in any case. This covers drops outside every tolerance and drops at or
        ' below the socle1 line. The piece returns to the home slot and stays enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle3_6.Top = triangle3_1.Top
            triangle3_6.Left = triangle3_1.Left

        End If
        ' The counter is reached only when a case snapped and no check ended the handler early, so
        ' it counts successful placements. compteur shows the running total, e.g. 4 after the
        ' fourth placed piece.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
