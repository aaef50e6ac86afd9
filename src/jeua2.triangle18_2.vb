' Handles the release of the puzzle tile triangle18_2 on Panel1: the right button swaps it for
' triangle18_3, and any other release tries to snap it beside a tile already placed. Placed tiles
' are recognised by Enabled = False, and the handler scans controls named triangle<n>_1, _3 or _5
' for a neighbour on its left, then on its right, then above it; after a snap it checks the other
' two sides of the new spot by exact coordinates. Each matched side must have an allowed couleur
' value from couleur_triangle() and yields a number from chiffrage(). Those numbers, paired with
' this tile's own fixed side values, fill a new calculseul form with up to three operations chosen
' by the operation field. A wrong colour or an overlap with a placed triangle<n>_2, _4 or _6 sends
' the tile back to triangle18_1's position and ends the handler, while an accepted placement
' raises compteurtriangle by one.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs three placement attempts in a fixed order, each only if every earlier one set no flag:
    ''' left neighbour (trg1), right neighbour (trg2, only when trg1 = 0), neighbour above (trg3,
    ''' only when trg1 and trg2 are both 0). Within an attempt the tile snaps first, then the two
    ''' other sides are read, then the overlap scan runs, and only after that scan passes is a
    ''' calculseul form opened, so a rejected overlap never leaves a form on screen.
    ''' </summary>
    Private Sub triangle18_2_MouseUpEvent(ByVal sender As System.Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle18_2.MouseUpEvent
        ' The right button hides this tile and shows triangle18_3 in front of the others. The
        ' placement checks below do not run on this same release.
        If e.button = 2 Then
            triangle18_2.Visible = False
            triangle18_3.Visible = True
            triangle18_3.BringToFront()
            Exit Sub
        End If
        ' Only the left button clears _mouseDown; a release with any button value other than 1 or
        ' 2 still goes through every placement check below, with _mouseDown left as it was.
        If e.button = 1 Then
            _mouseDown = False
        End If

        ' The nine flags record which sides matched: trg marks the main snap, trd and trh the two
        ' extra sides, and the digit 1, 2 or 3 names the attempt (left, right, above neighbour).
        ' They are not declared in this method, so without this reset a previous release's values
        ' would reach the later If blocks and the counter test at the end.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed values of this tile's own g, d and h sides; each is the second operand of a
        ' pairing below, for example a left neighbour's d value is paired with chiffre1g.
        chiffre1g = 9
        chiffre1d = 9
        chiffre1h = 3

        ' First attempt, neighbour on the left. Names are built as triangle<a>_<b> with a from 1
        ' to 61 and b in 1, 3, 5, so only odd-suffix tiles are candidate neighbours; each of the
        ' 183 names is compared against every control in Panel1.
        For a = 1 To 61 Step 1
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' Matching is by Name, so a control is found only if it sits directly in
                ' Panel1.Controls under exactly that name.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Enabled = False marks a placed tile, the same mark this tile receives
                        ' when it snaps. The height test allows a snap only while this tile's Top
                        ' is less than socle1.Top minus triangle1_1's height, so a drop at or
                        ' below that line attaches to nothing and ends up sent home at the end.
                        If ctrl.Enabled = False And triangle18_2.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the eight letters of "triangle" and keeps
                            ' the rest, since 12 characters reach past the end of every name built
                            ' here: triangle5_3 gives coul5_3d, the key of tile 5_3's d side.
                            ' couleur_triangle() is handed the key in couleur1 and its result is
                            ' read from couleur.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The drop counts as touching when this tile's Top is within 10 pixels
                            ' of the neighbour's and its Left within 10 pixels of the spot 30
                            ' pixels to the neighbour's right. Example: neighbour at Left 200, Top
                            ' 100, drop at Left 237, Top 95 gives 237 - 230 = 7 and 95 - 100 = -5,
                            ' both inside, so the tile snaps to Left 230, Top 100.
                            If triangle18_2.Top - ctrl.Top <= 10 And triangle18_2.Top - ctrl.Top >= -10 And triangle18_2.Left - (ctrl.Left + 30) <= 10 And triangle18_2.Left - (ctrl.Left + 30) >= -10 Then
                                ' The neighbour's d side accepts couleur 1 or 4. Any other value
                                ' on a neighbour within reach rejects the drop at once, and the
                                ' right and above attempts are then never tried.
                                If couleur = 1 Or couleur = 4 Then
                                    ' chiffrage() reads the same coul…d key from chiffre and
                                    ' leaves the side's value in chiffred, kept as chiffre2d for
                                    ' the first row of the calculation.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to the exact spot is what lets the side checks
                                    ' below use exact equality instead of the 10-pixel tolerance.
                                    triangle18_2.Top = ctrl.Top
                                    triangle18_2.Left = ctrl.Left + 30

                                    ' Disabling marks the tile as placed for the Enabled = False
                                    ' tests that every scan uses. The loops do not stop here, so
                                    ' later names are still compared against the new position.
                                    triangle18_2.Enabled = False
                                    trg1 = 1
                                Else
                                    ' triangle18_1's current Top and Left serve as this tile's
                                    ' home position whenever a drop is rejected.
                                    triangle18_2.Top = triangle18_1.Top
                                    triangle18_2.Left = triangle18_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next

            Next
        Next
        '---------------------------------------------------
        If trg1 = 1 Then
            ' Second side of the new spot: a placed odd-suffix tile at the same Top whose Left is
            ' exactly 30 more than this tile's is the right-hand neighbour, and its g side meets
            ' this tile's d side.
            For c = 1 To 61 Step 1
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' Exact equality is enough here because the tile was just moved
                                ' onto the grid spot above.
                                If triangle18_2.Left + 30 = ctrl2.Left And triangle18_2.Top = ctrl2.Top Then
                                    ' The g side accepts couleur 3 or 4; trd1 marks the second row
                                    ' as used.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' A mismatch here undoes the whole placement; Enabled goes
                                        ' back to True because the snap above set it to False.
                                        triangle18_2.Top = triangle18_1.Top
                                        triangle18_2.Left = triangle18_1.Left
                                        triangle18_2.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        '------------------------------------------------
        If trg1 = 1 Then
            ' Third side: a placed tile whose Top is exactly 53 less than this tile's at the same
            ' Left, i.e. directly above; its b side meets this tile's h side.
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle18_2.Top - 53 = ctrl3.Top And triangle18_2.Left = ctrl3.Left Then
                                    ' The b side accepts couleur 2 or 4; chiffreb, the output of
                                    ' chiffrage() for a b key, becomes chiffre4b for the third
                                    ' row.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle18_2.Top = triangle18_1.Top
                                        triangle18_2.Left = triangle18_1.Left
                                        triangle18_2.Enabled = True

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If
        ' Overlap scan over even-suffix tiles (2, 4, 6): a placed one at exactly this tile's Top
        ' and Left means the spot is taken, so the tile goes home, is re-enabled and the handler
        ' ends before any form opens or the counter rises. It runs even when no neighbour was
        ' found.
        For h = 1 To 61 Step 1
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle18_2 is itself in this range (a = 18, i = 2) and, once
                            ' snapped, is disabled at its own position, so the name test keeps it
                            ' from matching itself.
                            If triangle18_2.Top = ctrl4.Top And triangle18_2.Left = ctrl4.Left And ctrl4.Name <> "triangle18_2" Then
                                triangle18_2.Enabled = True
                                triangle18_2.Top = triangle18_1.Top
                                triangle18_2.Left = triangle18_1.Left
                                triangle18_2.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next
        Next
        ' One new calculseul instance is created per accepted placement; its boxes are filled
        ' after Show(), while it is already on screen.
        If trg1 = 1 Then
            Dim calculseul As New calculseul
            calculseul.Show()

            ' operation selects the operation for every row: 1 addition, 2 subtraction, 3
            ' multiplication, 4 division. Addition keeps the neighbour's value first; any value
            ' outside 1 to 4 leaves this row's operand and sign boxes untouched.
            If operation = 1 Then
                calculseul.chiffre1.Text = chiffre2d
                calculseul.chiffre2.Text = chiffre1g
                calculseul.signe1.Text = "+"
            Else
                If operation = 2 Then
                    ' Subtraction puts the operand that compares greater first, so with numbers
                    ' the result is not negative: chiffre2d = 4 and chiffre1g = 9 gives 9 - 4. On
                    ' equal values the Else branch runs, which shows the same two numbers.
                    If chiffre2d > chiffre1g Then
                        calculseul.chiffre1.Text = chiffre2d
                        calculseul.chiffre2.Text = chiffre1g
                    Else
                        calculseul.chiffre1.Text = chiffre1g
                        calculseul.chiffre2.Text = chiffre2d
                    End If
                    calculseul.signe1.Text = "-"
                Else
                    If operation = 3 Then
                        ' Order does not change a product, so it is drawn at random: Rnd() lies in
                        ' [0, 1), 2 * Rnd() + 1 in [1, 3), and Int gives 1 or 2 with about even
                        ' odds; 1 keeps the neighbour's value first and 2 swaps. Randomize()
                        ' reseeds from the timer before each draw.
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul.chiffre1.Text = chiffre2d
                            calculseul.chiffre2.Text = chiffre1g
                        Else
                            calculseul.chiffre1.Text = chiffre1g
                            calculseul.chiffre2.Text = chiffre2d
                        End If
                        calculseul.signe1.Text = "x"
                    Else
                        If operation = 4 Then
                            ' Division uses the same greater-first rule as subtraction, e.g. 9 : 3
                            ' rather than 3 : 9.
                            If chiffre2d > chiffre1g Then
                                calculseul.chiffre1.Text = chiffre2d
                                calculseul.chiffre2.Text = chiffre1g
                            Else
                                calculseul.chiffre1.Text = chiffre1g
                                calculseul.chiffre2.Text = chiffre2d
                            End If
                            calculseul.signe1.Text = ":"

                        End If
                    End If
                End If
            End If


            ' Second row pairs the right neighbour's g value with this tile's d value, under the
            ' same operation rules as the first row.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre3.Text = chiffre3g
                    calculseul.chiffre4.Text = chiffre1d
                    calculseul.signe2.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre3g > chiffre1d Then
                            calculseul.chiffre3.Text = chiffre3g
                            calculseul.chiffre4.Text = chiffre1d
                        Else
                            calculseul.chiffre3.Text = chiffre1d
                            calculseul.chiffre4.Text = chiffre3g
                        End If
                        calculseul.signe2.Text = "-"
                    Else
                        If operation = 3 Then
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul.chiffre3.Text = chiffre3g
                                calculseul.chiffre4.Text = chiffre1d
                            Else
                                calculseul.chiffre3.Text = chiffre1d
                                calculseul.chiffre4.Text = chiffre3g
                            End If
                            calculseul.signe2.Text = "x"
                        Else
                            If operation = 4 Then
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
                    End If
                End If

            End If
            ' Third row pairs the upper neighbour's b value with this tile's h value.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul.chiffre5.Text = chiffre4b
                    calculseul.chiffre6.Text = chiffre1h
                    calculseul.signe3.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul.chiffre5.Text = chiffre4b
                            calculseul.chiffre6.Text = chiffre1h
                        Else
                            calculseul.chiffre5.Text = chiffre1h
                            calculseul.chiffre6.Text = chiffre4b
                        End If
                        calculseul.signe3.Text = "-"
                    Else
                        If operation = 3 Then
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
                        Else
                            If operation = 4 Then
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
                    End If
                End If
            End If

            ' Rows without a matching side show "/" in place of operands, and their result boxes
            ' are disabled, so only rows that have operands can be answered.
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

            ' With neither extra row present only one operation is shown, and the total box is
            ' disabled as well.
            If trd1 = 0 And trh1 = 0 Then
                calculseul.total.Text = "/"
                calculseul.total.Enabled = False
            End If

            ' When chiffremultiple is 1 each used operand gets the label nombrechiffre & " x" in
            ' its m box, e.g. nombrechiffre = 3 gives "3 x"; m boxes of rows shown as "/" are left
            ' unset.
            If chiffremultiple = 1 Then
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

        '----------------------gauche---------------------------------
        If trg1 = 0 Then
            ' Second attempt, reached only when no left neighbour was taken: look for a placed
            ' neighbour on the right, testing the neighbour's g side.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle18_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Target spot is 30 pixels to the neighbour's left. Example:
                                ' neighbour at Left 200, Top 100, drop at Left 175, Top 104 gives
                                ' 175 - 170 = 5 and 4, so the tile snaps to Left 170, Top 100.
                                If triangle18_2.Top - ctrl.Top <= 10 And triangle18_2.Top - ctrl.Top >= -10 And triangle18_2.Left - (ctrl.Left - 30) <= 10 And triangle18_2.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Same rule as the first attempt, for the g side: couleur 3 or
                                    ' 4 is accepted, and any other value within reach sends the
                                    ' tile home and skips the above attempt.
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle18_2.Top = ctrl.Top
                                        triangle18_2.Left = ctrl.Left - 30

                                        triangle18_2.Enabled = False
                                        trg2 = 1
                                        ' gauche is set only in this attempt and is not reset by
                                        ' this handler, so this handler sets it to 1 only when the
                                        ' tile snaps to a neighbour's left.
                                        gauche = 1
                                    Else
                                        triangle18_2.Top = triangle18_1.Top
                                        triangle18_2.Left = triangle18_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            '---------------------------------------------------
            If trg2 = 1 Then
                ' Left side of the new spot: a placed tile exactly 30 pixels to the left at the
                ' same Top, tested on its d side (couleur 1 or 4); its value goes to chiffre3d and
                ' trd2.
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle18_2.Left - 30 = ctrl2.Left And triangle18_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle18_2.Top = triangle18_1.Top
                                            triangle18_2.Left = triangle18_1.Left
                                            triangle18_2.Enabled = True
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
                ' Upper side of the new spot, as in the first attempt: 53 pixels above at the same
                ' Left, b side, couleur 2 or 4, value into chiffre4b and trh2.
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle18_2.Top - 53 = ctrl3.Top And triangle18_2.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle18_2.Top = triangle18_1.Top
                                            triangle18_2.Left = triangle18_1.Left
                                            triangle18_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' The overlap scan is repeated because the tile has moved since the scan in the first
            ' attempt ran.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle18_2.Top = ctrl4.Top And triangle18_2.Left = ctrl4.Left And ctrl4.Name <> "triangle18_2" Then
                                    triangle18_2.Enabled = True
                                    triangle18_2.Top = triangle18_1.Top
                                    triangle18_2.Left = triangle18_1.Left
                                    triangle18_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In this form, row 1 pairs the right neighbour's g value (chiffre2g) with this tile's
            ' d value, row 2 the left neighbour's d value with this tile's g value, and row 3 the
            ' upper neighbour's b value with this tile's h value.
            If trg2 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()

                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2g
                    calculseul.chiffre2.Text = chiffre1d
                    calculseul.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        ' Greater-first ordering as in the first form, here between chiffre2g and
                        ' chiffre1d.
                        If chiffre2g > chiffre1d Then
                            calculseul.chiffre1.Text = chiffre2g
                            calculseul.chiffre2.Text = chiffre1d
                        Else

                            calculseul.chiffre1.Text = chiffre1d
                            calculseul.chiffre2.Text = chiffre2g
                        End If
                        calculseul.signe1.Text = "-"
                    Else
                        If operation = 3 Then
                            ' Same even 1-or-2 draw deciding which operand comes first in the
                            ' product.
                            Randomize()
                            mul = Int((2 * Rnd()) + 1)
                            If mul = 1 Then
                                calculseul.chiffre1.Text = chiffre2g
                                calculseul.chiffre2.Text = chiffre1d
                            Else
                                calculseul.chiffre1.Text = chiffre1d
                                calculseul.chiffre2.Text = chiffre2g
                            End If
                            calculseul.signe1.Text = "x"
                        Else
                            If operation = 4 Then
                                If chiffre2g > chiffre1d Then
                                    calculseul.chiffre1.Text = chiffre2g
                                    calculseul.chiffre2.Text = chiffre1d
                                Else
                                    calculseul.chiffre1.Text = chiffre1d
                                    calculseul.chiffre2.Text = chiffre2g
                                End If
                                calculseul.signe1.Text = ":"
                            End If
                        End If
                    End If
                End If


                ' The left side of the new spot fills row 2 only if trd2 was set by its
                ' exact-position check.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculseul.chiffre3.Text = chiffre3d
                                calculseul.chiffre4.Text = chiffre1g
                            Else
                                calculseul.chiffre3.Text = chiffre1g
                                calculseul.chiffre4.Text = chiffre3d
                            End If
                            calculseul.signe2.Text = "-"
                        Else
                            If operation = 3 Then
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
                            Else
                                If operation = 4 Then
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
                        End If
                    End If

                End If
                ' Row 3 here uses the same upper-side values and rules as row 3 of the first form.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4b
                        calculseul.chiffre6.Text = chiffre1h
                        calculseul.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre4b > chiffre1h Then
                                calculseul.chiffre5.Text = chiffre4b
                                calculseul.chiffre6.Text = chiffre1h
                            Else
                                calculseul.chiffre5.Text = chiffre1h
                                calculseul.chiffre6.Text = chiffre4b
                            End If
                            calculseul.signe3.Text = "-"
                        Else
                            If operation = 3 Then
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
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If
                ' The "/" marking below depends on trd2 and trh2 only, since trd1 and trh1 stay 0
                ' in this attempt.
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
                ' Labels follow the same rule as in the first form, using this attempt's flags.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        '-------------------------------------------------------------

        If trg1 = 0 And trg2 = 0 Then
            ' Third attempt, reached only when neither side attempt snapped: look for a placed
            ' neighbour above, using the neighbour's b side, which must have couleur 2 or 4.
            For a = 1 To 61 Step 1
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle18_2.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The target spot is 53 pixels below the neighbour at the same
                                ' Left. Example: neighbour at Top 100, Left 200, drop at Top 160,
                                ' Left 195 gives 160 - 100 - 53 = 7 and -5, so the tile snaps to
                                ' Top 153, Left 200.
                                If triangle18_2.Top - ctrl.Top - 53 <= 10 And triangle18_2.Top - ctrl.Top - 53 >= -10 And triangle18_2.Left - ctrl.Left <= 10 And triangle18_2.Left - ctrl.Left >= -10 Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle18_2.Top = ctrl.Top + 53
                                        triangle18_2.Left = ctrl.Left

                                        triangle18_2.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle18_2.Top = triangle18_1.Top
                                        triangle18_2.Left = triangle18_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next

                Next
            Next
            '---------------------------------------------------
            If trg3 = 1 Then
                ' Left side of the new spot: exactly 30 pixels to the left, d side with couleur 1
                ' or 4, value into chiffre3d and trd3.
                For c = 1 To 61 Step 1
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle18_2.Left - 30 = ctrl2.Left And triangle18_2.Top = ctrl2.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle18_2.Top = triangle18_1.Top
                                            triangle18_2.Left = triangle18_1.Left
                                            triangle18_2.Enabled = True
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
                ' Right side of the new spot: exactly 30 pixels to the right, g side with couleur
                ' 3 or 4; its value is kept as chiffre4g under trh3, so in this attempt the third
                ' row holds a side pairing rather than an upper one.
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle18_2.Left + 30 = ctrl3.Left And triangle18_2.Top = ctrl3.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle18_2.Top = triangle18_1.Top
                                            triangle18_2.Left = triangle18_1.Left
                                            triangle18_2.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If
            ' Overlap scan again, for the position just taken below the neighbour.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle18_2.Top = ctrl4.Top And triangle18_2.Left = ctrl4.Left And ctrl4.Name <> "triangle18_2" Then
                                    triangle18_2.Enabled = True
                                    triangle18_2.Top = triangle18_1.Top
                                    triangle18_2.Left = triangle18_1.Left
                                    triangle18_2.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' In this form, row 1 pairs the upper neighbour's b value with this tile's h value,
            ' row 2 the left neighbour's d value with this tile's g value, and row 3 the right
            ' neighbour's g value with this tile's d value.
            If trg3 = 1 Then
                Dim calculseul As New calculseul
                calculseul.Show()

                If operation = 1 Then
                    calculseul.chiffre1.Text = chiffre2b
                    calculseul.chiffre2.Text = chiffre1h
                    calculseul.signe1.Text = "+"
                Else
                    If operation = 2 Then
                        If chiffre2b > chiffre1h Then
                            calculseul.chiffre1.Text = chiffre2b
                            calculseul.chiffre2.Text = chiffre1h
                        Else

                            calculseul.chiffre1.Text = chiffre1h
                            calculseul.chiffre2.Text = chiffre2b
                        End If
                        calculseul.signe1.Text = "-"
                    Else
                        If operation = 3 Then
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
                        Else
                            If operation = 4 Then
                                If chiffre2b > chiffre1h Then
                                    calculseul.chiffre1.Text = chiffre2b
                                    calculseul.chiffre2.Text = chiffre1h
                                Else
                                    calculseul.chiffre1.Text = chiffre1h
                                    calculseul.chiffre2.Text = chiffre2b
                                End If
                                calculseul.signe1.Text = ":"
                            End If

                        End If
                    End If
                End If

                ' Row 2 is filled only if the left side matched at the exact spot.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre3.Text = chiffre3d
                        calculseul.chiffre4.Text = chiffre1g
                        calculseul.signe2.Text = "+"
                    Else
                        If operation = 2 Then
                            If chiffre3d > chiffre1g Then
                                calculseul.chiffre3.Text = chiffre3d
                                calculseul.chiffre4.Text = chiffre1g
                            Else
                                calculseul.chiffre3.Text = chiffre1g
                                calculseul.chiffre4.Text = chiffre3d
                            End If
                            calculseul.signe2.Text = "-"
                        Else
                            If operation = 3 Then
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
                            Else
                                If operation = 4 Then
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
                        End If
                    End If

                End If
                ' Row 3 is filled only if the right side matched at the exact spot.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul.chiffre5.Text = chiffre4g
                        calculseul.chiffre6.Text = chiffre1d
                        calculseul.signe3.Text = "+"
                    Else
                        If operation = 2 Then
                            ' Greater-first ordering between the right neighbour's g value and
                            ' this tile's d value.
                            If chiffre4g > chiffre1d Then
                                calculseul.chiffre5.Text = chiffre4g
                                calculseul.chiffre6.Text = chiffre1d
                            Else

                                calculseul.chiffre5.Text = chiffre1d
                                calculseul.chiffre6.Text = chiffre4g
                            End If
                            calculseul.signe3.Text = "-"
                        Else
                            If operation = 3 Then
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
                            Else
                                If operation = 4 Then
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
                        End If
                    End If
                End If


                ' Rows without a matching side are shown as "/", with their result boxes disabled,
                ' as in the other two forms.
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

                ' Operand labels are set only for rows that were filled.
                If chiffremultiple = 1 Then
                    calculseul.m1.Text = nombrechiffre & " x"
                    calculseul.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul.m3.Text = nombrechiffre & " x"
                        calculseul.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul.m5.Text = nombrechiffre & " x"
                        calculseul.m6.Text = nombrechiffre & " x"
                    End If
                End If


            End If
        End If

        ' No snap in any attempt sends the tile home; this covers drops too low for the socle1
        ' limit and drops not within reach of any placed tile.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle18_2.Top = triangle18_1.Top
            triangle18_2.Left = triangle18_1.Left
        End If
        ' The counter is reached only when no rejection left the handler early and one attempt
        ' snapped, so each accepted release adds exactly 1 and shows the new total in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If

    End Sub
End Class
