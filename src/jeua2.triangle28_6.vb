' Checks where a dragged triangle piece is dropped on a puzzle board and, when the drop is
' accepted, turns it into an arithmetic exercise. A left-button release tries three placements in
' order: to the right of a laid piece, then to its left, then below it. Each placement allows a
' 10-pixel margin, snaps the piece into place, and checks the colour codes of every touching side
' through couleur_triangle and the couleur field. The numbers on those sides come back through
' chiffrage into chiffred, chiffreg or chiffreb. Pieces are found by building names such as
' "triangle12_3" and scanning Panel1.Controls, and a disabled piece counts as already laid. A
' mismatch or an overlap sends the piece back to triangle28_1's position; a match opens a
' calculseul window filled according to the form-level operation value and increases
' compteurtriangle.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The three placement attempts run in a fixed order, each guarded by the flags of the ones
    ''' before it. Right of an anchor sets trg1. Left of one runs only when trg1 stayed 0. Below one
    ''' runs only when neither matched. Every Exit Sub after the right-click one first returns the
    ''' piece to triangle28_1's position, and all of them skip the counter at the end, so the
    ''' counter only moves when a drop passes every colour and overlap test.
    ''' </summary>
    Private Sub triangle28_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle28_6.MouseUpEvent
        ' A right click swaps this piece for triangle28_1 and brings that one to the front. The drop
        ' checks below do not run afterwards.
        If e.button = 2 Then
            triangle28_6.Visible = False
            triangle28_1.Visible = True
            triangle28_1.BringToFront()
            Exit Sub
        End If

        ' Only button 1 clears _mouseDown. A release with any button other than 1 or 2 still runs
        ' the whole drop test below.
        If e.button = 1 Then 'quand on lache le bouton de la souris
            _mouseDown = False
        End If
        ' The tr flags are not declared in this handler, so they would keep the previous drop's
        ' values without this reset. trg1, trg2 and trg3 record which placement snapped; the trd
        ' and trh flags record which extra neighbours matched.
        trg1 = 0 'le triangleest -il près de la guitfe
        trd1 = 0 'le triangleest -il près de la dte
        trh1 = 0 'le triangleest -il près d'en ht
        trg2 = 0 'le triangleest -il près de la guitfe
        trd2 = 0
        trh2 = 0
        trg3 = 0 'le triangleest -il près de la guitfe
        trd3 = 0 'le triangleest -il près de la dt
        trh3 = 0 'le triangleest -il près en ht

        ' These are this piece's own numbers. chiffre1g is paired with the piece on its left,
        ' chiffre1d with the piece on its right, and chiffre1h with the piece above it in every
        ' placement.
        chiffre1g = 7
        chiffre1d = 8
        chiffre1h = 1
        'triangle à droite ou à gauche ou en haut ou en bas----------------------------------------------------------


        'cherche si le triangle est a droite d'un triangle et que l on peut poser ce triangle en chiffre sinon on le renvoi             
        For a = 1 To 61
            ' b takes 1, 3 and 5, so only names ending in _1, _3 or _5, with a from 1 to 61, can
            ' act as anchors. Even suffixes are looked at only by the overlap checks further down.
            For b = 1 To 5 Step 2
                ' For a = 12 and b = 3 the name is "triangle12_3". Names that no control carries
                ' simply match nothing in the scan below.
                triangle = "triangle" & a & "_" & b
                ' The whole Panel1.Controls collection is rescanned for each of the 183 names. The
                ' cost grows with the number of controls on the panel.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' This handler disables a piece when it snaps it, so Enabled = False marks
                        ' pieces already laid on the board. The height test ignores drops whose
                        ' top is at or below one piece-height above socle1, so a piece left down
                        ' there is never snapped to a neighbour.
                        If ctrl.Enabled = False And triangle28_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid from position 9 drops the eight letters of "triangle", so
                            ' triangle12_3 gives "coul12_3d". The last letter (d, g or b) changes
                            ' with the side being tested. couleur_triangle runs before the
                            ' position test, and the branches below read couleur afterwards.
                            couleur1 = "coul" & (Mid((triangle), 9, 12)) & "d"
                            Call couleur_triangle()
                            ' The drop is accepted when its top is within 10 pixels of the
                            ' anchor's top and its left is within 10 pixels of the anchor's left
                            ' plus 30. Example: an anchor at Left 100, Top 200 and a drop at Left
                            ' 135, Top 205 give 5 and 5, so the piece snaps to Left 130, Top 200.
                            If triangle28_6.Top - ctrl.Top <= 10 And triangle28_6.Top - ctrl.Top >= -10 And (triangle28_6.Left) - (ctrl.Left + 30) <= 10 And triangle28_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' On this side codes 2 and 4 are accepted. The other tests accept
                                ' 1 on a g side and 3 on a b side, so code 4 passes on every side.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffre is given the same name as couleur1 before chiffrage
                                    ' runs. The number is then read back from chiffred and kept in
                                    ' chiffre2d for the first row of the exercise.
                                    chiffre = "coul" & (Mid((triangle), 9, 12)) & "d"
                                    Call chiffrage()
                                    chiffre2d = chiffred
                                    ' The loop is not left after a snap, so later anchors are
                                    ' compared with the snapped position. Another anchor within
                                    ' range can move the piece again and overwrite chiffre2d.
                                    triangle28_6.Top = ctrl.Top
                                    triangle28_6.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as laid, which is the condition
                                    ' the neighbour and overlap searches below test for.
                                    triangle28_6.Enabled = False
                                    trg1 = 1
                                Else

                                    ' A colour mismatch sends the piece back to where triangle28_1
                                    ' stands and leaves before the counter. Enabled is not changed
                                    ' on this path.
                                    triangle28_6.Top = triangle28_1.Top
                                    triangle28_6.Left = triangle28_1.Left


                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next

        Next
        ' Once the piece is snapped right of an anchor, every laid odd-suffix piece is checked for
        ' an exact fit beside it. Plain equality works here because the position was just set to
        ' exact offsets of 30 and 53 pixels.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            ' Only laid pieces can count as neighbours; a piece still loose at
                            ' that spot is ignored.
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & (Mid((triangle2), 9, 12)) & "g"
                                Call couleur_triangle()
                                ' The neighbour must sit exactly 30 pixels further right at the
                                ' same top, and its g side must carry code 1 or 4.
                                If (triangle28_6.Left + 30) = ctrl2.Left And triangle28_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid((triangle2), 9, 12)) & "g"
                                        Call chiffrage()
                                        ' chiffre3g goes into the second row of the exercise,
                                        ' paired with chiffre1d.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' Unlike the first scan, this rejection re-enables the
                                        ' piece, undoing the Enabled = False set when it snapped.
                                        triangle28_6.Top = triangle28_1.Top
                                        triangle28_6.Left = triangle28_1.Left

                                        triangle28_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next
        End If
        ' Same scheme for a laid piece directly above: its top is exactly 53 pixels higher at the
        ' same left, and its b side must carry code 3 or 4.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & (Mid((triangle3), 9, 12)) & "b"
                                Call couleur_triangle()
                                If triangle28_6.Top - 53 = ctrl3.Top And triangle28_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid((triangle3), 9, 12)) & "b"
                                        Call chiffrage()
                                        ' chiffre4b goes into the third row, paired with
                                        ' chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle28_6.Top = triangle28_1.Top
                                        triangle28_6.Left = triangle28_1.Left

                                        triangle28_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next
        End If

        ' This check runs whether or not anything snapped. A laid piece with an even suffix at
        ' exactly the same Top and Left rejects the drop.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle28_6 has an even suffix itself and is disabled once snapped,
                            ' so without the name test its own entry would make every snapped drop
                            ' fail.
                            If triangle28_6.Top = ctrl4.Top And triangle28_6.Left = ctrl4.Left And ctrl4.Name <> "triangle28_6" Then
                                triangle28_6.Enabled = True
                                triangle28_6.Top = triangle28_1.Top
                                triangle28_6.Left = triangle28_1.Left

                                triangle28_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next

            Next

        Next
        ' Each accepted right-side drop opens a new calculseul window. It is shown first and
        ' filled afterwards, and rows without a matched neighbour are blanked further down.
        If trg1 = 1 Then
            Dim calcul As New calculseul

            calcul.Show()


            ' operation is read from form state; going by the signs written, 1 to 4 mean +, -, x
            ' and :. Any other value leaves the first row's numbers and sign untouched.
            If operation = 1 Then
                calcul.chiffre1.Text = chiffre2d

                calcul.chiffre2.Text = chiffre1g

                calcul.signe1.Text = "+"


            ElseIf operation = 2 Then

                ' The larger number goes first so the difference is never negative: with chiffre2d
                ' = 3 and chiffre1g = 7 the row reads 7 - 3. Equal values take the Else branch,
                ' which shows the same pair either way.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d

                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g

                    calcul.chiffre2.Text = chiffre2d
                End If


                calcul.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer and Rnd returns a value in [0, 1), so
                ' Int(2 * Rnd() + 1) is 1 or 2. This only shuffles the order of the two factors.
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

                ' Division orders its operands like subtraction: with 8 and 2 the row reads 8 : 2.
                ' Only the order is set here; whether the larger number divides evenly is not
                ' tested.
                If chiffre2d > chiffre1g Then
                    calcul.chiffre1.Text = chiffre2d

                    calcul.chiffre2.Text = chiffre1g
                Else
                    calcul.chiffre1.Text = chiffre1g

                    calcul.chiffre2.Text = chiffre2d
                End If

                calcul.signe1.Text = ":"
            End If

            ' The second row pairs the right neighbour's g number with chiffre1d, using the same
            ' ordering rules per operation as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre3.Text = chiffre3g

                    calcul.chiffre4.Text = chiffre1d

                    calcul.signe2.Text = "+"


                ElseIf operation = 2 Then

                    ' With chiffre3g = 2 and chiffre1d = 8 the second row reads 8 - 2.
                    If chiffre3g > chiffre1d Then
                        calcul.chiffre3.Text = chiffre3g

                        calcul.chiffre4.Text = chiffre1d
                    Else
                        calcul.chiffre3.Text = chiffre1d

                        calcul.chiffre4.Text = chiffre3g
                    End If


                    calcul.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' mul is a shared field and is drawn again for each row, so every row's order
                    ' is chosen separately.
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
            ' The third row pairs the number of the piece above with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calcul.chiffre5.Text = chiffre4b


                    calcul.chiffre6.Text = chiffre1h
                    calcul.signe3.Text = "+"


                ElseIf operation = 2 Then

                    ' With chiffre4b = 9 and chiffre1h = 1 the third row reads 9 - 1.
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
            ' A row with no matched neighbour shows "/" in every field, and its result box is
            ' disabled so nothing can be typed there.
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
            ' The total box is blanked only when both extra rows are empty; with one extra row it
            ' stays usable.
            If trd1 = 0 And trh1 = 0 Then
                calcul.total.Text = "/"
                calcul.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each filled row's two operands get a prefix of
            ' nombrechiffre followed by " x" in the m labels. Blanked rows keep whatever their m
            ' labels held before.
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
        ' The left-side attempt runs only when no right-side snap happened. It mirrors the first
        ' attempt with an offset of -30 and tests the anchor's g side.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle28_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & (Mid((triangle), 9, 12)) & "g"
                                Call couleur_triangle()
                                ' Example: an anchor at Left 200, Top 100 and a drop at Left 165,
                                ' Top 96 give 165 - 170 = -5 and -4, both within 10, so the piece
                                ' snaps to Left 170, Top 100.
                                If triangle28_6.Top - ctrl.Top <= 10 And triangle28_6.Top - ctrl.Top >= -10 And triangle28_6.Left - (ctrl.Left - 30) <= 10 And triangle28_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid((triangle), 9, 12)) & "g"
                                        Call chiffrage()
                                        ' chiffre2g holds the anchor's g number for the first row,
                                        ' paired with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle28_6.Top = ctrl.Top
                                        triangle28_6.Left = ctrl.Left - 30
                                        triangle28_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only on this path and is not read anywhere
                                        ' in this handler.
                                        gauche = 1
                                    Else

                                        triangle28_6.Top = triangle28_1.Top
                                        triangle28_6.Left = triangle28_1.Left


                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next

            Next
            ' With the piece left of the anchor, the other horizontal neighbour is looked for
            ' exactly 30 pixels further left. Its d side must carry 2 or 4, and its number is
            ' paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (Mid((triangle2), 9, 12)) & "d"
                                    Call couleur_triangle()
                                    ' The neighbour must sit exactly 30 pixels further left at the
                                    ' same top; pieces off by even one pixel are not neighbours.
                                    If triangle28_6.Left - 30 = ctrl2.Left And triangle28_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid((triangle2), 9, 12)) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle28_6.Top = triangle28_1.Top
                                            triangle28_6.Left = triangle28_1.Left

                                            triangle28_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If
            ' The piece above is found exactly as in the right-side path: 53 pixels higher at the
            ' same left, with b-side code 3 or 4.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (Mid((triangle3), 9, 12)) & "b"
                                    Call couleur_triangle()
                                    If triangle28_6.Top - 53 = ctrl3.Top And triangle28_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid((triangle3), 9, 12)) & "b"
                                            Call chiffrage()
                                            ' This path shares chiffre4b with the right-side path;
                                            ' only one path reaches this point per drop.
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle28_6.Top = triangle28_1.Top
                                            triangle28_6.Left = triangle28_1.Left

                                            triangle28_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If

            ' The same overlap rule is applied to the left-side result, including the exclusion of
            ' the piece's own name.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle28_6.Top = ctrl4.Top And triangle28_6.Left = ctrl4.Left And ctrl4.Name <> "triangle28_6" Then
                                    triangle28_6.Enabled = True
                                    triangle28_6.Top = triangle28_1.Top
                                    triangle28_6.Left = triangle28_1.Left

                                    triangle28_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next

            Next
            ' The rows here are: the anchor's g number with chiffre1d, the left neighbour's d
            ' number with chiffre1g, and the piece above with chiffre1h.
            If trg2 = 1 Then
                Dim calcul As New calculseul

                calcul.Show()


                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2g

                    calcul.chiffre2.Text = chiffre1d

                    calcul.signe1.Text = "+"


                ElseIf operation = 2 Then


                    ' With chiffre2g = 4 and chiffre1d = 8 the first row reads 8 - 4.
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
                ' The second row appears only if a neighbour 30 pixels to the left matched;
                ' otherwise it is blanked below.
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
                ' The third row appears only if a laid piece sits exactly above.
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
                ' The same blanking rules as in the right-side window apply, each keyed to this
                ' path's own flags.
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
                ' The m prefixes follow the same rule: m1 and m2 always, m3 to m6 only for rows
                ' that were filled.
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
        ' The below attempt runs only when neither side snapped. The anchor's bottom (b) side must
        ' carry 3 or 4, and the piece must sit 53 pixels lower at the same left.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle28_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & (Mid((triangle), 9, 12)) & "b" 'on calcule la couleur du chiffre sous le triangle

                                Call couleur_triangle()

                                ' Example: an anchor at Top 100, Left 60 and a drop at Top 160,
                                ' Left 55 give 160 - 100 - 53 = 7 and -5, both within 10, so the
                                ' piece snaps to Top 153, Left 60.
                                If triangle28_6.Top - ctrl.Top - 53 <= 10 And triangle28_6.Top - ctrl.Top - 53 >= -10 And triangle28_6.Left - ctrl.Left <= 10 And triangle28_6.Left - ctrl.Left >= -10 Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid((triangle), 9, 12)) & "b"

                                        Call chiffrage()
                                        ' chiffre2b holds the number of the anchor above, for the
                                        ' first row with chiffre1h.
                                        chiffre2b = chiffreb
                                        triangle28_6.Top = ctrl.Top + 53
                                        triangle28_6.Left = ctrl.Left
                                        triangle28_6.Enabled = False
                                        trg3 = 1

                                    Else

                                        triangle28_6.Top = triangle28_1.Top
                                        triangle28_6.Left = triangle28_1.Left


                                        Exit Sub
                                    End If

                                End If
                            End If
                        End If
                    Next

                Next

            Next
            ' The first neighbour of the lower position is looked for exactly 30 pixels to the
            ' left, through its d side. It is stored as chiffre3d for the second row with
            ' chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (Mid((triangle2), 9, 12)) & "d"
                                    Call couleur_triangle()
                                    If triangle28_6.Left - 30 = ctrl2.Left And triangle28_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid((triangle2), 9, 12)) & "d"
                                            Call chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle28_6.Top = triangle28_1.Top
                                            triangle28_6.Left = triangle28_1.Left

                                            triangle28_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If
            ' The second neighbour sits exactly 30 pixels to the right and is tested through its g
            ' side with code 1 or 4. Its number goes to chiffre4g and the third row, and its flag
            ' is trh3.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (Mid((triangle3), 9, 12)) & "g"
                                    Call couleur_triangle()
                                    If triangle28_6.Left + 30 = ctrl3.Left And triangle28_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid((triangle3), 9, 12)) & "g"
                                            Call chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle28_6.Top = triangle28_1.Top
                                            triangle28_6.Left = triangle28_1.Left

                                            triangle28_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next

                    Next

                Next
            End If
            ' The overlap rule is applied once more, after both neighbour checks, and can still
            ' reject a drop that matched every colour.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle28_6.Top = ctrl4.Top And triangle28_6.Left = ctrl4.Left And ctrl4.Name <> "triangle28_6" Then
                                    triangle28_6.Enabled = True
                                    triangle28_6.Top = triangle28_1.Top
                                    triangle28_6.Left = triangle28_1.Left

                                    triangle28_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next

                Next

            Next
            ' The first row pairs the anchor above's b number with chiffre1h.
            If trg3 = 1 Then
                Dim calcul As New calculseul

                calcul.Show()


                If operation = 1 Then
                    calcul.chiffre1.Text = chiffre2b

                    calcul.chiffre2.Text = chiffre1h

                    calcul.signe1.Text = "+"


                ElseIf operation = 2 Then


                    ' With chiffre2b = 2 and chiffre1h = 1 the row reads 2 - 1; reversed values
                    ' would swap the order.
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
                ' The second row pairs the left neighbour's d number with chiffre1g.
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

                ' The third row pairs the right neighbour's g number with chiffre1d.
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
                ' Blanking here depends only on trd3 and trh3, the flags set by this path.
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
                ' The same m-prefix rule applies, keyed to trd3 and trh3.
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

        ' No attempt snapped, which includes every drop on or below the socle1 line, so the piece
        ' goes back to triangle28_1's position.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle28_6.Top = triangle28_1.Top
            triangle28_6.Left = triangle28_1.Left

        End If

        ' This is reached only when no rejection left early. compteurtriangle counts accepted
        ' drops and is shown in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub
End Class
