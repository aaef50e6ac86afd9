' Handles the release of the draggable triangle tile triangle18_4 on Panel1. It tries three
' placements in turn: to the right of a placed tile, to its left, then below it. Each placement
' snaps the tile into position, checks the colour code of the touching side, and then checks any
' other placed tiles that border the new position. Any mismatch or overlap sends the tile back to
' triangle18_1's position. A successful drop opens a calculseul form with one to three arithmetic
' rows and increments the placement counter. The helpers couleur_triangle and chiffrage exchange
' data only through shared fields: couleur1 and chiffre are their inputs, and couleur, chiffred,
' chiffreg and chiffreb are their outputs.
Partial Public Class jeua3
    Inherits Form

    ''' <summary>
    ''' Snapping depends on fixed tile geometry: horizontal neighbours sit 30 pixels apart and
    ''' vertical neighbours 53 pixels apart. Every neighbour test made after a snap compares
    ''' coordinates for exact equality, so changing the snap arithmetic means changing those tests
    ''' as well.
    ''' </summary>
    Private Sub triangle18_4_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle18_4.MouseUpEvent
        ' A right release swaps this tile for triangle18_5 and brings that one to the front. The
        ' placement checks below do not run for triangle18_4.
        If e.button = 2 Then

                triangle18_4.Visible = False
                triangle18_5.Visible = True
                triangle18_5.BringToFront()
                Exit Sub
        End If
        ' Only a left release clears _mouseDown. A release with any button other than the right
        ' one, such as the middle button, still goes on to the placement checks without clearing
        ' it.
        If e.button = 1 Then
            _mouseDown = False
        End If
        ' These nine flags are shared fields, so they are cleared on every release. A 1 left over
        ' from an earlier drop would otherwise skip the later attempts, which require trg1 or trg2
        ' to be 0, or switch on rows in the new exercise form.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are the numbers for triangle18_4's own sides in the exercises. chiffre1g is paired
        ' with the value from a tile on its left, chiffre1d with a tile on its right, and
        ' chiffre1h with a tile above it.
        chiffre1g = 9
        chiffre1d = 3
        chiffre1h = 9
        ' First attempt: attach triangle18_4 to the right of a placed tile. Only names ending in
        ' _1, _3 or _5 are scanned, from triangle1_1 to triangle61_5, which makes 183 names. A
        ' tile counts as placed when it is disabled.
        For a = 1 To 61 Step 1

            For b = 1 To 5 Step 2

                ' Mid from position 9 drops the eight letters of "triangle", so "triangle7_3"
                ' yields "7_3" and couleur1 becomes "coul7_3d". A length of 12 reaches past the
                ' longest suffix, "61_5".
                triangle = "triangle" & a & "_" & b
                ' For each name the whole Panel1.Controls collection is walked; names with no
                ' matching control are simply passed over.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A drop only counts while triangle18_4 sits higher than socle1 by at
                        ' least one tile height (triangle1_1.Height). Drops lower than that skip
                        ' this attempt entirely.
                        If ctrl.Enabled = False And triangle18_4.Top < socle1.Top - triangle1_1.Height Then
                            ' couleur_triangle reads its input from couleur1, and the code then
                            ' tests couleur. The call must therefore leave in couleur the code for
                            ' the named side, here the "d" side of the candidate tile.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The tolerance is 10 pixels each way around the slot 30 pixels right
                            ' of the tile at the same Top. Example: a tile at Top 100, Left 200
                            ' and a release at Top 105, Left 236 give differences of 5 and 6, both
                            ' in range, so the tile snaps to Top 100, Left 230.
                            If triangle18_4.Top - ctrl.Top <= 10 And triangle18_4.Top - ctrl.Top >= -10 And ((triangle18_4.Left - (ctrl.Left + 30)) <= 10) And (triangle18_4.Left - (ctrl.Left + 30)) >= -10 Then

                                ' Codes 3 and 4 are accepted on this side. Any other code sends
                                ' triangle18_4 back to triangle18_1's position and ends the
                                ' handler with no exercise and no count.
                                If couleur = 3 Or couleur = 4 Then

                                    ' chiffrage takes the same side name through chiffre. Its
                                    ' result is read from chiffred and stored as chiffre2d for the
                                    ' first exercise row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    triangle18_4.Top = ctrl.Top
                                    triangle18_4.Left = ctrl.Left + 30
                                    ' Disabling marks triangle18_4 as placed, the same mark the
                                    ' scans use for every other tile. For this reason the later
                                    ' rejection paths set Enabled back to True.
                                    triangle18_4.Enabled = False
                                    trg1 = 1
                                Else
                                    ' triangle18_1's Top and Left serve as the return point for
                                    ' every rejected drop in this handler.
                                    triangle18_4.Top = triangle18_1.Top
                                    triangle18_4.Left = triangle18_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If

                Next
            Next
        Next

        ' Second check: look for a placed tile directly to the right of the snapped tile. Its "g"
        ' side must carry code 2 or 4.
        If trg1 = 1 Then
            For c = 1 To 61 Step 1

                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                ' The test uses exact equality, so it only works because the snap
                                ' above set Top and Left exactly.
                                If triangle18_4.Left + 30 = ctrl2.Left And triangle18_4.Top = ctrl2.Top Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre3g supplies the second exercise row, and trd1
                                        ' switches that row on.
                                        chiffre3g = chiffreg
                                        trd1 = 1

                                    Else
                                        ' A mismatch on this extra side undoes the whole drop. The
                                        ' tile returns to the start and is enabled again, no form
                                        ' opens, and the counter is not incremented.
                                        triangle18_4.Top = triangle18_1.Top
                                        triangle18_4.Left = triangle18_1.Left
                                        triangle18_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If

        ' Third check: look for a placed tile directly above, whose "b" side must carry code 1 or
        ' 4. Its value goes to chiffre4b for the third row.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' The tile above must sit exactly 53 pixels higher at the same
                                ' Left. Example: triangle18_4 snapped at Top 153, Left 230 matches
                                ' a tile at Top 100, Left 230.
                                If triangle18_4.Top - 53 = ctrl3.Top And triangle18_4.Left = ctrl3.Left Then
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1

                                    Else
                                        triangle18_4.Top = triangle18_1.Top
                                        triangle18_4.Left = triangle18_1.Left
                                        triangle18_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

        End If
        '-------------------------------------------------------------

        For h = 1 To 61 Step 1
            ' Overlap check: scan names ending in _2, _4 or _6 and reject the drop if a disabled
            ' one occupies exactly the same Top and Left. This block runs even when trg1 is 0.
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' triangle18_4 belongs to this even-suffixed set and is disabled once
                            ' snapped, so it would match itself without the name test.
                            If triangle18_4.Top = ctrl4.Top And triangle18_4.Left = ctrl4.Left And ctrl4.Name <> "triangle18_4" Then
                                triangle18_4.Enabled = True
                                triangle18_4.Top = triangle18_1.Top
                                triangle18_4.Left = triangle18_1.Left
                                triangle18_4.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next
            Next

        Next

        ' A successful first attempt opens a new calculseul form. Each accepted drop creates its
        ' own instance, held only in this local variable.
        If trg1 = 1 Then

            Dim calculseul1 As New calculseul
            calculseul1.Show()
            ' operation selects the arithmetic: 1 is addition, 2 subtraction, 3 multiplication and
            ' 4 division, shown as ":". Any other value leaves signe1 and the first-row numbers
            ' untouched.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction and division the larger number goes first, so chiffre2d 4 and
                ' chiffre1g 9 give 9 - 4. On a tie, the else branch puts chiffre1g first.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd returns a value in [0, 1), so Int(2
                ' * Rnd() + 1) is 1 or 2 with even odds, which picks the order of the two factors.
                Randomize()
                mul = Int(2 * Rnd() + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If

            ' The second row pairs the right neighbour's value, chiffre3g, with chiffre1d. It uses
            ' the same ordering rules for each operation.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' On a tie the else branch puts chiffre1d first.
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' Each row draws its own random order, so the rows of one form can differ.
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the upper neighbour's value, chiffre4b, with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger value again goes first; on a tie chiffre1h leads.
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = ":"
                End If
            End If
            ' A row with no matching neighbour is filled with "/" and its answer box is disabled,
            ' so the user cannot type into it.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            ' The third row follows the same rule as the second, based on trh1.
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False

            End If
            ' The total box is kept only when at least one extra row is active, that is, when two
            ' or more sides matched.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each active row gets labels of nombrechiffre followed by
            ' " x"; with nombrechiffre 5 they read "5 x". Rows shown as "/" get no such labels.
            If chiffremultiple = 1 Then
                calculseul1.m1.Text = nombrechiffre & " x"
                calculseul1.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul1.m3.Text = nombrechiffre & " x"
                    calculseul1.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul1.m5.Text = nombrechiffre & " x"
                    calculseul1.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If

        ' Second attempt, tried only when the first did not snap: attach triangle18_4 to the left
        ' of a placed tile. That tile's "g" side must carry code 2 or 4.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle18_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' The target slot is 30 pixels left of the tile. Example: a tile
                                ' at Left 200 and a release at Left 165 give 165 - 170 = -5,
                                ' inside the ±10 range, so Left becomes 170.
                                If triangle18_4.Top - ctrl.Top <= 10 And triangle18_4.Top - ctrl.Top >= -10 And (triangle18_4.Left - (ctrl.Left - 30) <= 10) And triangle18_4.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' The right-hand tile's "g" value becomes the first row's
                                        ' number, paired with chiffre1d.
                                        chiffre2g = chiffreg
                                        triangle18_4.Top = ctrl.Top
                                        triangle18_4.Left = ctrl.Left - 30
                                        triangle18_4.Enabled = False
                                        trg2 = 1
                                        gauche = 1
                                    Else
                                        ' As in the first attempt, a wrong code at the snap slot
                                        ' returns the tile and stops the handler.
                                        triangle18_4.Top = triangle18_1.Top
                                        triangle18_4.Left = triangle18_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Next, look for a placed tile exactly 30 pixels to the left, whose "d" side must be 3
            ' or 4. Its value goes to chiffre3d and is paired with chiffre1g in the second row.
            If trg2 = 1 Then

                For c = 1 To 61 Step 1

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle18_4.Left - 30 = ctrl2.Left And triangle18_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle18_4.Top = triangle18_1.Top
                                            triangle18_4.Left = triangle18_1.Left
                                            triangle18_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Next, the tile 53 pixels above, tested as in the first attempt. This writes the same
            ' chiffre4b field.
            If trg2 = 1 Then

                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle18_4.Top - 53 = ctrl3.Top And triangle18_4.Left = ctrl3.Left Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle18_4.Top = triangle18_1.Top
                                            triangle18_4.Left = triangle18_1.Left
                                            triangle18_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap rejection as after the first attempt, run against the position set
            ' by this attempt.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle18_4.Top = ctrl4.Top And triangle18_4.Left = ctrl4.Left And ctrl4.Name <> "triangle18_4" Then
                                    triangle18_4.Enabled = True
                                    triangle18_4.Top = triangle18_1.Top
                                    triangle18_4.Left = triangle18_1.Left
                                    triangle18_4.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' The form is filled as in the first attempt, with rows built from chiffre2g and
            ' chiffre1d, chiffre3d and chiffre1g, and chiffre4b and chiffre1h.
            If trg2 = 1 Then

                Dim calculseul2 As New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' On a tie chiffre1d comes first.
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = ":"
                End If

                ' The second row exists only when a left neighbour matched.
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = ":"
                    End If
                End If

                ' The third row exists only when the tile above matched.
                If trh2 = 1 Then

                    If operation = 1 Then
                        calculseul2.chiffre5.Text = chiffre4b
                        calculseul2.chiffre6.Text = chiffre1h
                        calculseul2.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()

                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculseul2.chiffre5.Text = chiffre4b
                            calculseul2.chiffre6.Text = chiffre1h
                        Else
                            calculseul2.chiffre5.Text = chiffre1h
                            calculseul2.chiffre6.Text = chiffre4b
                        End If
                        calculseul2.signe3.Text = ":"
                    End If
                End If

                ' Unused rows are blanked and locked exactly as in the first form.
                If trd2 = 0 Then
                    calculseul2.chiffre3.Text = "/"
                    calculseul2.chiffre4.Text = "/"
                    calculseul2.resultat2.Text = "/"
                    calculseul2.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculseul2.chiffre5.Text = "/"
                    calculseul2.chiffre6.Text = "/"
                    calculseul2.resultat3.Text = "/"
                    calculseul2.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False
                End If
                ' The nombrechiffre labels follow the same rule as in the first form.
                If chiffremultiple = 1 Then
                    calculseul2.m1.Text = nombrechiffre & " x"
                    calculseul2.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul2.m3.Text = nombrechiffre & " x"
                        calculseul2.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul2.m5.Text = nombrechiffre & " x"
                        calculseul2.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' Third attempt, only if neither side attachment snapped: hang triangle18_4 below a placed
        ' tile at the same Left. That tile's "b" side must carry code 1 or 4.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61 Step 1

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle18_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The slot is 53 pixels below the tile. Example: a tile at Top
                                ' 100, Left 200 and a release at Top 150, Left 204 give 150 - 100
                                ' - 53 = -3 and 4, so the tile snaps to Top 153, Left 200.
                                If triangle18_4.Top - ctrl.Top - 53 <= 10 And triangle18_4.Top - ctrl.Top - 53 >= -10 And ((triangle18_4.Left - ctrl.Left) <= 10) And (triangle18_4.Left - ctrl.Left) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' The upper tile's "b" value becomes the first row's
                                        ' number, paired with chiffre1h.
                                        chiffre2b = chiffreb
                                        ' The snapped Top is exactly 53 below the tile, matching
                                        ' the offset used by the other vertical tests.
                                        triangle18_4.Top = ctrl.Top + 53
                                        triangle18_4.Left = ctrl.Left
                                        triangle18_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle18_4.Top = triangle18_1.Top
                                        triangle18_4.Left = triangle18_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next

            ' Next, look for a placed tile 30 pixels to the left, whose "d" side must be 3 or 4.
            ' It supplies chiffre3d for the second row.
            If trg3 = 1 Then
                For c = 1 To 61 Step 1

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle18_4.Left - 30 = ctrl2.Left And triangle18_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1
                                        Else
                                            triangle18_4.Top = triangle18_1.Top
                                            triangle18_4.Left = triangle18_1.Left
                                            triangle18_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' Next, look for one 30 pixels to the right, whose "g" side must be 2 or 4. Its value
            ' goes to chiffre4g rather than chiffre4b and pairs with chiffre1d in the third row.
            ' No tile above is tested here, because the tile above is the one just attached to.
            If trg3 = 1 Then
                For f = 1 To 61 Step 1
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle18_4.Left + 30 = ctrl3.Left And triangle18_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle18_4.Top = triangle18_1.Top
                                            triangle18_4.Left = triangle18_1.Left
                                            triangle18_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If

            ' The same overlap rejection, for the position below the tile.
            For h = 1 To 61 Step 1
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle18_4.Top = ctrl4.Top And triangle18_4.Left = ctrl4.Left And ctrl4.Name <> "triangle18_4" Then
                                    triangle18_4.Enabled = True
                                    triangle18_4.Top = triangle18_1.Top
                                    triangle18_4.Left = triangle18_1.Left
                                    triangle18_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next

            Next

            ' The third-attempt form uses rows built from chiffre2b and chiffre1h, chiffre3d and
            ' chiffre1g, and chiffre4g and chiffre1d.
            If trg3 = 1 Then

                Dim calculseul3 As New calculseul
                calculseul3.Show()

                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' On a tie chiffre1h comes first.
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = ":"
                End If

                ' The second row comes from the left neighbour, as in the second attempt.
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul3.chiffre3.Text = chiffre3d
                            calculseul3.chiffre4.Text = chiffre1g
                        Else
                            calculseul3.chiffre3.Text = chiffre1g
                            calculseul3.chiffre4.Text = chiffre3d
                        End If
                        calculseul3.signe2.Text = ":"
                    End If
                End If

                ' The third row comes from the right neighbour, using chiffre4g.
                If trh3 = 1 Then

                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        ' On a tie chiffre1d comes first.
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()

                        mul = Int(2 * Rnd() + 1)

                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If

                ' Missing rows are blanked and locked as before.
                If trd3 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If
                ' The nombrechiffre labels are applied only to the rows that are in use.
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If

        ' No attempt snapped, so the tile returns to triangle18_1's position. It was never
        ' disabled on this path, so Enabled is left alone.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle18_4.Top = triangle18_1.Top
            triangle18_4.Left = triangle18_1.Left

        End If
        ' compteurtriangle counts accepted placements and compteur displays the count. Every
        ' rejection leaves through Exit Sub before reaching this point, so only drops that pass
        ' all checks are counted.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
