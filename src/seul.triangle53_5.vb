' Snaps the tile triangle53_5 against tiles already placed on Panel1 when a mouse button is
' released, then opens a calculseul window showing the sums, differences, products or quotients
' formed where its edges meet its neighbours. Neighbours are found by building control names and
' scanning Panel1.Controls for each one. Every edge is checked through couleur_triangle, which is
' given couleur1 and read back through couleur, and valued through chiffrage, which is given
' chiffre and read back through chiffred, chiffreg or chiffreh. Each attempt runs in a fixed
' order: snap, look for further neighbours, reject overlaps, fill the window, and finally raise
' compteurtriangle.
Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Mouse-up handler for tile triangle53_5. A right click swaps in triangle53_6. Any other
    ''' release then tries to snap the tile against placed tiles in three exclusive attempts: left
    ''' neighbour (trg1), right neighbour (trg2), tile below (trg3). An accepted drop opens a
    ''' calculseul window and raises the placed-tile counter. A colour mismatch or an overlap sends
    ''' the tile back to triangle53_2's position with nothing counted.
    ''' </summary>
    Private Sub triangle53_5_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle53_5.MouseUpEvent

        ' The early exit skips every snap test, so a right click never counts a tile or opens a
        ' calculseul window; triangle53_6 keeps whatever position it already had, since only
        ' visibility and z-order change here.
        If e.button = 2 Then
            triangle53_5.Visible = False
            triangle53_6.Visible = True
            triangle53_6.BringToFront()
            Exit Sub
        End If

        ' Only a left release clears _mouseDown; a button value other than 1 or 2 still goes on to
        ' the snap tests below.
        If e.button = 1 Then
            _mouseDown = False  ' sert à afficher le numéro du triangle si le bouton gauche est enfoncé
        End If

        ' These flags are not declared in this method, so they keep their values between releases;
        ' clearing all nine here stops a previous drop from making this one look snapped. Digits
        ' 1, 2 and 3 name the attempt (left, right, below), g marks the anchoring tile, d the
        ' extra side neighbour and h the tile underneath.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' Fixed numbers on this tile's own edges: chiffre1g is paired with a neighbour's d value,
        ' chiffre1d with a neighbour's g value, and chiffre1b with an h value.
        chiffre1g = 1
        chiffre1d = 4
        chiffre1b = 1

        ' Attempt 1 looks for a placed tile whose right side this tile can sit against. Only names
        ' ending in _2, _4 or _6 are tried for numbers 1 to 61, which gives 183 names, and
        ' Panel1.Controls is walked in full for each one.
        For a = 1 To 61 Step 1

            For b = 2 To 6 Step 2
                triangle = "triangle" & a & "_" & b

                ' Controls are matched by Name because the wanted name is built at run time from
                ' the loop counters.
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' Enabled = False marks a tile as already placed. The Top test keeps only
                        ' tiles whose top lies more than one triangle1_1 height above socle1, so
                        ' tiles lying near socle1 are never used as anchors.
                        If ctrl.Enabled = False And ctrl.Top < (socle1.Top) - triangle1_1.Height Then
                            ' Mid from position 9 skips the eight letters of "triangle", so
                            ' "triangle12_4" gives couleur1 = "coul12_4d"; the trailing d selects
                            ' that tile's d side. The test below reads couleur right after the
                            ' call, so it relies on couleur_triangle having set couleur for this
                            ' name.
                            couleur1 = "coul" & (Mid(triangle, 9, 12)) & "d"
                            Call couleur_triangle()

                            ' This is a tolerance window of ±10 pixels around the spot 30 pixels
                            ' right of the anchor and level with it. For example, an anchor at
                            ' Left 100, Top 200 and a release at Left 135, Top 205 give
                            ' differences of 5 and 5, so the tile snaps; at Left 145 the
                            ' difference is 15 and this anchor is ignored.
                            If (triangle53_5.Top - ctrl.Top <= 10 And triangle53_5.Top - ctrl.Top >= -10 And triangle53_5.Left - (ctrl.Left + 30) <= 10 And triangle53_5.Left - (ctrl.Left + 30) >= -10) Then

                                ' Only colours 3 and 4 are accepted on the anchor's d side.
                                ' chiffrage is then given the same coul name through chiffre, and
                                ' its chiffred result becomes the first-row number.
                                If couleur = 3 Or couleur = 4 Then
                                    chiffre = ("coul" & (Mid(triangle, 9, 12)) & "d")
                                    chiffrage()
                                    chiffre2d = chiffred

                                    ' The tile is moved to the exact spot rather than left at the
                                    ' drop point, because the neighbour and overlap tests below
                                    ' compare coordinates for strict equality. Disabling it gives
                                    ' it the same placed state that the scans look for in other
                                    ' tiles.
                                    triangle53_5.Top = ctrl.Top
                                    triangle53_5.Left = ctrl.Left + 30
                                    triangle53_5.Enabled = False
                                    trg1 = 1
                                Else
                                    ' A colour mismatch returns the tile to triangle53_2's
                                    ' position and exits at once, so no flag is set, nothing is
                                    ' counted and no window appears. Enabled is not touched on
                                    ' this path.
                                    triangle53_5.Top = triangle53_2.Top
                                    triangle53_5.Left = triangle53_2.Left
                                    Exit Sub
                                End If
                            End If
                        End If

                    End If

                Next
            Next
        Next

        ' Second step of attempt 1, run only after a snap: it looks for a placed tile exactly 30
        ' pixels to the right at the same Top. Unlike the anchor search, no socle1 limit is
        ' applied here.
        If trg1 = 1 Then

            For c = 1 To 61 Step 1

                For d = 2 To 6 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                ' The g side of the right-hand tile is the one that touches this
                                ' tile, so its colour must be 1 or 4.
                                couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "g"
                                Call couleur_triangle()

                                ' Exact equality works because the snap above set Left and Top
                                ' from the anchor; a placed tile that is off by a single pixel is
                                ' not treated as a neighbour.
                                If triangle53_5.Left + 30 = ctrl2.Left And triangle53_5.Top = ctrl2.Top Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = ("coul" & (Mid(triangle2, 9, 12)) & "g")
                                        chiffrage()
                                        ' chiffreg from chiffrage is stored as chiffre3g and later
                                        ' paired with chiffre1d in the second row.
                                        chiffre3g = chiffreg

                                        trd1 = 1

                                    Else
                                        ' By this point the tile has already been snapped and
                                        ' disabled, so besides being moved back it is re-enabled,
                                        ' which stops later scans from treating it as placed.
                                        triangle53_5.Top = triangle53_2.Top
                                        triangle53_5.Left = triangle53_2.Left
                                        triangle53_5.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If

                        End If

                    Next
                Next
            Next
        End If

        ' Third step of attempt 1: a placed tile exactly 53 pixels lower at the same Left counts
        ' as the one underneath.
        If trg1 = 1 Then
            For f = 1 To 61 Step 1

                For g = 2 To 6 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                Call couleur_triangle()

                                If triangle53_5.Top + 53 = ctrl3.Top And triangle53_5.Left = ctrl3.Left Then

                                    ' Any colour from 1 to 4 is accepted on the h side of the tile
                                    ' below; any other value rejects the whole drop.
                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = ("coul" & (Mid(triangle3, 9, 12)) & "h")
                                        chiffrage()
                                        ' chiffre4h is written by the below-checks of attempts 1
                                        ' and 2 and read by the third row of every window.
                                        chiffre4h = chiffreh

                                        trh1 = 1

                                    Else
                                        triangle53_5.Top = triangle53_2.Top
                                        triangle53_5.Left = triangle53_2.Left
                                        triangle53_5.Enabled = True
                                        Exit Sub

                                    End If
                                End If
                            End If

                        End If

                    Next
                Next
            Next
        End If

        ' Cette section de code tend à faire disparaitre le premier 5 lorsque qu'il est recouvert par le deuxième.

        For h = 1 To 61 Step 1

            ' Overlap check: odd suffixes 1, 3 and 5 are scanned. It runs whether or not the tile
            ' snapped, so an unsnapped tile is also sent back when it lies exactly on a placed odd
            ' tile. triangle53_5 is itself in this range and is disabled after a snap, which is
            ' why its own name is excluded.
            For i = 1 To 5 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            If triangle53_5.Top = ctrl4.Top And triangle53_5.Left = ctrl4.Left And ctrl4.Name <> "triangle53_5" Then
                                ' Exiting here skips the window and the counter, and restoring
                                ' Enabled means the tile no longer counts as placed.
                                triangle53_5.Enabled = True
                                triangle53_5.Top = triangle53_2.Top
                                triangle53_5.Left = triangle53_2.Left

                                triangle53_5.Enabled = True

                                Exit Sub
                            End If
                        End If
                    End If

                Next

            Next
        Next

        ' Apparition du calcul dans la fenêtre calculseul
        If trg1 = 1 Then
            ' A new calculseul window is created for every accepted drop and is held only in this
            ' local variable, so nothing in this handler refers to it after it has been filled.
            Dim afficher As New calculseul
            afficher.Show()
            Timer2.Enabled = True
            valide.Text = "1"

            ' Affichage des quatre chiffres en première ligne avec le réfse minimum
            If operation = 1 Then
                ' operation selects the sign: 1 gives '+', 2 gives '-', 3 gives 'x' and 4 gives
                ' ':'. For addition the neighbour's number is shown first. Any other value of
                ' operation leaves the first row's numbers and sign unset.
                afficher.chiffre1.Text = chiffre2d
                afficher.chiffre2.Text = chiffre1g
                afficher.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the value that compares greater goes first. With chiffre2d = 3
                ' and chiffre1g = 1 the row reads 3 - 1. Equal values fall to the else branch,
                ' which puts the tile's own value first.
                If chiffre2d > chiffre1g Then
                    afficher.chiffre1.Text = chiffre2d
                    afficher.chiffre2.Text = chiffre1g
                Else
                    afficher.chiffre1.Text = chiffre1g
                    afficher.chiffre2.Text = chiffre2d

                End If
                afficher.signe1.Text = "-"
            ElseIf operation = 3 Then

                ' Randomize reseeds the generator, and Int(2 * Rnd() + 1) is always 1 or 2 because
                ' Rnd returns a value from 0 up to but not including 1. The coin flip only decides
                ' which factor is shown first.
                Randomize()
                mul = Int(2 * Rnd() + 1)

                If mul = 1 Then
                    afficher.chiffre1.Text = chiffre2d
                    afficher.chiffre2.Text = chiffre1g
                Else
                    afficher.chiffre1.Text = chiffre1g
                    afficher.chiffre2.Text = chiffre2d

                End If
                afficher.signe1.Text = "x"

            ElseIf operation = 4 Then

                ' Division orders the pair the same way as subtraction, so the value that compares
                ' greater is shown as the dividend.
                If chiffre2d > chiffre1g Then
                    afficher.chiffre1.Text = chiffre2d
                    afficher.chiffre2.Text = chiffre1g
                Else
                    afficher.chiffre1.Text = chiffre1g
                    afficher.chiffre2.Text = chiffre2d

                End If
                afficher.signe1.Text = ":"

            End If

            ' Affichage des quatre chiffres en deuxième ligne avec le réfse minimum
            If trd1 = 1 Then
                ' The second row uses the right-hand neighbour: its g value chiffre3g meets this
                ' tile's chiffre1d, with the same ordering rules for each operation.
                If operation = 1 Then
                    afficher.chiffre3.Text = chiffre3g
                    afficher.chiffre4.Text = chiffre1d
                    afficher.signe2.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre3g = 2 and chiffre1d = 4 the test fails, so the row shows 4 - 2.
                    If chiffre3g > chiffre1d Then
                        afficher.chiffre3.Text = chiffre3g
                        afficher.chiffre4.Text = chiffre1d

                    Else
                        afficher.chiffre3.Text = chiffre1d
                        afficher.chiffre4.Text = chiffre3g

                    End If
                    afficher.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    ' A separate draw is made for each row, so the factor order can differ between
                    ' rows of the same window.
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        afficher.chiffre3.Text = chiffre3g
                        afficher.chiffre4.Text = chiffre1d
                    Else
                        afficher.chiffre3.Text = chiffre1d
                        afficher.chiffre4.Text = chiffre3g

                    End If
                    afficher.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        afficher.chiffre3.Text = chiffre3g
                        afficher.chiffre4.Text = chiffre1d
                    Else
                        afficher.chiffre3.Text = chiffre1d
                        afficher.chiffre4.Text = chiffre3g

                    End If
                    afficher.signe2.Text = ":"
                End If
            End If
            'Affichage des chiffres en troisème ligne avec le réfse minimum
            If trh1 = 1 Then

                ' The third row pairs the h value of the tile underneath with chiffre1b.
                If operation = 1 Then
                    afficher.chiffre5.Text = chiffre4h
                    afficher.chiffre6.Text = chiffre1b
                    afficher.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4h > chiffre1b Then
                        afficher.chiffre5.Text = chiffre4h
                        afficher.chiffre6.Text = chiffre1b
                    Else
                        afficher.chiffre5.Text = chiffre1b
                        afficher.chiffre6.Text = chiffre4h

                    End If
                    afficher.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)

                    If mul = 1 Then
                        afficher.chiffre5.Text = chiffre4h
                        afficher.chiffre6.Text = chiffre1b
                    Else
                        afficher.chiffre5.Text = chiffre1b
                        afficher.chiffre6.Text = chiffre4h

                    End If
                    afficher.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4h > chiffre1b Then
                        afficher.chiffre5.Text = chiffre4h
                        afficher.chiffre6.Text = chiffre1b
                    Else
                        afficher.chiffre5.Text = chiffre1b
                        afficher.chiffre6.Text = chiffre4h

                    End If
                    afficher.signe3.Text = ":"
                End If

            End If
            ' affichage du tableau avec 
            If trd1 = 0 Then

                ' A row with no neighbour shows "/" in place of its numbers, and its result box is
                ' disabled, so input is only possible for rows that have a real pair.
                afficher.chiffre3.Text = "/"
                afficher.chiffre4.Text = "/"

                afficher.resultat2.Text = "/"
                afficher.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                afficher.chiffre5.Text = "/"
                afficher.chiffre6.Text = "/"

                afficher.resultat3.Text = "/"
                afficher.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                ' The total box is disabled only when neither extra row exists, which leaves a
                ' single calculation.
                afficher.total.Text = "/"
                afficher.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each shown number is prefixed with nombrechiffre followed
            ' by " x". The first row always receives the prefix; the other rows receive it only
            ' when they have numbers.
            If chiffremultiple = 1 Then

                afficher.m1.Text = nombrechiffre & " x"
                afficher.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    afficher.m3.Text = nombrechiffre & " x"
                    afficher.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    afficher.m5.Text = nombrechiffre & " x"
                    afficher.m6.Text = nombrechiffre & " x"
                End If

            End If
        End If

        ' Attempt 2 runs only if attempt 1 found no anchor. It mirrors attempt 1 with this tile
        ' sitting 30 pixels left of a placed tile, so the sides swap: the anchor's g side meets
        ' this tile's chiffre1d in the first row.
        If trg1 = 0 Then

            For a = 1 To 61 Step 1

                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top) - triangle1_1.Height Then
                                ' The g suffix reads the colour of the anchor side that faces this
                                ' tile.
                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "g"
                                Call couleur_triangle()

                                ' The target spot is the anchor's Left minus 30 at the same Top,
                                ' again within ±10. For example, an anchor at Left 100, Top 200
                                ' and a release at Left 72, Top 195 give differences of 2 and -5,
                                ' so the tile snaps to Left 70, Top 200.
                                If (triangle53_5.Top - ctrl.Top <= 10 And triangle53_5.Top - ctrl.Top >= -10 And triangle53_5.Left - (ctrl.Left - 30) <= 10 And triangle53_5.Left - (ctrl.Left - 30) >= -10) Then

                                    ' On this side only colours 1 and 4 are accepted, the same set
                                    ' the right-neighbour check of attempt 1 uses for g sides.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = ("coul" & (Mid(triangle, 9, 12)) & "g")
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle53_5.Top = ctrl.Top
                                        triangle53_5.Left = ctrl.Left - 30
                                        triangle53_5.Enabled = False
                                        trg2 = 1

                                        ' gauche is set to 1 on this path and is neither read nor
                                        ' reset within this handler.
                                        gauche = 1
                                    Else
                                        triangle53_5.Top = triangle53_2.Top
                                        triangle53_5.Left = triangle53_2.Left
                                        Exit Sub

                                    End If
                                End If

                            End If

                        End If

                    Next
                Next
            Next
            ' The side check for attempt 2 looks left for a placed tile exactly 30 pixels away.
            ' Its d side must be colour 3 or 4, and its value becomes chiffre3d, which is paired
            ' with chiffre1g in the second row.
            If trg2 = 1 Then

                For c = 1 To 61 Step 1

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    Call couleur_triangle()

                                    If triangle53_5.Left - 30 = ctrl2.Left And triangle53_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = ("coul" & (Mid(triangle2, 9, 12)) & "d")
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else
                                            triangle53_5.Top = triangle53_2.Top
                                            triangle53_5.Left = triangle53_2.Left
                                            triangle53_5.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If

                            End If

                        Next
                    Next
                Next
            End If

            ' The tile underneath is found as in attempt 1, 53 pixels lower at the same Left, and
            ' it writes the same chiffre4h field.
            If trg2 = 1 Then
                For f = 1 To 61 Step 1

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "h"
                                    Call couleur_triangle()

                                    If triangle53_5.Top + 53 = ctrl3.Top And triangle53_5.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                            chiffre = ("coul" & (Mid(triangle3, 9, 12)) & "h")
                                            chiffrage()
                                            chiffre4h = chiffreh

                                            trh2 = 1

                                        Else
                                            triangle53_5.Top = triangle53_2.Top
                                            triangle53_5.Left = triangle53_2.Left
                                            triangle53_5.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If

                            End If

                        Next
                    Next
                Next
            End If

            ' Cette section de code tend à faire disparaitre le premier 5 lorsque qu'il est recouvert par le deuxième.

            For h = 1 To 61 Step 1

                ' This is the same overlap rejection as in attempt 1, applied after the attempt-2
                ' snap and neighbour checks and before the window is opened.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle53_5.Top = ctrl4.Top And triangle53_5.Left = ctrl4.Left And ctrl4.Name <> "triangle53_5" Then
                                    triangle53_5.Enabled = True
                                    triangle53_5.Top = triangle53_2.Top
                                    triangle53_5.Left = triangle53_2.Left

                                    triangle53_5.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If

                    Next

                Next
            Next

            ' Apparition du calcul dans la fenêtre calculseul
            If trg2 = 1 Then
                ' The attempt-2 window is filled like attempt 1's, with g and d values swapped in
                ' the first two rows.
                Dim afficher As New calculseul
                afficher.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                ' Affichage des quatre chiffres en première ligne avec le réfse minimum
                If operation = 1 Then
                    afficher.chiffre1.Text = chiffre2g
                    afficher.chiffre2.Text = chiffre1d
                    afficher.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' With chiffre2g = 2 and chiffre1d = 4 the test fails, so the row shows 4 - 2
                    ' with the tile's own value first.
                    If chiffre2g > chiffre1d Then
                        afficher.chiffre1.Text = chiffre2g
                        afficher.chiffre2.Text = chiffre1d

                    Else
                        afficher.chiffre1.Text = chiffre1d
                        afficher.chiffre2.Text = chiffre2g

                    End If
                    afficher.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        afficher.chiffre1.Text = chiffre2g
                        afficher.chiffre2.Text = chiffre1d
                    Else
                        afficher.chiffre1.Text = chiffre1d
                        afficher.chiffre2.Text = chiffre2g

                    End If
                    afficher.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        afficher.chiffre1.Text = chiffre2g
                        afficher.chiffre2.Text = chiffre1d

                    Else
                        afficher.chiffre1.Text = chiffre1d
                        afficher.chiffre2.Text = chiffre2g

                    End If
                    afficher.signe1.Text = ":"
                End If

                ' Affichage des quatre chiffres en deuxième ligne avec le réfse minimum
                If trd2 = 1 Then
                    If operation = 1 Then
                        afficher.chiffre3.Text = chiffre3d
                        afficher.chiffre4.Text = chiffre1g
                        afficher.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' The second row of attempt 2 compares the left neighbour's chiffre3d with
                        ' this tile's chiffre1g.
                        If chiffre3d > chiffre1g Then
                            afficher.chiffre3.Text = chiffre3d
                            afficher.chiffre4.Text = chiffre1g

                        Else
                            afficher.chiffre3.Text = chiffre1g
                            afficher.chiffre4.Text = chiffre3d

                        End If
                        afficher.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            afficher.chiffre3.Text = chiffre3d
                            afficher.chiffre4.Text = chiffre1g

                        Else
                            afficher.chiffre3.Text = chiffre1g
                            afficher.chiffre4.Text = chiffre3d
                        End If
                        afficher.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            afficher.chiffre3.Text = chiffre3d
                            afficher.chiffre4.Text = chiffre1g
                        Else
                            afficher.chiffre3.Text = chiffre1g
                            afficher.chiffre4.Text = chiffre3d
                        End If
                        afficher.signe2.Text = ":"
                    End If
                End If
                'Affichage des chiffres en troisème ligne avec le réfse minimum
                If trh2 = 1 Then

                    ' The third row is built from chiffre4h and chiffre1b exactly as in attempt 1.
                    If operation = 1 Then
                        afficher.chiffre5.Text = chiffre4h
                        afficher.chiffre6.Text = chiffre1b
                        afficher.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            afficher.chiffre5.Text = chiffre4h
                            afficher.chiffre6.Text = chiffre1b
                        Else
                            afficher.chiffre5.Text = chiffre1b
                            afficher.chiffre6.Text = chiffre4h

                        End If
                        afficher.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            afficher.chiffre5.Text = chiffre4h
                            afficher.chiffre6.Text = chiffre1b
                        Else
                            afficher.chiffre5.Text = chiffre1b
                            afficher.chiffre6.Text = chiffre4h

                        End If
                        afficher.signe3.Text = "x"

                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            afficher.chiffre5.Text = chiffre4h
                            afficher.chiffre6.Text = chiffre1b
                        Else
                            afficher.chiffre5.Text = chiffre1b
                            afficher.chiffre6.Text = chiffre4h

                        End If
                        afficher.signe3.Text = ":"
                    End If
                End If
                ' affichage du tableau avec 
                If trd2 = 0 Then

                    ' Missing rows are blanked with "/" and disabled just as in attempt 1, keyed
                    ' on trd2 and trh2.
                    afficher.chiffre3.Text = "/"
                    afficher.chiffre4.Text = "/"

                    afficher.resultat2.Text = "/"
                    afficher.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    afficher.chiffre5.Text = "/"
                    afficher.chiffre6.Text = "/"

                    afficher.resultat3.Text = "/"
                    afficher.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    afficher.total.Text = "/"
                    afficher.total.Enabled = False
                End If
                If chiffremultiple = 1 Then

                    afficher.m1.Text = nombrechiffre & " x"
                    afficher.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        afficher.m3.Text = nombrechiffre & " x"
                        afficher.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        afficher.m5.Text = nombrechiffre & " x"
                        afficher.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If

        ' Attempt 3 runs only when neither side attempt found an anchor. This tile is then placed
        ' 53 pixels above a placed tile at the same Left, and that tile's h side, any colour from
        ' 1 to 4, is paired with chiffre1b in the first row.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61 Step 1

                For b = 2 To 6 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And ctrl.Top < (socle1.Top) - triangle1_1.Height Then
                                couleur1 = "coul" & (Mid(triangle, 9, 12)) & "h"
                                Call couleur_triangle()

                                ' The +53 moves the target to 53 pixels above the anchor. For
                                ' example, an anchor at Top 300, Left 100 and a release at Top
                                ' 250, Left 104 give 250 - 300 + 53 = 3 and 104 - 100 = 4, both
                                ' within 10, so the tile moves to Top 247, Left 100.
                                If (triangle53_5.Top - ctrl.Top + 53 <= 10 And triangle53_5.Top - ctrl.Top + 53 >= -10 And triangle53_5.Left - ctrl.Left <= 10 And triangle53_5.Left - ctrl.Left >= -10) Then

                                    If couleur = 1 Or couleur = 2 Or couleur = 3 Or couleur = 4 Then
                                        chiffre = ("coul" & (Mid(triangle, 9, 12)) & "h")
                                        chiffrage()
                                        chiffre2h = chiffreh

                                        ' The snap sets exact coordinates so that the side checks
                                        ' below can use strict equality.
                                        triangle53_5.Top = ctrl.Top - 53
                                        triangle53_5.Left = ctrl.Left
                                        triangle53_5.Enabled = False
                                        trg3 = 1

                                    Else
                                        triangle53_5.Top = triangle53_2.Top
                                        triangle53_5.Left = triangle53_2.Left
                                        Exit Sub

                                    End If
                                End If

                            End If

                        End If

                    Next
                Next
            Next
            ' After snapping above, the left side is checked first: a placed tile exactly 30
            ' pixels to the left must show colour 3 or 4 on its d side, and it fills chiffre3d.
            If trg3 = 1 Then

                For c = 1 To 61 Step 1

                    For d = 2 To 6 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & (Mid(triangle2, 9, 12)) & "d"
                                    Call couleur_triangle()

                                    If triangle53_5.Left - 30 = ctrl2.Left And triangle53_5.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = ("coul" & (Mid(triangle2, 9, 12)) & "d")
                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd3 = 1

                                        Else
                                            triangle53_5.Top = triangle53_2.Top
                                            triangle53_5.Left = triangle53_2.Left
                                            triangle53_5.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If

                            End If

                        Next
                    Next
                Next
            End If

            ' The right-hand side check for attempt 3 needs colour 1 or 4 on the neighbour's g
            ' side, and it sets the same trd3 flag as the left check.
            If trg3 = 1 Then

                For f = 1 To 61 Step 1

                    For g = 2 To 6 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & (Mid(triangle3, 9, 12)) & "g"
                                    Call couleur_triangle()

                                    If triangle53_5.Left + 30 = ctrl3.Left And triangle53_5.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = ("coul" & (Mid(triangle2, 9, 12)) & "g")
                                            chiffrage()
                                            chiffre3g = chiffreg

                                            trd3 = 1

                                        Else
                                            triangle53_5.Top = triangle53_2.Top
                                            triangle53_5.Left = triangle53_2.Left
                                            triangle53_5.Enabled = True
                                            Exit Sub

                                        End If
                                    End If
                                End If

                            End If

                        Next
                    Next
                Next
            End If

            ' Cette section de code tend à faire disparaitre le premier 5 lorsque qu'il est recouvert par le deuxième.

            For h = 1 To 61 Step 1

                ' This overlap rejection is the same as in the other attempts and is applied
                ' before the attempt-3 window opens.
                For i = 1 To 5 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle53_5.Top = ctrl4.Top And triangle53_5.Left = ctrl4.Left And ctrl4.Name <> "triangle53_5" Then
                                    triangle53_5.Enabled = True
                                    triangle53_5.Top = triangle53_2.Top
                                    triangle53_5.Left = triangle53_2.Left

                                    triangle53_5.Enabled = True

                                    Exit Sub
                                End If
                            End If
                        End If

                    Next

                Next
            Next

            ' Apparition du calcul dans la fenêtre calculseul
            If trg3 = 1 Then
                ' In the attempt-3 window the first row pairs chiffre2h with chiffre1b, and the
                ' second row uses chiffre3d with chiffre1g when trd3 is set.
                Dim afficher As New calculseul
                afficher.Show()
                Timer2.Enabled = True
                valide.Text = "1"

                ' Affichage des quatre chiffres en première ligne avec le réfse minimum
                If operation = 1 Then
                    afficher.chiffre1.Text = chiffre2h
                    afficher.chiffre2.Text = chiffre1b
                    afficher.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' For subtraction and division chiffre2h and chiffre1b are ordered by
                    ' comparison, as in the other attempts.
                    If chiffre2h > chiffre1b Then
                        afficher.chiffre1.Text = chiffre2h
                        afficher.chiffre2.Text = chiffre1b
                    Else
                        afficher.chiffre1.Text = chiffre1b
                        afficher.chiffre2.Text = chiffre2h

                    End If
                    afficher.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int(2 * Rnd() + 1)
                    If mul = 1 Then
                        afficher.chiffre1.Text = chiffre2h
                        afficher.chiffre2.Text = chiffre1b
                    Else
                        afficher.chiffre1.Text = chiffre1b
                        afficher.chiffre2.Text = chiffre2h

                    End If
                    afficher.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2h > chiffre1b Then
                        afficher.chiffre1.Text = chiffre2h
                        afficher.chiffre2.Text = chiffre1b
                    Else
                        afficher.chiffre1.Text = chiffre1b
                        afficher.chiffre2.Text = chiffre2h

                    End If
                    afficher.signe1.Text = ":"
                End If

                ' Affichage des quatre chiffres en deuxième ligne avec le réfse minimum
                If trd3 = 1 Then
                    If operation = 1 Then
                        afficher.chiffre3.Text = chiffre3d
                        afficher.chiffre4.Text = chiffre1g
                        afficher.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            afficher.chiffre3.Text = chiffre3d
                            afficher.chiffre4.Text = chiffre1g

                        Else
                            afficher.chiffre3.Text = chiffre1g
                            afficher.chiffre4.Text = chiffre3d

                        End If
                        afficher.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            afficher.chiffre3.Text = chiffre3d
                            afficher.chiffre4.Text = chiffre1g
                        Else
                            afficher.chiffre3.Text = chiffre1g
                            afficher.chiffre4.Text = chiffre3d

                        End If
                        afficher.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            afficher.chiffre3.Text = chiffre3d
                            afficher.chiffre4.Text = chiffre1g
                        Else
                            afficher.chiffre3.Text = chiffre1g
                            afficher.chiffre4.Text = chiffre3d

                        End If
                        afficher.signe2.Text = ":"
                    End If
                End If
                'Affichage des chiffres en troisème ligne avec le réfse minimum
                If trh3 = 1 Then

                    If operation = 1 Then
                        afficher.chiffre5.Text = chiffre4h
                        afficher.chiffre6.Text = chiffre1b
                        afficher.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4h > chiffre1b Then
                            afficher.chiffre5.Text = chiffre4h
                            afficher.chiffre6.Text = chiffre1b
                        Else
                            afficher.chiffre5.Text = chiffre1b
                            afficher.chiffre6.Text = chiffre4h

                        End If
                        afficher.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int(2 * Rnd() + 1)
                        If mul = 1 Then
                            afficher.chiffre5.Text = chiffre4h
                            afficher.chiffre6.Text = chiffre1b
                        Else
                            afficher.chiffre5.Text = chiffre1b
                            afficher.chiffre6.Text = chiffre4h

                        End If
                        afficher.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4h > chiffre1b Then
                            afficher.chiffre5.Text = chiffre4h
                            afficher.chiffre6.Text = chiffre1b
                        Else
                            afficher.chiffre5.Text = chiffre1b
                            afficher.chiffre6.Text = chiffre4h

                        End If
                        afficher.signe3.Text = ":"
                    End If
                End If
                ' affichage du tableau avec 
                If trd3 = 0 Then

                    ' Missing rows of the attempt-3 window are blanked and disabled, keyed on trd3
                    ' and trh3.
                    afficher.chiffre3.Text = "/"
                    afficher.chiffre4.Text = "/"

                    afficher.resultat2.Text = "/"
                    afficher.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    afficher.chiffre5.Text = "/"
                    afficher.chiffre6.Text = "/"

                    afficher.resultat3.Text = "/"
                    afficher.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    afficher.total.Text = "/"
                    afficher.total.Enabled = False
                End If
                ' The multiplier prefix follows the same rules as in the other two attempts.
                If chiffremultiple = 1 Then

                    afficher.m1.Text = nombrechiffre & " x"
                    afficher.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        afficher.m3.Text = nombrechiffre & " x"
                        afficher.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        afficher.m5.Text = nombrechiffre & " x"
                        afficher.m6.Text = nombrechiffre & " x"
                    End If

                End If

            End If
        End If

        ' At most one attempt can succeed, because attempts 2 and 3 run only after the earlier
        ' anchor searches have failed, and every rejection exits before this point. Each accepted
        ' drop therefore adds exactly one to compteurtriangle, which compteur then displays.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
        ' When no attempt found an anchor, the tile returns to triangle53_2's position. This is
        ' the only change made on this path.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle53_5.Top = triangle53_2.Top
            triangle53_5.Left = triangle53_2.Left

        End If

    End Sub

End Class
