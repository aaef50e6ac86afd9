' Handles the release of the triangle54_6 puzzle tile on Panel1. On a left release it tries to
' snap the tile against a tile already placed, checks the values on the touching edges, and opens
' a calculseul form with one to three calculations built from those values. Three attempts run in
' order, each only if the earlier ones did not snap: the tile to the right of a placed tile, then
' to its left, then below it. Placed tiles are recognised by Enabled = False. Each touching edge
' is read by setting couleur1 or chiffre to a key and then calling couleur_triangle or chiffrage,
' whose results are read right away from couleur, chiffred, chiffreg and chiffreb. A rejected or
' overlapping drop sends the tile back to the position of triangle54_1 and leaves the handler,
' while a successful one raises the compteur counter.
Partial Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs on every mouse release over the tile. Only buttons 2 and 1 are tested by value; any
    ''' other button skips both tests and goes straight to the placement checks, with _mouseDown
    ''' left as it was.
    ''' </summary>
    Private Sub triangle54_6_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle54_6.MouseUpEvent
            ' The right button hides this tile and shows triangle54_1 on top. The handler leaves
            ' here, so the placement checks below do not run.
            If e.button = 2 Then
                triangle54_6.Visible = False
                triangle54_1.Visible = True
                triangle54_1.BringToFront()
                Exit Sub
            End If

            If e.button = 1 Then
                ' Only the left button clears _mouseDown, but the placement logic below runs for
                ' any button other than the right one.
                _mouseDown = False
            End If

            ' These nine flags are shared fields, so they are cleared on each release. Otherwise a
            ' match left from an earlier drop would skip the second and third attempts or open a
            ' form. trgN marks a snap in attempt N, and trdN and trhN mark the two extra
            ' neighbours found for that attempt.
            trg1 = 0
            trd1 = 0
            trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        '1ere PARTIE '1ere PARTIE'1ere PARTIE'1ere PARTIE'1ere PARTIE'1ere PARTIE'1ere PARTIE
        chiffre1g = 2
        chiffre1d = 9
        chiffre1h = 3

        ' First attempt: the tile dropped to the right of a placed tile. Names are built as
        ' triangle{a}_{b}, with a from 1 to 61 and b in 1, 3 and 5, so only odd-numbered tiles
        ' serve as anchors here, and each name is found by scanning all of Panel1.Controls.
        For a = 1 To 61

            For b = 1 To 5 Step 2

                ' The name is rebuilt for every a and b pair, so the inner scan runs 61 × 3 = 183
                ' times per attempt, whether or not a match was already found.
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' chiffre en cours

                        If ctrl.Enabled = False And triangle54_6.Top < socle1.Top - triangle1_1.Height Then

                            ' Only placed anchors count, and only while the dropped tile's Top is
                            ' less than socle1.Top minus triangle1_1.Height. Mid(triangle, 9, 12)
                            ' takes the text after the eight letters of "triangle", so
                            ' triangle12_5 gives the key coul12_5d for that anchor's d edge.
                            couleur1 = "coul" & (Mid(triangle, 9, 12)) & "d"
                            ' couleur1 must be set before this call, because the acceptance test
                            ' below reads couleur as its result.
                            couleur_triangle()


                            ' The snap window is plus or minus 10 pixels around the slot 30 pixels
                            ' right of the anchor, at the same Top. Example: an anchor at Left
                            ' 100, Top 200 and a drop at Left 137, Top 195 give 137 - 130 = 7 and
                            ' 195 - 200 = -5, both inside, so the tile snaps. A drop at Left 141
                            ' gives 11 and is ignored.
                            If (triangle54_6.Top - ctrl.Top <= 10 And triangle54_6.Top - ctrl.Top >= -10) And (triangle54_6.Left - (ctrl.Left + 30) <= 10 And triangle54_6.Left - (ctrl.Left + 30) >= -10) Then
                                ' on l'interdit de déplacement pour permettre de le laisser en place. 
                                ' On récupére sa valeur avant que le triangle ne s'efface suite à la fonction chiffrage

                                If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                    ' chiffre takes the same key as couleur1, so chiffrage reads
                                    ' the same anchor edge. Its value is copied from chiffred at
                                    ' once, before the neighbour checks call chiffrage again.
                                    chiffre = "coul" & (Mid(triangle, 9, 12)) & "d"

                                    chiffrage()

                                    chiffre2d = chiffred

                                    ' The tile is aligned exactly on the slot, and the
                                    ' exact-equality neighbour and overlap tests below depend on
                                    ' that. The loops keep running after a match, so any later
                                    ' anchor whose window also holds the tile repeats these steps.
                                    triangle54_6.Top = ctrl.Top
                                    triangle54_6.Left = ctrl.Left + 30

                                    ' A disabled tile counts as placed, so later drops of other
                                    ' tiles can use this one as an anchor. The rejection paths
                                    ' further down set it back to enabled.
                                    triangle54_6.Enabled = False

                                    trg1 = 1
                                Else
                                    ' A d-edge couleur outside 1 to 4 rejects the drop. The tile
                                    ' returns to triangle54_1's position and the handler ends, so
                                    ' no form opens and the counter stays the same.
                                    triangle54_6.Top = triangle54_1.Top
                                    triangle54_6.Left = triangle54_1.Left

                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next
            Next

        Next

        ' Runs only after a snap. It looks for a placed odd-numbered tile exactly 30 pixels
        ' further right at the same Top, whose g edge touches this tile's d edge.
        If trg1 = 1 Then

            For c = 1 To 61

                For d = 1 To 5 Step 2

                    ' The full scan is repeated rather than reusing the first loop's matches,
                    ' because the position to test has only just been fixed by the snap.
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                couleur_triangle()

                                ' Example: after a snap to Left 130, a neighbour counts only at
                                ' Left 160 with the same Top. If no neighbour is found, trd1 stays
                                ' 0 and the drop still succeeds with a single calculation.
                                If (triangle54_6.Left + 30 = ctrl2.Left And triangle54_6.Top = ctrl2.Top) Then


                                    ' The g edge accepts only couleur 1 or 4, a narrower set than
                                    ' the d edge test above.
                                    If couleur = 1 Or couleur = 4 Then

                                        ' Reads the neighbour's g edge the same way the anchor's d
                                        ' edge was read, keeping the result in chiffre3g for row 2
                                        ' of the form.
                                        chiffre = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                        chiffrage()

                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else
                                        ' A mismatch undoes the snap. The tile is moved back and
                                        ' enabled again so that it can be dragged, and the handler
                                        ' ends before any form is built.
                                        triangle54_6.Top = triangle54_1.Top
                                        triangle54_6.Left = triangle54_1.Left
                                        triangle54_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' The third check looks for a placed odd-numbered tile 53 pixels higher at the same Left,
        ' whose b edge meets this tile's top edge. It requires couleur 3 or 4.
        If trg1 = 1 Then

            For f = 1 To 61

                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "b"
                                couleur_triangle()


                                ' Example: a tile at Top 200, Left 130 matches only a placed tile
                                ' at Top 147, Left 130.
                                If (triangle54_6.Top - 53 = ctrl3.Top And triangle54_6.Left = ctrl3.Left) Then

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle3, 9, 12)) & "b"

                                        chiffrage()


                                        ' chiffre4b is also written by the second attempt, which
                                        ' fills row 3 the same way.
                                        chiffre4b = chiffreb

                                        trh1 = 1
                                    Else
                                        triangle54_6.Top = triangle54_1.Top
                                        triangle54_6.Left = triangle54_1.Left

                                        triangle54_6.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Overlap check over even-numbered tiles (i = 2, 4, 6): a placed one at exactly the same
        ' position means the slot is taken. It runs even when nothing snapped. triangle54_6 is
        ' itself in this set, so it is excluded by name; otherwise its own disabled state after a
        ' snap would always reject it.
        For h = 1 To 61


            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' Exact equality of Top and Left is enough here, because any snapped
                            ' tile was set to the same computed slot coordinates.
                            If (triangle54_6.Top = ctrl4.Top And triangle54_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle54_6") Then
                                ' bloque l'enchainement du triangle0333 si il est posé sur un autre triangle


                                triangle54_6.Enabled = True
                                ' This rejection comes after the neighbour values were read but
                                ' before any form opens or the counter changes.
                                triangle54_6.Top = triangle54_1.Top
                                triangle54_6.Left = triangle54_1.Left
                                triangle54_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Builds the form for the first attempt. Row 1 always holds the anchor's d value against
        ' chiffre1g, and rows 2 and 3 are filled only when trd1 or trh1 is set.
        If trg1 = 1 Then


            Dim calculseul As calculseul
            calculseul = New calculseul()
            ' The form is shown first and then receives its texts during this same handler run.
            calculseul.Show()

            ' operation chooses the sign. Value 1 keeps a fixed order; 2 and 4 put the larger
            ' value first; 3 picks the order at random. Any other value leaves the row 1 fields as
            ' the form created them.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            ElseIf operation = 2 Then

                ' Putting the larger value first keeps the subtraction non-negative. Example: an
                ' anchor value of 5 against chiffre1g = 2 gives 5 - 2. When the values are equal,
                ' the Else branch puts chiffre1g first, which gives the same numbers.
                If chiffre2d > chiffre1g Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' ramdomiser les facteurs 
                Randomize()

                ' Rnd returns a value in [0, 1), so 2 * Rnd() + 1 lies in [1, 3) and Int gives 1
                ' or 2. A result of 1 puts the anchor's value first, and 2 swaps the factors.
                mul = Int((2 * Rnd()) + 1)

                If mul = 1 Then
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If

                calculseul.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' afiicher le plus grand chiffre en 1er
                If chiffre2d > chiffre1g Then
                    ' Division uses the same larger-first rule as subtraction, so the dividend is
                    ' never the smaller of the two.
                    calculseul.chiffre1.Text = chiffre2d
                    calculseul.chiffre2.Text = chiffre1g
                Else
                    calculseul.chiffre1.Text = chiffre1g
                    calculseul.chiffre2.Text = chiffre2d
                End If
                calculseul.signe1.Text = ":"

            End If

            ' Row 2 pairs the right-hand neighbour's chiffre3g with this tile's chiffre1d, using
            ' the same ordering rules as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                ElseIf operation = 2 Then

                    ' Example: a neighbour value of 4 against chiffre1d = 9 fails 4 > 9, so the
                    ' row reads 9 - 4.
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()

                    ' Each row makes its own random draw, so rows of one form can come out in
                    ' different orders.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul.chiffre3.Text = chiffre3g
                        calculseul.chiffre4.Text = chiffre1d
                    Else
                        calculseul.chiffre3.Text = chiffre1d
                        calculseul.chiffre4.Text = chiffre3g
                    End If
                    calculseul.signe2.Text = ":"


                End If
            End If

            ' Row 3 pairs the upper neighbour's chiffre4b with this tile's chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4b
                    calculseul.chiffre6.Text = chiffre1h
                    calculseul.signe3.Text = "+"
                ElseIf operation = 2 Then

                    ' Example: chiffre4b = 7 against chiffre1h = 3 gives 7 - 3.
                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "-"

                ElseIf operation = 3 Then
                    Randomize()

                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = "x"

                ElseIf operation = 4 Then

                    If chiffre4b > chiffre1h Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                    Else
                        calculseul.chiffre5.Text = chiffre1h
                        calculseul.chiffre6.Text = chiffre4b
                    End If
                    calculseul.signe3.Text = ":"


                End If
            End If

            ' A row with no neighbour shows "/" in its operands and answer box, and the box is
            ' disabled, so only the calculations that were found can be answered.
            If trd1 = 0 Then
                calculseul.chiffre3.Text = "/"
                calculseul.chiffre4.Text = "/"
                calculseul.resultat2.Text = "/"
                calculseul.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculseul.chiffre5.Text = "/"
                calculseul.chiffre6.Text = "/"
                calculseul.resultat3.Text = "/"
                calculseul.resultat3.Enabled = False
            End If

            ' When only row 1 is filled, the total box is also blanked and disabled. With one or
            ' two extra rows it stays usable.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If

            ' forme de la multiplication classique
            If chiffremultiple = 1 Then
                ' When chiffremultiple is 1, each filled row gets nombrechiffre followed by " x"
                ' in both of its m labels. Rows shown as "/" keep their m labels unchanged.
                calculseul.m1.Text = nombrechiffre & " x"
                calculseul.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul.m3.Text = nombrechiffre & " x"
                    calculseul.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul.m5.Text = nombrechiffre & " x"
                    calculseul.m6.Text = nombrechiffre & " x"
                End If
            End If


        End If
        '2 EME PARTIE '2 EME PARTIE'2 EME PARTIE'2 EME PARTIE'2 EME PARTIE'2 EME PARTIE'2 EME PARTIE
        If trg1 = 0 Then

            ' Second attempt, run only when the first did not snap. It uses the same scan, but the
            ' tile sits 30 pixels left of the anchor and touches the anchor's g edge.
            For a = 1 To 61

                For b = 1 To 5 Step 2


                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' chiffre en cours


                            If ctrl.Enabled = False And triangle54_6.Top < socle1.Top - triangle1_1.Height Then

                                ' Key example: anchor triangle7_3 gives coul7_3g.
                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "g"
                                couleur_triangle()

                                ' The window is plus or minus 10 pixels around ctrl.Left - 30.
                                ' Example: an anchor at Left 100 and a drop at Left 64 give 64 -
                                ' 70 = -6, which is inside. A drop at Left 58 gives -12 and is
                                ' skipped.
                                If (triangle54_6.Top - ctrl.Top <= 10 And triangle54_6.Top - ctrl.Top >= -10) And (triangle54_6.Left - (ctrl.Left - 30) <= 10 And triangle54_6.Left - (ctrl.Left - 30) >= -10) Then
                                    ' on l'interdit de déplacement pour permettre de le laisser en place. 
                                    ' On récupére sa valeur avant que le triangle ne s'efface suite à la fonction chiffrage

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "g"

                                        chiffrage()

                                        ' chiffre2g feeds row 1 of this attempt's form, paired
                                        ' with chiffre1d.
                                        chiffre2g = chiffreg


                                        triangle54_6.Top = ctrl.Top
                                        triangle54_6.Left = ctrl.Left - 30

                                        triangle54_6.Enabled = False

                                        trg2 = 1
                                        ' gauche is set only on this path; this handler neither
                                        ' reads it nor clears it.
                                        gauche = 1
                                    Else
                                        triangle54_6.Top = triangle54_1.Top
                                        triangle54_6.Left = triangle54_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next

            ' Looks for a neighbour exactly 30 pixels further left, whose d edge meets this tile's
            ' g edge. Any couleur from 1 to 4 passes, and the result goes to chiffre3d and trd2.
            If trg2 = 1 Then

                For c = 1 To 61


                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()


                                    ' Example: after a snap to Left 70, only a placed tile at Left
                                    ' 40 with the same Top is taken.
                                    If (triangle54_6.Left - 30 = ctrl2.Left And triangle54_6.Top = ctrl2.Top) Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"

                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd2 = 1
                                        Else
                                            triangle54_6.Top = triangle54_1.Top
                                            triangle54_6.Left = triangle54_1.Left
                                            triangle54_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' The upper neighbour check is the same as in the first attempt and writes chiffre4b
            ' and trh2.
            If trg2 = 1 Then

                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "b"
                                    couleur_triangle()


                                    ' A placed tile 53 pixels higher at the same Left. A couleur
                                    ' other than 3 or 4 undoes the snap.
                                    If (triangle54_6.Top - 53 = ctrl3.Top And triangle54_6.Left = ctrl3.Left) Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "b"

                                            chiffrage()


                                            chiffre4b = chiffreb

                                            trh2 = 1
                                        Else
                                            triangle54_6.Top = triangle54_1.Top
                                            triangle54_6.Left = triangle54_1.Left

                                            triangle54_6.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Same overlap check as in the first attempt. It runs whenever the first attempt
            ' failed, even if this one did not snap either.
            For h = 1 To 61


                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If (triangle54_6.Top = ctrl4.Top And triangle54_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle54_6") Then
                                    ' bloque l'enchainement du triangle0333 si il est posé sur un autre triangle


                                    triangle54_6.Enabled = True
                                    triangle54_6.Top = triangle54_1.Top
                                    triangle54_6.Left = triangle54_1.Left
                                    triangle54_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Form rows for the second attempt: row 1 is the anchor's g value against chiffre1d,
            ' row 2 the left neighbour's chiffre3d against chiffre1g, and row 3 chiffre4b against
            ' chiffre1h.
            If trg2 = 1 Then

                Dim calculseul As calculseul
                calculseul = New calculseul()
                calculseul.Show()

                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' Example with operation 2 and an anchor g value of 5: 5 > 9 is false, so row
                    ' 1 reads 9 - 5.
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then

                    ' ramdomiser les facteurs 
                    Randomize()

                    ' Same draw as in the first attempt, giving 1 or 2 with equal chance.
                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If

                    calculseul.signe1.Text = "x"

                ElseIf operation = 4 Then

                    ' afiicher le plus grand chiffre en 1er
                    If chiffre2g > chiffre1d Then
                        calculseul.chiffre1.Text = chiffre2g
                        calculseul.chiffre2.Text = chiffre1d
                    Else
                        calculseul.chiffre1.Text = chiffre1d
                        calculseul.chiffre2.Text = chiffre2g
                    End If
                    calculseul.signe1.Text = ":"

                End If

                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        ' Row 2 compares the left neighbour's value with chiffre1g = 2. A value of
                        ' 6 gives 6 - 2.
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()

                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"


                    End If
                End If

                ' Row 3 is filled exactly as in the first attempt, from chiffre4b and chiffre1h.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()

                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = ":"


                    End If
                End If

                ' Blanking and disabling follow the same rules as in the first attempt, driven by
                ' trd2 and trh2.
                If trd2 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If

                If trd2 = 0 And trh2 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If

                ' forme de la multiplication classique
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    ' Row 3's m labels are set only when the upper neighbour was found.
                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If

                End If


            End If
        End If


        '3 EME PARTIE '3 EME PARTIE'3 EME PARTIE'3 EME PARTIE'3 EME PARTIE'3 EME PARTIE'3 EME PARTIE
        If trg1 = 0 And trg2 = 0 Then

            ' Third attempt, run only when neither earlier attempt snapped. The tile is dropped
            ' below a placed odd-numbered tile and touches its b edge, which accepts couleur 3 or
            ' 4.
            For a = 1 To 61

                For b = 1 To 5 Step 2


                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' chiffre en cours


                            If ctrl.Enabled = False And triangle54_6.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "b"
                                couleur_triangle()

                                ' The tile's Top is compared with ctrl.Top + 53. Example: an
                                ' anchor at Top 100, Left 60 and a drop at Top 158, Left 55 give
                                ' 158 - 100 - 53 = 5 and 55 - 60 = -5, both inside, so the tile
                                ' snaps to Top 153, Left 60.
                                If (triangle54_6.Top - ctrl.Top - 53 <= 10 And triangle54_6.Top - ctrl.Top - 53 >= -10) And (triangle54_6.Left - ctrl.Left <= 10 And triangle54_6.Left - ctrl.Left >= -10) Then
                                    ' on l'interdit de déplacement pour permettre de le laisser en place. 
                                    ' On récupére sa valeur avant que le triangle ne s'efface suite à la fonction chiffrage

                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & (Mid(triangle, 9, 12)) & "b"

                                        chiffrage()

                                        ' chiffre2b holds the anchor's b value for row 1, paired
                                        ' with chiffre1h.
                                        chiffre2b = chiffreb

                                        ' The tile is placed 53 pixels lower at the anchor's Left,
                                        ' the same vertical offset the upper neighbour checks use.
                                        triangle54_6.Top = ctrl.Top + 53
                                        triangle54_6.Left = ctrl.Left
                                        triangle54_6.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle54_6.Top = triangle54_1.Top
                                        triangle54_6.Left = triangle54_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
            ' Looks for a left neighbour at exactly Left - 30 whose d edge accepts any couleur
            ' from 1 to 4. Its value goes to chiffre3d.
            If trg3 = 1 Then

                For c = 1 To 61


                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    couleur_triangle()


                                    ' Example: after a snap to Left 60, only a placed tile at Left
                                    ' 30 with the same Top is taken.
                                    If (triangle54_6.Left - 30 = ctrl2.Left And triangle54_6.Top = ctrl2.Top) Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & (Mid(triangle2, 9, 12)) & "d"

                                            chiffrage()

                                            chiffre3d = chiffred

                                            trd3 = 1
                                        Else
                                            triangle54_6.Top = triangle54_1.Top
                                            triangle54_6.Left = triangle54_1.Left
                                            triangle54_6.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' Looks for a right neighbour at exactly Left + 30 whose g edge accepts couleur 1 or
            ' 4. Its value goes to chiffre4g, and trh3 marks row 3 even though this neighbour is
            ' beside the tile, not above it.
            If trg3 = 1 Then

                For f = 1 To 61

                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "g"
                                    couleur_triangle()


                                    ' Example: after a snap to Left 60, only a placed tile at Left
                                    ' 90 with the same Top is taken.
                                    If (triangle54_6.Left + 30 = ctrl3.Left And triangle54_6.Top = ctrl3.Top) Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & (Mid(triangle3, 9, 12)) & "g"

                                            chiffrage()


                                            chiffre4g = chiffreg

                                            trh3 = 1
                                        Else
                                            triangle54_6.Top = triangle54_1.Top
                                            triangle54_6.Left = triangle54_1.Left

                                            triangle54_6.Enabled = True

                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Overlap check as before, reached only when both earlier attempts failed.
            For h = 1 To 61


                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If (triangle54_6.Top = ctrl4.Top And triangle54_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle54_6") Then
                                    ' bloque l'enchainement du triangle0333 si il est posé sur un autre triangle


                                    triangle54_6.Enabled = True
                                    triangle54_6.Top = triangle54_1.Top
                                    triangle54_6.Left = triangle54_1.Left
                                    triangle54_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' Form rows for the third attempt: row 1 is the anchor's b value against chiffre1h,
            ' row 2 the left neighbour's d value against chiffre1g, and row 3 the right
            ' neighbour's g value against chiffre1d.
            If trg3 = 1 Then

                Dim calculseul As calculseul
                calculseul = New calculseul()
                calculseul.Show()

                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2b
                    calculseul.chiffre2.Text = chiffre1h
                    calculseul.signe1.Text = "+"
                ElseIf operation = 2 Then

                    ' Example: chiffre2b = 1 against chiffre1h = 3 fails 1 > 3, so row 1 reads 3 -
                    ' 1.
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = "-"
                ElseIf operation = 3 Then

                    ' ramdomiser les facteurs 
                    Randomize()

                    mul = Int((2 * Rnd()) + 1)

                    If mul = 1 Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If

                    calculseul.signe1.Text = "x"

                ElseIf operation = 4 Then

                    ' afiicher le plus grand chiffre en 1er
                    If chiffre2b > chiffre1h Then
                        calculseul.chiffre1.Text = chiffre2b
                        calculseul.chiffre2.Text = chiffre1h
                    Else
                        calculseul.chiffre1.Text = chiffre1h
                        calculseul.chiffre2.Text = chiffre2b
                    End If
                    calculseul.signe1.Text = ":"

                End If

                ' Row 2 is filled as in the second attempt, from chiffre3d and chiffre1g.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()

                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul.chiffre3.Text = chiffre3d
                            calculseul.chiffre4.Text = chiffre1g
                        Else
                            calculseul.chiffre3.Text = chiffre1g
                            calculseul.chiffre4.Text = chiffre3d
                        End If
                        calculseul.signe2.Text = ":"


                    End If
                End If

                ' Row 3 here uses chiffre4g from the right neighbour rather than chiffre4b, paired
                ' with chiffre1d.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4g
                        calculseul.chiffre6.Text = chiffre1d
                        calculseul.signe3.Text = "+"
                    ElseIf operation = 2 Then

                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "-"

                    ElseIf operation = 3 Then
                        Randomize()

                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = "x"

                    ElseIf operation = 4 Then

                        If chiffre4g > chiffre1d Then
                            calculseul.chiffre5.Text = chiffre4g
                            calculseul.chiffre6.Text = chiffre1d
                        Else
                            calculseul.chiffre5.Text = chiffre1d
                            calculseul.chiffre6.Text = chiffre4g
                        End If
                        calculseul.signe3.Text = ":"


                    End If
                End If

                ' Unused rows are blanked exactly as in the other attempts.
                If trd3 = 0 Then
                    calculseul.chiffre3.Text = "/"
                    calculseul.chiffre4.Text = "/"
                    calculseul.resultat2.Text = "/"
                    calculseul.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculseul.chiffre5.Text = "/"
                    calculseul.chiffre6.Text = "/"
                    calculseul.resultat3.Text = "/"
                    calculseul.resultat3.Enabled = False
                End If

                If trd3 = 0 And trh3 = 0 Then
                    calculseul.total.Text = "/"
                    calculseul.total.Enabled = False
                End If

                ' forme de la multiplication classique
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    ' Row 3's m labels follow trh3, which here means the right neighbour was
                    ' found.
                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If
        ' Reached with no flag set when no attempt snapped, for example a drop too low relative to
        ' socle1 or more than 10 pixels from every slot. The tile goes back to triangle54_1's
        ' position; this handler did not disable it on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle54_6.Top = triangle54_1.Top
            triangle54_6.Left = triangle54_1.Left
        End If

        ' Every rejection leaves through Exit Sub before this point, so a flag set here means a
        ' completed placement. The counter rises by one for each placed tile and is shown in
        ' compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

     End Sub


End Class
