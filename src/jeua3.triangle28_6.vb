' Handles the release of the draggable triangle tile triangle28_6 on Panel1. It tries to snap the
' tile beside or below a tile that is already placed, checks that the touching edges carry
' compatible colour codes, and opens a calculseul form with one arithmetic exercise per touching
' edge. Three placements are tried in a fixed order, each only if the earlier ones did not snap:
' to the right of a placed tile, to its left, then under it. Each attempt records its matches in
' the shared flags trg/trd/trh and the edge numbers chiffre2x/3x/4x, and the form-filling block
' that follows reads them. A rejected drop sends the tile back to triangle28_1's position and
' leaves the handler, while an accepted one disables the tile and increments compteurtriangle.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Public Class jeua3
	Inherits System.Windows.Forms.Form

	''' <summary>
	''' Runs once per mouse release on the tile. This tile's own edge numbers are fixed by the
	''' constants set below. Everything about its neighbours is read from the shared fields couleur,
	''' chiffred, chiffreg and chiffreb after calling couleur_triangle and chiffrage.
	''' </summary>
	Private Sub triangle28_6_MouseUpEvent(ByVal sender As Object, ByVal e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle28_6.MouseUpEvent
		' At most one of these forms is created per release: calculseul2 for a right-of snap,
		' calculseul3 for left-of and calculseul4 for below. The trg flags make the three branches
		' exclusive.
		Dim calculseul2, calculseul3, calculseul4 As calculseul

		' A right-button release swaps this tile for triangle28_1. The placement checks below do not
		' run, because the handler leaves here.
		If e.button = 2 Then
            triangle28_6.Visible = False
            triangle28_1.Visible = True
            triangle28_1.BringToFront()
            Exit Sub
		End If
		
		' Releasing the left button clears the drag state in _mouseDown. The placement logic below
		' still runs for every button other than the right one.
		If e.button = 1 Then
			_mouseDown = False
		End If
		
        ' All nine match flags start at 0 on every release, so the result of an earlier drop
        ' cannot leak into this one. trg is set when the tile snaps, and trd/trh when a second and
        ' third placed tile also touch it. The suffix 1, 2 or 3 names the placement attempt.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' The numbers on this tile's own three edges (g, d and h). The exercise rows pair each one
        ' with the number on the neighbour edge it touches.
        chiffre1g = 7
        chiffre1d = 8
        chiffre1h = 1

        ' Attempt 1, right of a placed tile. The loop builds every name triangle1_1 … triangle61_5
        ' with an odd suffix and looks each one up among Panel1's controls. Only odd-suffixed
        ' tiles are considered as neighbours of this even-suffixed one.
        For a = 1 To 61
            For b = 1 To 5 Step 2
                triangle = "triangle" & a & "_" & b
                ' Each generated name costs a full pass over Panel1.Controls. A name that has no
                ' control simply matches nothing.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' A disabled tile counts as already placed. The snap is only considered
                        ' while the tile's Top is more than one tile height (triangle1_1.Height)
                        ' above socle1's Top, so a drop lower on the board never snaps here.
                        If ctrl.Enabled = False And triangle28_6.Top < socle1.Top - triangle1_1.Height Then
                            ' Mid(triangle, 9, 12) drops the 8-letter prefix "triangle" and keeps
                            ' the rest, so triangle12_3 gives coul12_3d, naming that placed tile's
                            ' right edge. couleur_triangle is called with it in couleur1, and
                            ' couleur is read afterwards.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' Snap test: the dropped tile must lie within 10 pixels, both
                            ' vertically and horizontally, of the spot 30 pixels right of the
                            ' placed tile. Example: a placed tile at Left 200, Top 100 and a drop
                            ' at Left 237, Top 95 give 237 - 230 = 7 and 95 - 100 = -5. Both are
                            ' in range, so the tile snaps to Left 230, Top 100.
                            If triangle28_6.Top - ctrl.Top <= 10 And triangle28_6.Top - ctrl.Top >= -10 And triangle28_6.Left - (ctrl.Left + 30) <= 10 And triangle28_6.Left - (ctrl.Left + 30) >= -10 Then
                                ' A right edge is accepted only with colour code 2 or 4. Any other
                                ' code on a tile within reach rejects the whole drop at once, even
                                ' if other placed tiles would have matched.
                                If couleur = 2 Or couleur = 4 Then
                                    ' chiffrage works from the name in chiffre. The right-edge
                                    ' number is then taken from chiffred and kept in chiffre2d for
                                    ' the first exercise row.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping aligns the tile exactly, which the later neighbour
                                    ' checks need because they use exact equality. Disabling it
                                    ' marks it as placed for every other tile's scan.
                                    triangle28_6.Top = ctrl.Top
                                    triangle28_6.Left = ctrl.Left + 30
                                    triangle28_6.Enabled = False
                                    trg1 = 1
                                Else
                                    ' Rejection puts the tile back at triangle28_1's position and
                                    ' stops here, so no form opens and the counter is not touched.
                                    triangle28_6.Top = triangle28_1.Top
                                    triangle28_6.Left = triangle28_1.Left
                                    Exit Sub
                                End If
                            End If
                        End If
                    End If
                Next ctrl
            Next b
        Next a

        ' Second edge, checked only after a snap. A placed tile exactly 30 pixels further right at
        ' the same Top touches this tile's right side, and its left edge (suffix g) must carry
        ' code 1 or 4.
        If trg1 = 1 Then
            For c = 1 To 61
                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()
                                If triangle28_6.Left + 30 = ctrl2.Left And triangle28_6.Top = ctrl2.Top Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        ' The neighbour's left-edge number goes to chiffre3g, and
                                        ' the second row pairs it with this tile's chiffre1d = 8.
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        ' The snap has already disabled the tile by this point, so
                                        ' Enabled is restored before sending it home. That lets
                                        ' the tile be dragged again.
                                        triangle28_6.Top = triangle28_1.Top
                                        triangle28_6.Left = triangle28_1.Left
                                        triangle28_6.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl2
                Next d
            Next c
        End If

        ' Third edge: a placed tile exactly 53 pixels higher at the same Left sits above this
        ' tile. Its bottom edge (suffix b) must carry code 3 or 4, and its number is kept in
        ' chiffre4b for the third row, paired with chiffre1h = 1.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                If triangle28_6.Top - 53 = ctrl3.Top And triangle28_6.Left = ctrl3.Left Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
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
                    Next ctrl3
                Next g
            Next f
        End If

        ' Overlap guard, run whether or not attempt 1 snapped. If another placed tile with an even
        ' suffix has exactly this tile's Top and Left, the drop is undone.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then
                            ' The name test excludes triangle28_6 itself, which is even-suffixed
                            ' and also disabled once it has snapped, so without it every
                            ' successful snap would undo itself.
                            If triangle28_6.Top = ctrl4.Top And triangle28_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle28_6" Then
                                triangle28_6.Enabled = True
                                triangle28_6.Top = triangle28_1.Top
                                triangle28_6.Left = triangle28_1.Left
                                triangle28_6.Enabled = True
                                Exit Sub
                            End If
                        End If
                    End If
                Next ctrl4
            Next i
        Next h


        ' Builds the exercise form for a right-of snap. Each row pairs a neighbour's number with
        ' the matching number of this tile. Subtraction and division put the larger value first,
        ' multiplication picks the order at random, and addition keeps the neighbour's number
        ' first.
        If trg1 = 1 Then
            calculseul2 = New calculseul
            calculseul2.Show()
            If operation = 1 Then
                calculseul2.chiffre1.Text = chiffre2d
                calculseul2.chiffre2.Text = chiffre1g
                calculseul2.signe1.Text = "+"

            ElseIf operation = 2 Then
                ' Example with operation 2: chiffre2d = 3 and chiffre1g = 7 fail the test and give
                ' 7 - 3, so the shown difference is not negative. Equal values take the Else
                ' branch, which shows the same pair.
                If chiffre2d > chiffre1g Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Rnd returns a value in [0, 1), so Int(2 * Rnd() + 1) is 1 or 2 with even odds,
                ' choosing which factor is shown first.
                Randomize() ' Initialise la fonction Rnd.
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = "x"

            ElseIf operation = 4 Then
                ' Division uses the same larger-first order as subtraction.
                If chiffre2d > chiffre1g Then

                    calculseul2.chiffre1.Text = chiffre2d
                    calculseul2.chiffre2.Text = chiffre1g
                Else
                    calculseul2.chiffre1.Text = chiffre1g
                    calculseul2.chiffre2.Text = chiffre2d
                End If
                calculseul2.signe1.Text = ":"
            End If
            ' Rows 2 and 3 are filled only when their edge matched. Otherwise the blocks further
            ' down blank them out.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul2.chiffre3.Text = chiffre3g
                    calculseul2.chiffre4.Text = chiffre1d
                    calculseul2.signe2.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() ' Initialise la fonction Rnd.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculseul2.chiffre3.Text = chiffre3g
                        calculseul2.chiffre4.Text = chiffre1d
                    Else
                        calculseul2.chiffre3.Text = chiffre1d
                        calculseul2.chiffre4.Text = chiffre3g
                    End If
                    calculseul2.signe2.Text = ":"
                End If
            End If
            ' The third row pairs the upper neighbour's bottom number chiffre4b with this tile's
            ' chiffre1h, following the same per-operation ordering rules as the first row.
            If trh1 = 1 Then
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
                    Randomize() ' Initialise la fonction Rnd.
                    mul = Int((2 * Rnd()) + 1)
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
            ' An unmatched row shows "/" in both operands and in the result box. The result box is
            ' disabled so it cannot take an answer.
            If trd1 = 0 Then
                calculseul2.chiffre3.Text = "/"
                calculseul2.chiffre4.Text = "/"

                calculseul2.resultat2.Text = "/"
                calculseul2.resultat2.Enabled = False
            End If

            If trh1 = 0 Then
                calculseul2.chiffre5.Text = "/"
                calculseul2.chiffre6.Text = "/"
                calculseul2.resultat3.Text = "/"
                calculseul2.resultat3.Enabled = False
            End If

            ' With only the first row in use there is nothing to add up, so the total box is also
            ' blanked and disabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul2.total.Text = "/"
                calculseul2.total.Enabled = False
            End If

            ' When chiffremultiple is 1, each operand label of every row in use gets nombrechiffre
            ' followed by " x". This code does not touch the labels of unused rows.
            If chiffremultiple = 1 Then
                calculseul2.m1.Text = nombrechiffre & " x"
                calculseul2.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculseul2.m3.Text = nombrechiffre & " x"
                    calculseul2.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculseul2.m5.Text = nombrechiffre & " x"
                    calculseul2.m6.Text = nombrechiffre & " x"
                End If
            End If


        End If

        ' Attempt 2, left of a placed tile, runs only if attempt 1 did not snap. The target spot
        ' is 30 pixels left of the placed tile, and the placed tile's left edge (g) must carry
        ' code 1 or 4.
        If trg1 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle28_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()
                                ' Example: a placed tile at Left 200, Top 100 and a drop at Left
                                ' 165, Top 104 give 165 - 170 = -5 and 104 - 100 = 4. Both are in
                                ' range, so the tile snaps to Left 170, Top 100.
                                If triangle28_6.Top - ctrl.Top <= 10 And triangle28_6.Top - ctrl.Top >= -10 And triangle28_6.Left - (ctrl.Left - 30) <= 10 And triangle28_6.Left - (ctrl.Left - 30) >= -10 Then
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle28_6.Top = ctrl.Top
                                        triangle28_6.Left = ctrl.Left - 30
                                        triangle28_6.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only by this attempt, and this
                                        ' handler never resets it.
                                        gauche = 1
                                    Else
                                        triangle28_6.Top = triangle28_1.Top
                                        triangle28_6.Left = triangle28_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next ctrl
                Next b
            Next a

            ' A placed tile exactly 30 pixels to the left supplies its right edge (d), which must
            ' carry code 2 or 4. Its number goes to chiffre3d and sets trd2.
            If trg2 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle28_6.Left - 30 = ctrl2.Left And triangle28_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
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
                        Next ctrl2
                    Next d
                Next c
            End If

            ' Same above-neighbour test as in attempt 1, storing into chiffre4b and trh2.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle28_6.Top - 53 = ctrl3.Top And triangle28_6.Left = ctrl3.Left Then
                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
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
                        Next ctrl3
                    Next g
                Next f
            End If


            ' Overlap guard repeated at the position attempt 2 may have snapped to. A drop that
            ' lands exactly on another placed even-suffixed tile is undone before any form opens.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle28_6.Top = ctrl4.Top And triangle28_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle28_6" Then
                                    triangle28_6.Enabled = True
                                    triangle28_6.Top = triangle28_1.Top
                                    triangle28_6.Left = triangle28_1.Left
                                    triangle28_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h


            ' Form for a left-of snap. Row 1 pairs the right-hand placed tile's left number with
            ' this tile's chiffre1d = 8, row 2 pairs the left neighbour's right number with
            ' chiffre1g = 7, and row 3 pairs the upper neighbour with chiffre1h = 1.
            If trg2 = 1 Then
                calculseul3 = New calculseul
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2g
                    calculseul3.chiffre2.Text = chiffre1d
                    calculseul3.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2g > chiffre1d Then
                        calculseul3.chiffre1.Text = chiffre2g
                        calculseul3.chiffre2.Text = chiffre1d
                    Else
                        calculseul3.chiffre1.Text = chiffre1d
                        calculseul3.chiffre2.Text = chiffre2g
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() ' Initialise la fonction Rnd.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul3.chiffre1.Text = chiffre2g
                        calculseul3.chiffre2.Text = chiffre1d
                    Else
                        calculseul3.chiffre1.Text = chiffre1d
                        calculseul3.chiffre2.Text = chiffre2g
                    End If
                    calculseul3.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then

                        calculseul3.chiffre1.Text = chiffre2g
                        calculseul3.chiffre2.Text = chiffre1d
                    Else
                        calculseul3.chiffre1.Text = chiffre1d
                        calculseul3.chiffre2.Text = chiffre2g
                    End If
                    calculseul3.signe1.Text = ":"
                End If

                ' The second row uses chiffre3d from the left neighbour and follows the same
                ' ordering rules: larger first for "-" and ":", random order for "x".
                If trd2 = 1 Then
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
                        Randomize() ' Initialise la fonction Rnd.
                        mul = Int((2 * Rnd()) + 1)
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
                ' The third row is identical in form to attempt 1's, using the upper neighbour's
                ' chiffre4b.
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4b
                        calculseul3.chiffre6.Text = chiffre1h
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculseul3.chiffre5.Text = chiffre4b
                            calculseul3.chiffre6.Text = chiffre1h
                        Else
                            calculseul3.chiffre5.Text = chiffre1h
                            calculseul3.chiffre6.Text = chiffre4b
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() ' Initialise la fonction Rnd.
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul3.chiffre5.Text = chiffre4b
                            calculseul3.chiffre6.Text = chiffre1h
                        Else
                            calculseul3.chiffre5.Text = chiffre1h
                            calculseul3.chiffre6.Text = chiffre4b
                        End If
                        calculseul3.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then

                            calculseul3.chiffre5.Text = chiffre4b
                            calculseul3.chiffre6.Text = chiffre1h
                        Else
                            calculseul3.chiffre5.Text = chiffre1h
                            calculseul3.chiffre6.Text = chiffre4b
                        End If
                        calculseul3.signe3.Text = ":"
                    End If
                End If
                ' Rows without a matching neighbour are blanked and their result boxes disabled,
                ' the same way as in the first form.
                If trd2 = 0 Then
                    calculseul3.chiffre3.Text = "/"
                    calculseul3.chiffre4.Text = "/"
                    calculseul3.resultat2.Text = "/"
                    calculseul3.resultat2.Enabled = False
                End If

                If trh2 = 0 Then
                    calculseul3.chiffre5.Text = "/"
                    calculseul3.chiffre6.Text = "/"
                    calculseul3.resultat3.Text = "/"
                    calculseul3.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculseul3.total.Text = "/"
                    calculseul3.total.Enabled = False
                End If


                ' The operand labels are prefixed the same way as in the first form, only for rows
                ' in use.
                If chiffremultiple = 1 Then
                    calculseul3.m1.Text = nombrechiffre & " x"
                    calculseul3.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculseul3.m3.Text = nombrechiffre & " x"
                        calculseul3.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculseul3.m5.Text = nombrechiffre & " x"
                        calculseul3.m6.Text = nombrechiffre & " x"
                    End If
                End If

            End If

        End If
        ' Attempt 3, under a placed tile, runs only if neither side snap happened. The target spot
        ' is 53 pixels below the placed tile at the same Left, within 10 pixels each way, and the
        ' upper tile's bottom edge (b) must carry code 3 or 4.
        If trg1 = 0 And trg2 = 0 Then
            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle28_6.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' Example: a placed tile at Top 100, Left 200 and a drop at Top
                                ' 160, Left 195 give 160 - 100 - 53 = 7 and 195 - 200 = -5. Both
                                ' are in range, so the tile snaps to Top 153, Left 200.
                                If triangle28_6.Top - ctrl.Top - 53 <= 10 And triangle28_6.Top - ctrl.Top - 53 >= -10 And triangle28_6.Left - ctrl.Left <= 10 And triangle28_6.Left - ctrl.Left >= -10 Then
                                    If couleur = 3 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        ' The upper tile's bottom number is kept in chiffre2b for
                                        ' the first row, paired with this tile's chiffre1h.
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
                    Next ctrl
                Next b
            Next a

            ' Neighbour exactly 30 pixels to the left: its right edge (d) must carry code 2 or 4,
            ' and it is stored in chiffre3d and trd3.
            If trg3 = 1 Then
                For c = 1 To 61
                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle28_6.Left - 30 = ctrl2.Left And triangle28_6.Top = ctrl2.Top Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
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
                        Next ctrl2
                    Next d
                Next c
            End If

            ' Neighbour exactly 30 pixels to the right: its left edge (g) must carry code 1 or 4,
            ' and it is stored in chiffre4g and trh3. In this attempt trh marks a right-hand
            ' neighbour, not an upper one.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    If triangle28_6.Left + 30 = ctrl3.Left And triangle28_6.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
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
                        Next ctrl3
                    Next g
                Next f
            End If

            ' Overlap guard again, at the position attempt 3 may have snapped to.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then
                                If triangle28_6.Top = ctrl4.Top And triangle28_6.Left = ctrl4.Left And Not ctrl4.Name = "triangle28_6" Then
                                    triangle28_6.Enabled = True
                                    triangle28_6.Top = triangle28_1.Top
                                    triangle28_6.Left = triangle28_1.Left
                                    triangle28_6.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next ctrl4
                Next i
            Next h

            ' Form for an under snap. Row 1 pairs the upper tile's bottom number with chiffre1h,
            ' row 2 pairs the left neighbour with chiffre1g, and row 3 pairs the right neighbour's
            ' chiffre4g with chiffre1d.
            If trg3 = 1 Then
                calculseul4 = New calculseul
                calculseul4.Show()
                If operation = 1 Then
                    calculseul4.chiffre1.Text = chiffre2b
                    calculseul4.chiffre2.Text = chiffre1h
                    calculseul4.signe1.Text = "+"

                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul4.chiffre1.Text = chiffre2b
                        calculseul4.chiffre2.Text = chiffre1h
                    Else
                        calculseul4.chiffre1.Text = chiffre1h
                        calculseul4.chiffre2.Text = chiffre2b
                    End If
                    calculseul4.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() ' Initialise la fonction Rnd.
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculseul4.chiffre1.Text = chiffre2b
                        calculseul4.chiffre2.Text = chiffre1h
                    Else
                        calculseul4.chiffre1.Text = chiffre1h
                        calculseul4.chiffre2.Text = chiffre2b
                    End If
                    calculseul4.signe1.Text = "x"

                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then

                        calculseul4.chiffre1.Text = chiffre2b
                        calculseul4.chiffre2.Text = chiffre1h
                    Else
                        calculseul4.chiffre1.Text = chiffre1h
                        calculseul4.chiffre2.Text = chiffre2b
                    End If
                    calculseul4.signe1.Text = ":"
                End If

                If trd3 = 1 Then
                    If operation = 1 Then
                        calculseul4.chiffre3.Text = chiffre3d
                        calculseul4.chiffre4.Text = chiffre1g
                        calculseul4.signe2.Text = "+"

                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculseul4.chiffre3.Text = chiffre3d
                            calculseul4.chiffre4.Text = chiffre1g
                        Else
                            calculseul4.chiffre3.Text = chiffre1g
                            calculseul4.chiffre4.Text = chiffre3d
                        End If
                        calculseul4.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() ' Initialise la fonction Rnd.
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul4.chiffre3.Text = chiffre3d
                            calculseul4.chiffre4.Text = chiffre1g
                        Else
                            calculseul4.chiffre3.Text = chiffre1g
                            calculseul4.chiffre4.Text = chiffre3d
                        End If
                        calculseul4.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculseul4.chiffre3.Text = chiffre3d
                            calculseul4.chiffre4.Text = chiffre1g
                        Else
                            calculseul4.chiffre3.Text = chiffre1g
                            calculseul4.chiffre4.Text = chiffre3d
                        End If
                        calculseul4.signe2.Text = ":"
                    End If
                End If

                ' The third row of this form uses chiffre4g and chiffre1d, unlike the first two
                ' forms, whose third row uses the upper neighbour.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul4.chiffre5.Text = chiffre4g
                        calculseul4.chiffre6.Text = chiffre1d
                        calculseul4.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul4.chiffre5.Text = chiffre4g
                            calculseul4.chiffre6.Text = chiffre1d
                        Else
                            calculseul4.chiffre5.Text = chiffre1d
                            calculseul4.chiffre6.Text = chiffre4g
                        End If
                        calculseul4.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() ' Initialise la fonction Rnd.
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculseul4.chiffre5.Text = chiffre4g
                            calculseul4.chiffre6.Text = chiffre1d
                        Else
                            calculseul4.chiffre5.Text = chiffre1d
                            calculseul4.chiffre6.Text = chiffre4g
                        End If
                        calculseul4.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then

                            calculseul4.chiffre5.Text = chiffre4g
                            calculseul4.chiffre6.Text = chiffre1d
                        Else
                            calculseul4.chiffre5.Text = chiffre1d
                            calculseul4.chiffre6.Text = chiffre4g
                        End If
                        calculseul4.signe3.Text = ":"
                    End If
                End If
                ' Unused rows are blanked and disabled as in the other forms. The total is
                ' disabled only when both extra rows are missing.
                If trd3 = 0 Then
                    calculseul4.chiffre3.Text = "/"
                    calculseul4.chiffre4.Text = "/"
                    calculseul4.resultat2.Text = "/"
                    calculseul4.resultat2.Enabled = False
                End If

                If trh3 = 0 Then
                    calculseul4.chiffre5.Text = "/"
                    calculseul4.chiffre6.Text = "/"
                    calculseul4.resultat3.Text = "/"
                    calculseul4.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculseul4.total.Text = "/"
                    calculseul4.total.Enabled = False
                End If


                If chiffremultiple = 1 Then
                    calculseul4.m1.Text = nombrechiffre & " x"
                    calculseul4.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculseul4.m3.Text = nombrechiffre & " x"
                        calculseul4.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculseul4.m5.Text = nombrechiffre & " x"
                        calculseul4.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If

        End If

        ' No attempt snapped, including drops too low on the board to be tested. The tile returns
        ' to triangle28_1's position without a form and without counting.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle28_6.Top = triangle28_1.Top
            triangle28_6.Left = triangle28_1.Left
        End If
        ' A successful placement adds 1 to compteurtriangle and shows the new count in compteur.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If
	End Sub

End Class
