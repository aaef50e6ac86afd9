' Handles the release of the draggable triangle15_4 tile on Panel1 by trying to snap it next to a
' triangle already placed there whose touching edge has a matching colour, then checking the
' tile's other two edges against any neighbours at the snapped spot. Placed triangles are
' recognised by Enabled = False, so snapping this tile marks it as placed for later drops. Three
' placements are tried in order: to the right of a neighbour, to its left, then under it. Each
' later one runs only when the earlier ones did not snap. For each matched edge, the neighbour's
' number, read through couleur_triangle and chiffrage via the shared couleur1, couleur, chiffre
' and chiffre* fields, is paired with one of this tile's own numbers, and a new calculseul form
' shows one exercise per pair, chosen by operation. A colour mismatch or an overlap sends the tile
' back to triangle15_1's position and ends the handler.
Partial Public Class jeua4
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs once per button release on the tile. Apart from the right-button branch, the whole
    ''' routine is one straight pass: reset flags, try attempt 1, then attempt 2, then attempt 3,
    ''' then fall back or count the placement. Every rejection leaves through Exit Sub before the
    ''' form or counter code is reached.
    ''' </summary>
    Private Sub triangle15_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle15_4.MouseUpEvent
        ' The right button only hides this tile and brings triangle15_5 to the front in its place.
        ' The handler leaves here, so the placement checks below do not run.
        If (e.button = 2) Then

            triangle15_4.Visible = False
            triangle15_5.Visible = True
            triangle15_5.BringToFront()
            Exit Sub

        End If
        ' Only a left-button release clears the shared _mouseDown flag. A button value other than
        ' 1 or 2 leaves the flag as it was, but the placement checks below still run.
        If (e.button = 1) Then
            _mouseDown = False
        End If
        ' There are nine flags, three per placement attempt. trgN records that attempt N snapped
        ' the tile, and trdN and trhN record that its second and third edge also met a matching
        ' neighbour. They must start at 0 on every release because the later branches, the "/"
        ' placeholders and the counter update all test them.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this tile's own edge numbers. Each exercise pairs one of them with a number
        ' read from a touching neighbour; for example, a left neighbour's 'd' number is paired
        ' with chiffre1g = 5.
        chiffre1g = 5
        chiffre1d = 4
        chiffre1h = 4

        ' Attempt 1 places the tile to the right of a placed triangle. Every name triangle{a}_{b},
        ' with a from 1 to 61 and b in 1, 3 or 5, is built and compared with every control on
        ' Panel1, so the scan covers 183 names, each against the whole control list.
        For a = 1 To 61

            For b = 1 To 5 Step 2 'on balaye tous les trous possibles , on sélectionne le bon à partir de sa position

                ' triangle is a shared field, overwritten on every iteration, so after the loop it
                ' holds only the last name built.
                triangle = "triangle" & a & "_" & b

                ' Controls are matched by Name alone. A name with no control simply matches
                ' nothing, and the scan moves on.
                For Each ctrl In Panel1.Controls
                    If ctrl.Name = triangle Then
                        ' Only placed neighbours (Enabled = False) are candidates, and only while
                        ' the tile's Top is more than one triangle height above socle1.Top. A drop
                        ' onto the socle strip never snaps in this scan.
                        If ctrl.Enabled = False And triangle15_4.Top < (socle1.Top - triangle1_1.Height) Then
                            ' Mid from character 9 drops the 8-letter prefix "triangle", so
                            ' triangle15_3 gives couleur1 = "coul15_3d", naming that neighbour's
                            ' 'd' edge. couleur_triangle is called next and couleur is tested
                            ' after it, so this assignment has to come first.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"

                            couleur_triangle()

                            ' The snap window is ±10 px on both axes around the spot 30 px right
                            ' of the neighbour at the same Top. Example: a neighbour at Left 100,
                            ' Top 200 and a drop at Left 137, Top 195 give 137 - 130 = 7 and 195 -
                            ' 200 = -5, so the tile snaps to Left 130, Top 200. A drop at Left 141
                            ' gives 11 and is ignored.
                            If triangle15_4.Top - ctrl.Top <= 10 And triangle15_4.Top - ctrl.Top >= -10 And triangle15_4.Left - (ctrl.Left + 30) <= 10 And triangle15_4.Left - (ctrl.Left + 30) >= -10 Then

                                ' A 'd' edge accepts colour 3 or 4. The value 4 is accepted by
                                ' every edge test in this handler, while 1 goes with 'g' edges and
                                ' 2 with 'b' edges.
                                If couleur = 3 Or couleur = 4 Then
                                    ' chiffre is set to the same edge name before chiffrage is
                                    ' called. This handler reads the number back from chiffred
                                    ' whenever the name ends in 'd'.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' The tile is aligned exactly on the computed spot because the
                                    ' later neighbour checks use exact equality. Setting Enabled =
                                    ' False then marks the tile as placed.
                                    triangle15_4.Top = ctrl.Top
                                    triangle15_4.Left = ctrl.Left + 30
                                    triangle15_4.Enabled = False
                                    ' The scan does not stop after a snap. The remaining
                                    ' candidates are compared against the tile's new, snapped
                                    ' coordinates.
                                    trg1 = 1
                                Else
                                    ' A neighbour inside the window with the wrong colour rejects
                                    ' the drop. The tile goes back to triangle15_1's position and
                                    ' nothing else runs, so no form opens and the counter is
                                    ' unchanged.
                                    triangle15_4.Top = triangle15_1.Top
                                    triangle15_4.Left = triangle15_1.Left
                                    Exit Sub
                                End If
                            End If

                        End If
                    End If
                Next

            Next
        Next
        ' This is the second edge for attempt 1: a placed triangle exactly 30 px to the right at
        ' the same Top. Unlike the snap scan, it uses exact equality and no socle test, so it only
        ' finds neighbours aligned on the grid the snap produced.
        If trg1 = 1 Then
            For c = 1 To 61

                For d = 1 To 5 Step 2 'on balaye tous les trous possibles , on sélectionne le bon à partir de sa position

                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then
                            If ctrl2.Enabled = False Then
                                ' Here the suffix is 'g', so the edge of the right-hand neighbour
                                ' that touches the tile is the one looked up.
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"

                                couleur_triangle()
                                If triangle15_4.Left + 30 = ctrl2.Left And triangle15_4.Top = ctrl2.Top Then

                                    ' A matching 'g' edge (colour 1 or 4) yields chiffre3g, which
                                    ' is later paired with chiffre1d. A mismatch undoes the snap:
                                    ' the tile moves back and is re-enabled so it can be dragged
                                    ' again.
                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()
                                        chiffre3g = chiffreg
                                        trd1 = 1
                                    Else
                                        triangle15_4.Top = triangle15_1.Top
                                        triangle15_4.Left = triangle15_1.Left
                                        triangle15_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If

                            End If
                        End If
                    Next

                Next
            Next
        End If

        ' This is the third edge for attempt 1: a placed triangle whose Top is exactly 53 px above
        ' the tile, at the same Left. Its 'b' edge must be colour 2 or 4, and its number goes to
        ' chiffre4b, which is later paired with chiffre1h.
        If trg1 = 1 Then
            For f = 1 To 61
                For g = 1 To 5 Step 2 'on balaye tous les trous possibles , on sélectionne le bon à partir de sa position 
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then


                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()
                                ' Exact comparison is used: 53 px is the vertical pitch between
                                ' the tile and a triangle directly above it, the same offset
                                ' attempt 3 snaps to.
                                If triangle15_4.Top - 53 = ctrl3.Top And triangle15_4.Left = ctrl3.Left Then
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb
                                        trh1 = 1
                                    Else
                                        triangle15_4.Top = triangle15_1.Top
                                        triangle15_4.Left = triangle15_1.Left
                                        triangle15_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If


                            End If


                        End If
                    Next


                Next
            Next

        End If
        ' This overlap guard runs whether or not a snap happened. Any placed triangle with an even
        ' second index (2, 4 or 6) sitting at exactly the tile's Top and Left sends the tile back
        ' and re-enables it. Because this exits before the form and counter code, a snap onto an
        ' occupied spot is discarded entirely.
        For h = 1 To 61
            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i

                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then


                            ' The name test excludes the tile itself. triangle15_4 falls inside
                            ' the scanned names and, once snapped, is disabled at its own
                            ' position, so without this test it would always match itself.
                            If triangle15_4.Top = ctrl4.Top And triangle15_4.Left = ctrl4.Left And ctrl4.Name <> "triangle15_4" Then
                                triangle15_4.Enabled = True
                                triangle15_4.Top = triangle15_1.Top
                                triangle15_4.Left = triangle15_1.Left
                                triangle15_4.Enabled = True
                                Exit Sub
                            End If
                        End If

                    End If
                Next
            Next
        Next
        ' A calculseul form opens only when attempt 1 snapped, and each snapping release opens a
        ' new, separate instance. Show is non-modal, so the fields are filled right after the form
        ' appears and the handler does not wait for an answer.
        If trg1 = 1 Then
            Dim calculseul1 As New calculseul
            calculseul1.Show()
            ' operation selects the exercise: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Any other
            ' value leaves this row's numbers and sign unfilled, while the form is still shown.
            If operation = 1 Then
                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, so the expected result is never
                ' negative. For example, chiffre2d = 3 and chiffre1g = 5 fail 3 > 5, so the row
                ' shows 5 - 3. Equal values take the Else branch, which shows the same pair.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the system timer. Rnd lies in [0, 1), so 2 * Rnd + 1 lies
                ' in [1, 3) and Int yields 1 or 2, a coin flip on which factor is shown first. The
                ' result is kept in the shared mul field.
                Randomize() : mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first as the dividend; for example, 8 and 5
                ' show 8 : 5.
                If chiffre2d > chiffre1g Then
                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g
                Else
                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d
                End If
                calculseul1.signe1.Text = ":"
            End If
            ' The second row pairs the right-hand neighbour's number chiffre3g with this tile's
            ' chiffre1d, using the same per-operation ordering as row 1.
            If trd1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d
                    Else
                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g
                    End If
                    calculseul1.signe2.Text = "-"
                ElseIf operation = 3 Then
                    ' A fresh coin flip is drawn for this row, so its operand order is independent
                    ' of row 1's.
                    Randomize() : mul = Int((2 * Rnd()) + 1)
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

            ' The third row pairs the upper neighbour's chiffre4b with chiffre1h.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculseul1.chiffre5.Text = chiffre4b
                        calculseul1.chiffre6.Text = chiffre1h
                    Else
                        calculseul1.chiffre5.Text = chiffre1h
                        calculseul1.chiffre6.Text = chiffre4b
                    End If
                    calculseul1.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() : mul = Int((2 * Rnd()) + 1)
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

            ' A row with no matching neighbour is filled with "/" and its answer box resultat2 is
            ' disabled, so only real pairs can be answered.
            If trd1 = 0 Then
                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False
            End If
            ' The same applies to row 3 and its answer box resultat3.
            If trh1 = 0 Then
                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False
            End If
            ' The total box is disabled only when row 1 is the only exercise. With at least one
            ' more row it stays enabled.
            If trd1 = 0 And trh1 = 0 Then
                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False
            End If
            ' When chiffremultiple is 1, labels m1 and m2 receive nombrechiffre followed by " x".
            ' Labels m3/m4 and m5/m6 receive it only when their row has a pair.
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
        ' Attempt 2 runs only when attempt 1 did not snap, and places the tile 30 px left of a
        ' placed triangle, matching that neighbour's 'g' edge (colour 1 or 4). It uses the same
        ' ±10 px window and socle condition as attempt 1, with the target at ctrl.Left - 30.
        If trg1 = 0 Then

            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle15_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"


                                couleur_triangle()
                                ' Example: a neighbour at Left 100 gives the target Left 70. A
                                ' drop at Left 64 gives 64 - 70 = -6, so with a close enough Top
                                ' the tile snaps to Left 70.
                                If triangle15_4.Top - ctrl.Top <= 10 And triangle15_4.Top - ctrl.Top >= -10 And triangle15_4.Left - (ctrl.Left - 30) <= 10 And triangle15_4.Left - (ctrl.Left - 30) >= -10 Then

                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        ' chiffre2g is later paired with chiffre1d in row 1 of the
                                        ' form.
                                        chiffre2g = chiffreg
                                        triangle15_4.Top = ctrl.Top
                                        triangle15_4.Left = ctrl.Left - 30
                                        triangle15_4.Enabled = False
                                        trg2 = 1
                                        ' gauche is set to 1 only on this left-side snap path;
                                        ' nothing in this handler resets it to 0.
                                        gauche = 1
                                    Else
                                        triangle15_4.Top = triangle15_1.Top
                                        triangle15_4.Left = triangle15_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' This is the second edge for attempt 2: a placed triangle exactly 30 px further left
            ' at the same Top, tested on its 'd' edge (colour 3 or 4). Its number goes to
            ' chiffre3d and is paired with chiffre1g.
            If trg2 = 1 Then
                For c = 1 To 61

                    For d = 1 To 5 Step 2 'on balaye tous les trous possibles , on sélectionne le bon à partir de sa position

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    ' The test uses the snapped Left, so the target triangle must
                                    ' sit exactly at tile.Left - 30.
                                    If triangle15_4.Left - 30 = ctrl2.Left And triangle15_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd2 = 1
                                        Else
                                            triangle15_4.Top = triangle15_1.Top
                                            triangle15_4.Left = triangle15_1.Left
                                            triangle15_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' The third edge is the same as in attempt 1: the triangle 53 px above, on its 'b'
            ' edge, read into chiffre4b and paired with chiffre1h.
            If trg2 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2 'on balaye tous les trous possibles , on sélectionne le bon à partir de sa position
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()
                                    If triangle15_4.Top - 53 = ctrl3.Top And triangle15_4.Left = ctrl3.Left Then
                                        If couleur = 2 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1
                                        Else
                                            triangle15_4.Top = triangle15_1.Top
                                            triangle15_4.Left = triangle15_1.Left
                                            triangle15_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' This is the same overlap guard as in attempt 1. It runs again here because attempt 2
            ' may have moved the tile, and it is skipped entirely when attempt 1 had snapped.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle15_4.Top = ctrl4.Top And triangle15_4.Left = ctrl4.Left And ctrl4.Name <> "triangle15_4" Then
                                    triangle15_4.Enabled = True
                                    triangle15_4.Top = triangle15_1.Top
                                    triangle15_4.Left = triangle15_1.Left
                                    triangle15_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The form is filled the same way as after attempt 1. Row 1 is chiffre2g against
            ' chiffre1d, row 2 is chiffre3d against chiffre1g, and row 3 is chiffre4b against
            ' chiffre1h.
            If trg2 = 1 Then
                Dim calculseul2 As New calculseul
                calculseul2.Show()
                If operation = 1 Then
                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' The larger value goes first, e.g. chiffre2g = 7 and chiffre1d = 4 show 7 -
                    ' 4.
                    If chiffre2g > chiffre1d Then
                        calculseul2.chiffre1.Text = chiffre2g
                        calculseul2.chiffre2.Text = chiffre1d
                    Else
                        calculseul2.chiffre1.Text = chiffre1d
                        calculseul2.chiffre2.Text = chiffre2g
                    End If
                    calculseul2.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() : mul = Int((2 * Rnd()) + 1)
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
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        ' The same ordering rule applies to row 2: if chiffre3d is not larger,
                        ' chiffre1g is shown first.
                        If chiffre3d > chiffre1g Then
                            calculseul2.chiffre3.Text = chiffre3d
                            calculseul2.chiffre4.Text = chiffre1g
                        Else
                            calculseul2.chiffre3.Text = chiffre1g
                            calculseul2.chiffre4.Text = chiffre3d
                        End If
                        calculseul2.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int((2 * Rnd()) + 1)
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
                        Randomize() : mul = Int((2 * Rnd()) + 1)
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

                ' Rows without a matching neighbour get "/" placeholders and disabled answer
                ' boxes, as in attempt 1.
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
                ' The multiplier labels follow the same rule as in attempt 1, using this attempt's
                ' trd2 and trh2 flags.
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
        ' Attempt 3 runs only when neither side placement snapped, and places the tile 53 px below
        ' a placed triangle at the same Left. It matches that neighbour's 'b' edge (colour 2 or
        ' 4), with the socle condition still applying.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61

                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            If ctrl.Enabled = False And triangle15_4.Top < (socle1.Top - triangle1_1.Height) Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"

                                couleur_triangle()
                                ' The window is again ±10 px. Example: a neighbour at Top 200
                                ' gives the target Top 253. A drop at Top 259 gives 259 - 200 - 53
                                ' = 6, so with a Left within 10 px the tile snaps to 253.
                                If triangle15_4.Top - ctrl.Top - 53 <= 10 And triangle15_4.Top - ctrl.Top - 53 >= -10 And triangle15_4.Left - ctrl.Left <= 10 And triangle15_4.Left - ctrl.Left >= -10 Then

                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The tile is placed exactly 53 px below the neighbour's
                                        ' Top so that the exact-equality checks that follow line
                                        ' up.
                                        triangle15_4.Top = ctrl.Top + 53
                                        triangle15_4.Left = ctrl.Left
                                        triangle15_4.Enabled = False
                                        trg3 = 1
                                    Else
                                        triangle15_4.Top = triangle15_1.Top
                                        triangle15_4.Left = triangle15_1.Left
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next

            Next
            ' This is the second edge for attempt 3: the triangle exactly 30 px to the left on its
            ' 'd' edge, read into chiffre3d and paired with chiffre1g.
            If trg3 = 1 Then
                For c = 1 To 61

                    For d = 1 To 5 Step 2 'on balaye tous les trous possibles , on sélectionne le bon à partir de sa position

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then
                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"

                                    couleur_triangle()
                                    If triangle15_4.Left - 30 = ctrl2.Left And triangle15_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle15_4.Top = triangle15_1.Top
                                            triangle15_4.Left = triangle15_1.Left
                                            triangle15_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next

                    Next
                Next
            End If

            ' The third edge differs from the other attempts. It is the triangle exactly 30 px to
            ' the right, tested on its 'g' edge (colour 1 or 4), giving chiffre4g paired with
            ' chiffre1d.
            If trg3 = 1 Then
                For f = 1 To 61
                    For g = 1 To 5 Step 2 'on balaye tous les trous possibles , on sélectionne le bon à partir de sa position
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then


                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"

                                    couleur_triangle()
                                    If triangle15_4.Left + 30 = ctrl3.Left And triangle15_4.Top = ctrl3.Top Then
                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1
                                        Else
                                            triangle15_4.Top = triangle15_1.Top
                                            triangle15_4.Left = triangle15_1.Left
                                            triangle15_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If

                                End If
                            End If
                        Next
                    Next

                Next
            End If

            ' This is the overlap guard again, for the position produced by attempt 3.
            For h = 1 To 61
                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i

                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle15_4.Top = ctrl4.Top And triangle15_4.Left = ctrl4.Left And ctrl4.Name <> "triangle15_4" Then
                                    triangle15_4.Enabled = True
                                    triangle15_4.Top = triangle15_1.Top
                                    triangle15_4.Left = triangle15_1.Left
                                    triangle15_4.Enabled = True
                                    Exit Sub
                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' Here row 1 is chiffre2b against chiffre1h, row 2 is chiffre3d against chiffre1g, and
            ' row 3 is chiffre4g against chiffre1d.
            If trg3 = 1 Then
                Dim calculseul3 As New calculseul
                calculseul3.Show()
                If operation = 1 Then
                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculseul3.chiffre1.Text = chiffre2b
                        calculseul3.chiffre2.Text = chiffre1h
                    Else
                        calculseul3.chiffre1.Text = chiffre1h
                        calculseul3.chiffre2.Text = chiffre2b
                    End If
                    calculseul3.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize() : mul = Int((2 * Rnd()) + 1)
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
                ' Row 2 is filled only when the left neighbour matched in this attempt.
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
                        Randomize() : mul = Int((2 * Rnd()) + 1)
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
                ' Row 3 uses chiffre4g, which only this attempt fills.
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculseul3.chiffre5.Text = chiffre4g
                            calculseul3.chiffre6.Text = chiffre1d
                        Else
                            calculseul3.chiffre5.Text = chiffre1d
                            calculseul3.chiffre6.Text = chiffre4g
                        End If
                        calculseul3.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize() : mul = Int((2 * Rnd()) + 1)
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

                ' As in the other attempts, each missing row is replaced by "/" placeholders and
                ' its answer box is disabled.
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
                ' The multiplier labels follow the same rule, keyed on trd3 and trh3.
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
        ' No attempt snapped, for example because the tile was dropped away from every placed
        ' triangle or onto the socle strip. The tile returns to triangle15_1's position, and its
        ' Enabled state is left as it was.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle15_4.Top = triangle15_1.Top
            triangle15_4.Left = triangle15_1.Left
        End If

        ' compteurtriangle counts placements. It rises by exactly one per snapping release,
        ' whichever attempt snapped, and is copied to the compteur label. Rejected drops exit
        ' earlier and never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle = compteurtriangle + 1
            compteur.Text = compteurtriangle
        End If

    End Sub

End Class
