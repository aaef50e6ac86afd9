' Handles the release of the draggable piece triangle26_4 on Panel1 by snapping it beside or below
' a piece already on the board, checking that the touching sides agree, and opening a calculseul
' form with one calculation for each touching side. Three placements are tried in a fixed order,
' each only if the earlier ones found nothing, and each has its own flag group (trg1/trd1/trh1,
' trg2/trd2/trh2, trg3/trd3/trh3). Placed pieces are recognised as disabled controls named
' "triangleN_M". Side data comes from setting couleur1 or chiffre, calling couleur_triangle or
' chiffrage, and then reading couleur or chiffreg/chiffred/chiffreb. A rejected drop sends the
' piece back to triangle26_1's position, and an accepted one raises the shared counter
' compteurtriangle.
Partial Public Class jeua2
    Inherits System.Windows.Forms.Form

''' <summary>
''' A right-button release swaps this piece for triangle26_5 and does nothing else. Any other
''' release runs the placement search below. The class-level fields written here are read right
''' after the calls to couleur_triangle and chiffrage, so the order of each assignment, call and
''' read matters.
''' </summary>
Private Sub triangle26_4_MouseUpEvent(sender As Object, e As AxTransPicture.__TransPictureCtl_MouseUpEvent) Handles triangle26_4.MouseUpEvent


        ' Button 2 is the right button on this ActiveX event. The piece is hidden and triangle26_5
        ' is shown and brought above overlapping controls. The exit skips all placement logic.
        If e.button = 2 Then
            triangle26_4.Visible = False
            triangle26_5.Visible = True
            triangle26_5.BringToFront()
            Exit Sub
        End If


        If e.button = 1 Then
        ' Only a left-button release clears _mouseDown. The placement search still runs for any
        ' button value other than 2.
        _mouseDown = False
        End If
        ' All nine flags are cleared on every release, so a result from an earlier drop cannot
        ' carry into this one. In each group the trg flag marks the main snap, and trd/trh mark
        ' the two extra contacts found after it. These flags decide which of the three calculation
        ' rows get filled.
        trg1 = 0
        trd1 = 0
        trh1 = 0
        trg2 = 0
        trd2 = 0
        trh2 = 0
        trg3 = 0
        trd3 = 0
        trh3 = 0
        ' These are the numbers carried by this piece's sides under the suffixes g, d and h. They
        ' are fixed for triangle26_4 and are the second operand of every calculation shown on the
        ' forms below.
        chiffre1g = 5
        chiffre1d = 8
        chiffre1h = 4

        'recherche de l'endroit où l'on lâche le triangle à partir de la droite
        For a = 1 To 61

            ' First placement: the piece snaps 30 pixels to the right of a placed piece with an
            ' odd suffix (1, 3 or 5) on the same row. The loop over a (1 to 61) and this loop over
            ' b build every candidate name, and for each name all of Panel1.Controls is scanned.
            For b = 1 To 5 Step 2
                ' For example, a = 12 and b = 3 give "triangle12_3".
                triangle = "triangle" & a & "_" & b

                For Each ctrl In Panel1.Controls
                    ' Names built for indices that have no control never match, so they are
                    ' skipped without error.
                    If ctrl.Name = triangle Then

                        ' A disabled control counts as a piece already fixed on the board, since
                        ' this handler disables triangle26_4 itself once it snaps. The height test
                        ' accepts only drops whose Top is above socle1's top by more than one
                        ' triangle1_1 height.
                        If ctrl.Enabled = False And triangle26_4.Top < socle1.Top - triangle1_1.Height Then

                            ' Mid from position 9 drops the 8 letters of "triangle", so
                            ' "triangle12_3" yields "coul12_3d". The trailing letter selects which
                            ' side of that piece is looked up, and couleur is read after
                            ' couleur_triangle returns.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            couleur_triangle()
                            ' The snap tolerance is ±10 pixels on both axes around the slot at
                            ' (ctrl.Left + 30, ctrl.Top). Example: with ctrl at Left 100, Top 200,
                            ' a drop at Left 125, Top 205 gives offsets -5 and 5, so the piece
                            ' snaps to Left 130, Top 200. A drop at Left 142 is 12 pixels off and
                            ' is ignored.
                            If triangle26_4.Top - ctrl.Top <= 10 And triangle26_4.Top - ctrl.Top >= -10 And triangle26_4.Left - (ctrl.Left + 30) <= 10 And triangle26_4.Left - (ctrl.Left + 30) >= -10 Then
                                ' Only couleur 3 or 4 accepts this contact. Any other value
                                ' rejects the whole drop: the piece goes back to triangle26_1's
                                ' spot and the handler leaves at once, so no later placement is
                                ' tried and the counter does not move.
                                If couleur = 3 Or couleur = 4 Then

                                    ' chiffre is built the same way as couleur1, so chiffrage
                                    ' looks up the same side of the same piece. Its answer is read
                                    ' from chiffred and becomes the first operand of row 1.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"

                                    chiffrage()
                                    chiffre2d = chiffred
                                    ' Snapping to exact coordinates matters because the neighbour
                                    ' searches that follow compare positions with strict equality.
                                    ' The scan goes on after a match, so any later candidates are
                                    ' compared against the snapped position.
                                    triangle26_4.Top = ctrl.Top
                                    triangle26_4.Left = ctrl.Left + 30
                                    ' Disabling the piece marks it as placed, the same way these
                                    ' searches recognise other placed pieces.
                                    triangle26_4.Enabled = False

                                    trg1 = 1 ''indiquer triangle gauche posé
                                Else
                                    triangle26_4.Top = triangle26_1.Top
                                    triangle26_4.Left = triangle26_1.Left
                                    Exit Sub

                                End If
                            End If
                        End If
                    End If
                Next
            Next
        Next

        ' Second contact for placement 1: with the piece already snapped, a placed odd-suffix
        ' piece exactly 30 pixels to its right on the same row has its g side checked.
        If trg1 = 1 Then
            'recherche de l'endroit où l'on lâche le triangle à partir de la gauche
            For c = 1 To 61

                For d = 1 To 5 Step 2
                    triangle2 = "triangle" & c & "_" & d

                    For Each ctrl2 In Panel1.Controls
                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then
                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Equality has no tolerance here, so this check only works because
                                ' the piece was snapped above. Example: a piece at Left 130, Top
                                ' 200 matches a placed piece at Left 160, Top 200.
                                If triangle26_4.Left + 30 = ctrl2.Left And triangle26_4.Top = ctrl2.Top Then

                                    ' Colours 2 or 4 are accepted here. A mismatch undoes the snap
                                    ' by moving the piece back to triangle26_1 and leaves the
                                    ' handler.
                                    If couleur = 2 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"

                                        chiffrage()
                                        ' chiffre3g becomes the first operand of row 2, paired
                                        ' with this piece's chiffre1d.
                                        chiffre3g = chiffreg

                                        trd1 = 1 ''indiquer triangle gauche posé

                                    Else
                                        triangle26_4.Top = triangle26_1.Top
                                        triangle26_4.Left = triangle26_1.Left

                                        ' Re-enabling is needed because the first search already
                                        ' disabled the piece when it snapped. Without it, a
                                        ' rejected piece would stay disabled.
                                        triangle26_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If

                    Next
                Next
            Next
        End If
        ' Third contact for placement 1: a placed odd-suffix piece exactly 53 pixels above, in the
        ' same column, has its b side checked with couleur 1 or 4 accepted. Its number goes to
        ' chiffre4b for row 3, paired with chiffre1h.
        If trg1 = 1 Then
            'parcours du panel pour trouver où l'on mets la pièce corrélatif
            For f = 1 To 61

                For g = 1 To 5 Step 2
                    triangle3 = "triangle" & f & "_" & g

                    For Each ctrl3 In Panel1.Controls
                        If ctrl3.Name = triangle3 Then
                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()

                                ' Example: a piece at Left 130, Top 200 matches a placed piece at
                                ' Left 130, Top 147.
                                If triangle26_4.Top - 53 = ctrl3.Top And triangle26_4.Left = ctrl3.Left Then

                                    If couleur = 1 Or couleur = 4 Then
                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        chiffre4b = chiffreb

                                        trh1 = 1

                                    Else
                                        triangle26_4.Top = triangle26_1.Top
                                        triangle26_4.Left = triangle26_1.Left

                                        triangle26_4.Enabled = True
                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next
        End If


        ' Overlap guard: a placed piece with an even suffix (2, 4 or 6) at exactly the piece's
        ' position blocks the drop. The piece is re-enabled and returned to triangle26_1, and the
        ' handler leaves before any form opens or the counter moves.
        For h = 1 To 61

            For i = 2 To 6 Step 2
                triangle4 = "triangle" & h & "_" & i
                ' TRIANGLE EN BAS
                For Each ctrl4 In Panel1.Controls
                    If ctrl4.Name = triangle4 Then
                        If ctrl4.Enabled = False Then

                            ' The name test is needed because h = 26, i = 4 builds "triangle26_4",
                            ' the piece itself. After a snap it is disabled at its own position,
                            ' so without this test every successful drop would be rejected.
                            If triangle26_4.Top = ctrl4.Top And triangle26_4.Left = ctrl4.Left And ctrl4.Name <> "triangle26_4" Then
                                triangle26_4.Enabled = True
                                triangle26_4.Top = triangle26_1.Top
                                triangle26_4.Left = triangle26_1.Left
                                triangle26_4.Enabled = True
                                Exit Sub

                            End If
                        End If
                    End If
                Next
            Next
        Next
        'calculs pour les 2.6.4
        If trg1 = 1 Then
            ' A new calculseul form is created for each successful placement. Its fields are
            ' filled after Show while it is already visible, since Show does not wait for the form
            ' to close.
            Dim calculsgauche As New calculseul

            calculsgauche.Show()


            ' Row 1 pairs the neighbour's number chiffre2d with this piece's chiffre1g. Addition
            ' lists them in this fixed order.
            If operation = 1 Then
                calculsgauche.chiffre1.Text = chiffre2d
                calculsgauche.chiffre2.Text = chiffre1g
                calculsgauche.signe1.Text = "+"
            ElseIf operation = 2 Then
                ' For subtraction the larger number goes first, so the difference shown is never
                ' negative. Example: chiffre2d = 3 and chiffre1g = 5 give "5 - 3".
                If chiffre2d > chiffre1g Then
                    calculsgauche.chiffre1.Text = chiffre2d
                    calculsgauche.chiffre2.Text = chiffre1g
                Else
                    calculsgauche.chiffre1.Text = chiffre1g
                    calculsgauche.chiffre2.Text = chiffre2d
                End If
                calculsgauche.signe1.Text = "-"
            ElseIf operation = 3 Then
                ' Randomize reseeds from the timer. Because Rnd returns a value in [0, 1), Int(2 *
                ' Rnd() + 1) yields 1 or 2, so the order of the two factors is random.
                Randomize()
                mul = Int((2 * Rnd()) + 1)
                If mul = 1 Then
                    calculsgauche.chiffre1.Text = chiffre2d
                    calculsgauche.chiffre2.Text = chiffre1g
                Else
                    calculsgauche.chiffre1.Text = chiffre1g
                    calculsgauche.chiffre2.Text = chiffre2d
                End If
                calculsgauche.signe1.Text = "x"
            ElseIf operation = 4 Then
                ' Division also puts the larger number first, as with subtraction.
                If chiffre2d > chiffre1g Then
                    calculsgauche.chiffre1.Text = chiffre2d
                    calculsgauche.chiffre2.Text = chiffre1g
                Else
                    calculsgauche.chiffre1.Text = chiffre1g
                    calculsgauche.chiffre2.Text = chiffre2d
                End If
                calculsgauche.signe1.Text = ":"
            End If


            ' Row 2 is filled only when the second contact was found. It pairs chiffre3g with
            ' chiffre1d using the same ordering rules as row 1.
            If trd1 = 1 Then

                If operation = 1 Then
                    calculsgauche.chiffre3.Text = chiffre3g
                    calculsgauche.chiffre4.Text = chiffre1d
                    calculsgauche.signe2.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre3g > chiffre1d Then
                        calculsgauche.chiffre3.Text = chiffre3g
                        calculsgauche.chiffre4.Text = chiffre1d
                    Else
                        calculsgauche.chiffre3.Text = chiffre1d
                        calculsgauche.chiffre4.Text = chiffre3g
                    End If
                    calculsgauche.signe2.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculsgauche.chiffre3.Text = chiffre3g
                        calculsgauche.chiffre4.Text = chiffre1d
                    Else
                        calculsgauche.chiffre3.Text = chiffre1d
                        calculsgauche.chiffre4.Text = chiffre3g
                    End If
                    calculsgauche.signe2.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre3g > chiffre1d Then
                        calculsgauche.chiffre3.Text = chiffre3g
                        calculsgauche.chiffre4.Text = chiffre1d
                    Else
                        calculsgauche.chiffre3.Text = chiffre1d
                        calculsgauche.chiffre4.Text = chiffre3g
                    End If
                    calculsgauche.signe2.Text = ":"
                End If
            End If
            ' Row 3 pairs chiffre4b with chiffre1h under the same rules, and only when the contact
            ' above was found.
            If trh1 = 1 Then
                If operation = 1 Then
                    calculsgauche.chiffre5.Text = chiffre4b
                    calculsgauche.chiffre6.Text = chiffre1h
                    calculsgauche.signe3.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre4b > chiffre1h Then
                        calculsgauche.chiffre5.Text = chiffre4b
                        calculsgauche.chiffre6.Text = chiffre1h
                    Else
                        calculsgauche.chiffre5.Text = chiffre1h
                        calculsgauche.chiffre6.Text = chiffre4b
                    End If
                    calculsgauche.signe3.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculsgauche.chiffre5.Text = chiffre4b
                        calculsgauche.chiffre6.Text = chiffre1h
                    Else
                        calculsgauche.chiffre5.Text = chiffre1h
                        calculsgauche.chiffre6.Text = chiffre4b
                    End If
                    calculsgauche.signe3.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre4b > chiffre1h Then
                        calculsgauche.chiffre5.Text = chiffre4b
                        calculsgauche.chiffre6.Text = chiffre1h
                    Else
                        calculsgauche.chiffre5.Text = chiffre1h
                        calculsgauche.chiffre6.Text = chiffre4b
                    End If
                    calculsgauche.signe3.Text = ":"
                End If
            End If

            ' A missing contact shows "/" in its row and disables that row's result box. When both
            ' extra rows are missing, the total box is disabled too, leaving row 1 alone.
            If trd1 = 0 Then
                calculsgauche.chiffre3.Text = "/"
                calculsgauche.chiffre4.Text = "/"
                calculsgauche.resultat2.Text = "/"
                calculsgauche.resultat2.Enabled = False
            End If
            If trh1 = 0 Then
                calculsgauche.chiffre5.Text = "/"
                calculsgauche.chiffre6.Text = "/"
                calculsgauche.resultat3.Text = "/"
                calculsgauche.resultat3.Enabled = False
            End If
            If trd1 = 0 And trh1 = 0 Then
                calculsgauche.total.Text = "/"
                calculsgauche.total.Enabled = False
            End If
            ' When chiffremultiple is 1, each m label beside an operand gets nombrechiffre
            ' followed by " x", but only for rows that hold a real calculation. For example,
            ' nombrechiffre 3 gives "3 x".
            If chiffremultiple = 1 Then
                calculsgauche.m1.Text = nombrechiffre & " x"
                calculsgauche.m2.Text = nombrechiffre & " x"
                If trd1 = 1 Then
                    calculsgauche.m3.Text = nombrechiffre & " x"
                    calculsgauche.m4.Text = nombrechiffre & " x"
                End If
                If trh1 = 1 Then
                    calculsgauche.m5.Text = nombrechiffre & " x"
                    calculsgauche.m6.Text = nombrechiffre & " x"
                End If
            End If
        End If
        ' Second placement, tried only when the first found nothing: the piece snaps 30 pixels to
        ' the left of a placed odd-suffix piece. It mirrors placement 1, with this piece's d side
        ' meeting the neighbour's g side.
        If trg1 = 0 Then
            'recherche de l'endroit où l'on lâche le triangle à partir de la droite
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then
                            ' The board test is the same as in placement 1: only disabled
                            ' controls, and only drops above socle1's top minus one triangle
                            ' height.
                            If ctrl.Enabled = False And triangle26_4.Top < socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()

                                ' The tolerance is ±10 pixels around (ctrl.Left - 30, ctrl.Top).
                                ' Example: with ctrl at Left 100, Top 200, a drop at Left 75, Top
                                ' 195 snaps to Left 70, Top 200.
                                If triangle26_4.Top - ctrl.Top <= 10 And triangle26_4.Top - ctrl.Top >= -10 And triangle26_4.Left - (ctrl.Left - 30) <= 10 And triangle26_4.Left - (ctrl.Left - 30) >= -10 Then
                                    ' Colours 2 or 4 accept; any other value rejects the drop and
                                    ' the handler leaves at once.
                                    If couleur = 2 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()
                                        chiffre2g = chiffreg
                                        triangle26_4.Top = ctrl.Top
                                        triangle26_4.Left = ctrl.Left - 30
                                        triangle26_4.Enabled = False

                                        trg2 = 1 ''indiquer triangle gauche posé
                                        ' gauche is set to 1 only on this path, and nothing in
                                        ' this handler reads it.
                                        gauche = 1

                                    Else
                                        triangle26_4.Top = triangle26_1.Top
                                        triangle26_4.Left = triangle26_1.Left
                                        Exit Sub


                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' With the piece snapped, a placed odd-suffix piece exactly 30 pixels to its left has
            ' its d side checked, with colours 3 or 4 accepted. Its number becomes chiffre3d for
            ' row 2, paired with chiffre1g.
            If trg2 = 1 Then
                'recherche de l'endroit où l'on lâche le triangle à partir de la gauche
                For c = 1 To 61

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Example: a piece at Left 70, Top 200 matches a placed piece
                                    ' at Left 40, Top 200.
                                    If triangle26_4.Left - 30 = ctrl2.Left And triangle26_4.Top = ctrl2.Top Then

                                        If couleur = 3 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"

                                            chiffrage()
                                            chiffre3d = chiffred

                                            trd2 = 1 ''indiquer triangle gauche posé

                                        Else
                                            triangle26_4.Top = triangle26_1.Top
                                            triangle26_4.Left = triangle26_1.Left

                                            triangle26_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If


            ' A placed odd-suffix piece exactly 53 pixels above, in the same column, has its b
            ' side checked (colours 1 or 4). Its number becomes chiffre4b for row 3, paired with
            ' chiffre1h, the same pairing as in placement 1.
            If trg2 = 1 Then
                'parcours du panel pour trouver où l'on mets la pièce corrélatif
                For f = 1 To 61

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()

                                    If triangle26_4.Top - 53 = ctrl3.Top And triangle26_4.Left = ctrl3.Left Then

                                        If couleur = 1 Or couleur = 4 Then
                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb

                                            trh2 = 1

                                        Else
                                            triangle26_4.Top = triangle26_1.Top
                                            triangle26_4.Left = triangle26_1.Left

                                            triangle26_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' This is the same overlap guard as in placement 1. It also runs when placement 2
            ' found nothing, and then the piece still has its dropped coordinates, so only an
            ' exact match with an even-suffix piece triggers it.
            For h = 1 To 61

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    ' TRIANGLE EN BAS
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle26_4.Top = ctrl4.Top And triangle26_4.Left = ctrl4.Left And ctrl4.Name <> "triangle26_4" Then
                                    triangle26_4.Enabled = True
                                    triangle26_4.Top = triangle26_1.Top
                                    triangle26_4.Left = triangle26_1.Left
                                    triangle26_4.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The rows are built as in placement 1 but from the opposite sides: row 1 is chiffre2g
            ' with chiffre1d, row 2 is chiffre3d with chiffre1g, and row 3 is chiffre4b with
            ' chiffre1h.
            If trg2 = 1 Then
                Dim calculsdroit As New calculseul

                calculsdroit.Show()
                If operation = 1 Then
                    calculsdroit.chiffre1.Text = chiffre2g
                    calculsdroit.chiffre2.Text = chiffre1d
                    calculsdroit.signe1.Text = "+"
                ElseIf operation = 2 Then
                    ' Example: chiffre2g = 9 with chiffre1d = 8 gives "9 - 8", while chiffre2g = 7
                    ' would give "8 - 7".
                    If chiffre2g > chiffre1d Then
                        calculsdroit.chiffre1.Text = chiffre2g
                        calculsdroit.chiffre2.Text = chiffre1d
                    Else
                        calculsdroit.chiffre1.Text = chiffre1d
                        calculsdroit.chiffre2.Text = chiffre2g
                    End If
                    calculsdroit.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculsdroit.chiffre1.Text = chiffre2g
                        calculsdroit.chiffre2.Text = chiffre1d
                    Else
                        calculsdroit.chiffre1.Text = chiffre1d
                        calculsdroit.chiffre2.Text = chiffre2g
                    End If
                    calculsdroit.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2g > chiffre1d Then
                        calculsdroit.chiffre1.Text = chiffre2g
                        calculsdroit.chiffre2.Text = chiffre1d

                    Else
                        calculsdroit.chiffre1.Text = chiffre1d
                        calculsdroit.chiffre2.Text = chiffre2g

                    End If
                    calculsdroit.signe1.Text = ":"
                End If
                If trd2 = 1 Then
                    If operation = 1 Then
                        calculsdroit.chiffre3.Text = chiffre3d
                        calculsdroit.chiffre4.Text = chiffre1g
                        calculsdroit.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculsdroit.chiffre3.Text = chiffre3d
                            calculsdroit.chiffre4.Text = chiffre1g
                        Else
                            calculsdroit.chiffre3.Text = chiffre1g
                            calculsdroit.chiffre4.Text = chiffre3d
                        End If
                        calculsdroit.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculsdroit.chiffre3.Text = chiffre3d
                            calculsdroit.chiffre4.Text = chiffre1g
                        Else
                            calculsdroit.chiffre3.Text = chiffre1g
                            calculsdroit.chiffre4.Text = chiffre3d
                        End If
                        calculsdroit.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculsdroit.chiffre3.Text = chiffre3d
                            calculsdroit.chiffre4.Text = chiffre1g
                        Else
                            calculsdroit.chiffre3.Text = chiffre1g
                            calculsdroit.chiffre4.Text = chiffre3d
                        End If
                        calculsdroit.signe2.Text = ":"
                    End If
                End If
                If trh2 = 1 Then
                    If operation = 1 Then
                        calculsdroit.chiffre5.Text = chiffre4b
                        calculsdroit.chiffre6.Text = chiffre1h
                        calculsdroit.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4b > chiffre1h Then
                            calculsdroit.chiffre5.Text = chiffre4b
                            calculsdroit.chiffre6.Text = chiffre1h
                        Else
                            calculsdroit.chiffre5.Text = chiffre1h
                            calculsdroit.chiffre6.Text = chiffre4b
                        End If
                        calculsdroit.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculsdroit.chiffre5.Text = chiffre4b
                            calculsdroit.chiffre6.Text = chiffre1h
                        Else
                            calculsdroit.chiffre5.Text = chiffre1h
                            calculsdroit.chiffre6.Text = chiffre4b
                        End If
                        calculsdroit.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4b > chiffre1h Then
                            calculsdroit.chiffre5.Text = chiffre4b
                            calculsdroit.chiffre6.Text = chiffre1h
                        Else
                            calculsdroit.chiffre5.Text = chiffre1h
                            calculsdroit.chiffre6.Text = chiffre4b
                        End If
                        calculsdroit.signe3.Text = ":"
                    End If
                End If

                ' As for the first form, a missing contact shows "/" and disables that row's
                ' result box, and the total box is disabled when both extra rows are missing.
                If trd2 = 0 Then
                    calculsdroit.chiffre3.Text = "/"
                    calculsdroit.chiffre4.Text = "/"
                    calculsdroit.resultat2.Text = "/"
                    calculsdroit.resultat2.Enabled = False
                End If
                If trh2 = 0 Then
                    calculsdroit.chiffre5.Text = "/"
                    calculsdroit.chiffre6.Text = "/"
                    calculsdroit.resultat3.Text = "/"
                    calculsdroit.resultat3.Enabled = False
                End If
                If trd2 = 0 And trh2 = 0 Then
                    calculsdroit.total.Text = "/"
                    calculsdroit.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculsdroit.m1.Text = nombrechiffre & " x"
                    calculsdroit.m2.Text = nombrechiffre & " x"
                    If trd2 = 1 Then
                        calculsdroit.m3.Text = nombrechiffre & " x"
                        calculsdroit.m4.Text = nombrechiffre & " x"
                    End If
                    If trh2 = 1 Then
                        calculsdroit.m5.Text = nombrechiffre & " x"
                        calculsdroit.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' Third placement, tried only when neither side placement succeeded: the piece snaps 53
        ' pixels below a placed odd-suffix piece in the same column, with its h side meeting that
        ' piece's b side.
        If trg1 = 0 And trg2 = 0 Then

            'recherche de l'endroit où l'on lâche le triangle à partir de la gauche
            For a = 1 To 61

                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls
                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle26_4.Top < socle1.Top - triangle1_1.Height Then
                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()
                                ' The slot is (ctrl.Left, ctrl.Top + 53), with ±10 pixels of
                                ' tolerance. Example: with ctrl at Left 100, Top 200, a drop at
                                ' Left 104, Top 250 gives a vertical offset of -3 and a horizontal
                                ' one of 4, so the piece snaps to Left 100, Top 253.
                                If triangle26_4.Top - ctrl.Top - 53 <= 10 And triangle26_4.Top - ctrl.Top - 53 >= -10 And triangle26_4.Left - ctrl.Left <= 10 And triangle26_4.Left - ctrl.Left >= -10 Then

                                    ' Colours 1 or 4 accept, and the number read from chiffreb
                                    ' becomes chiffre2b for row 1, paired with chiffre1h. A
                                    ' mismatch returns the piece and leaves.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        triangle26_4.Top = ctrl.Top + 53
                                        triangle26_4.Left = ctrl.Left
                                        triangle26_4.Enabled = False

                                        ' trg3 gates the two contact searches and the form built
                                        ' below.
                                        trg3 = 1 ''indiquer triangle haut posé

                                    Else
                                        triangle26_4.Top = triangle26_1.Top
                                        triangle26_4.Left = triangle26_1.Left

                                        Exit Sub
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            Next


            ' After the snap, a placed odd-suffix piece exactly 30 pixels to the left gives its d
            ' side (colours 3 or 4) as chiffre3d for row 2, paired with chiffre1g.
            If trg3 = 1 Then
                'recherche de l'endroit où l'on lâche le triangle à partir de la gauche
                For c = 1 To 61

                    For d = 1 To 5 Step 2
                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls
                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()
                                    If triangle26_4.Left - 30 = ctrl2.Left And triangle26_4.Top = ctrl2.Top Then
                                        If couleur = 3 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else
                                            triangle26_4.Top = triangle26_1.Top
                                            triangle26_4.Left = triangle26_1.Left

                                            triangle26_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If

                        Next
                    Next
                Next
            End If


            ' A placed odd-suffix piece exactly 30 pixels to the right gives its g side (colours 2
            ' or 4) as chiffre4g for row 3, paired with chiffre1d.
            If trg3 = 1 Then
                'parcours du panel pour trouver où l'on mets la pièce corrélatif
                For f = 1 To 61

                    For g = 1 To 5 Step 2
                        triangle3 = "triangle" & f & "_" & g

                        For Each ctrl3 In Panel1.Controls
                            If ctrl3.Name = triangle3 Then
                                If ctrl3.Enabled = False Then
                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()
                                    ' Example: a piece at Left 100, Top 253 matches a placed piece
                                    ' at Left 130, Top 253.
                                    If triangle26_4.Left + 30 = ctrl3.Left And triangle26_4.Top = ctrl3.Top Then
                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else
                                            triangle26_4.Top = triangle26_1.Top
                                            triangle26_4.Left = triangle26_1.Left

                                            triangle26_4.Enabled = True
                                            Exit Sub
                                        End If
                                    End If
                                End If
                            End If
                        Next
                    Next
                Next
            End If


            ' This is the same overlap guard, and it runs before the form for this placement is
            ' built.
            For h = 1 To 61

                For i = 2 To 6 Step 2
                    triangle4 = "triangle" & h & "_" & i
                    ' TRIANGLE EN BAS
                    For Each ctrl4 In Panel1.Controls
                        If ctrl4.Name = triangle4 Then
                            If ctrl4.Enabled = False Then

                                If triangle26_4.Top = ctrl4.Top And triangle26_4.Left = ctrl4.Left And ctrl4.Name <> "triangle26_4" Then
                                    triangle26_4.Enabled = True
                                    triangle26_4.Top = triangle26_1.Top
                                    triangle26_4.Left = triangle26_1.Left
                                    triangle26_4.Enabled = True
                                    Exit Sub

                                End If
                            End If
                        End If
                    Next
                Next
            Next
            ' The rows are chiffre2b with chiffre1h, chiffre3d with chiffre1g, and chiffre4g with
            ' chiffre1d. Each follows the same operand order rules for the four operations.
            If trg3 = 1 Then
                Dim calculshaut As New calculseul

                calculshaut.Show()
                If operation = 1 Then
                    calculshaut.chiffre1.Text = chiffre2b
                    calculshaut.chiffre2.Text = chiffre1h
                    calculshaut.signe1.Text = "+"
                ElseIf operation = 2 Then
                    If chiffre2b > chiffre1h Then
                        calculshaut.chiffre1.Text = chiffre2b
                        calculshaut.chiffre2.Text = chiffre1h
                    Else
                        calculshaut.chiffre1.Text = chiffre1h
                        calculshaut.chiffre2.Text = chiffre2b
                    End If
                    calculshaut.signe1.Text = "-"
                ElseIf operation = 3 Then
                    Randomize()
                    mul = Int((2 * Rnd()) + 1)
                    If mul = 1 Then
                        calculshaut.chiffre1.Text = chiffre2b
                        calculshaut.chiffre2.Text = chiffre1h
                    Else
                        calculshaut.chiffre1.Text = chiffre1h
                        calculshaut.chiffre2.Text = chiffre2b
                    End If
                    calculshaut.signe1.Text = "x"
                ElseIf operation = 4 Then
                    If chiffre2b > chiffre1h Then
                        calculshaut.chiffre1.Text = chiffre2b
                        calculshaut.chiffre2.Text = chiffre1h
                    Else
                        calculshaut.chiffre1.Text = chiffre1h
                        calculshaut.chiffre2.Text = chiffre2b
                    End If
                    calculshaut.signe1.Text = ":"
                End If
                If trd3 = 1 Then
                    If operation = 1 Then
                        calculshaut.chiffre3.Text = chiffre3d
                        calculshaut.chiffre4.Text = chiffre1g
                        calculshaut.signe2.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre3d > chiffre1g Then
                            calculshaut.chiffre3.Text = chiffre3d
                            calculshaut.chiffre4.Text = chiffre1g
                        Else
                            calculshaut.chiffre3.Text = chiffre1g
                            calculshaut.chiffre4.Text = chiffre3d
                        End If
                        calculshaut.signe2.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculshaut.chiffre3.Text = chiffre3d
                            calculshaut.chiffre4.Text = chiffre1g
                        Else
                            calculshaut.chiffre3.Text = chiffre1g
                            calculshaut.chiffre4.Text = chiffre3d
                        End If
                        calculshaut.signe2.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre3d > chiffre1g Then
                            calculshaut.chiffre3.Text = chiffre3d
                            calculshaut.chiffre4.Text = chiffre1g
                        Else
                            calculshaut.chiffre3.Text = chiffre1g
                            calculshaut.chiffre4.Text = chiffre3d
                        End If
                        calculshaut.signe2.Text = ":"
                    End If
                End If
                If trh3 = 1 Then
                    If operation = 1 Then
                        calculshaut.chiffre5.Text = chiffre4g
                        calculshaut.chiffre6.Text = chiffre1d
                        calculshaut.signe3.Text = "+"
                    ElseIf operation = 2 Then
                        If chiffre4g > chiffre1d Then
                            calculshaut.chiffre5.Text = chiffre4g
                            calculshaut.chiffre6.Text = chiffre1d
                        Else
                            calculshaut.chiffre5.Text = chiffre1d
                            calculshaut.chiffre6.Text = chiffre4g
                        End If
                        calculshaut.signe3.Text = "-"
                    ElseIf operation = 3 Then
                        Randomize()
                        mul = Int((2 * Rnd()) + 1)
                        If mul = 1 Then
                            calculshaut.chiffre5.Text = chiffre4g
                            calculshaut.chiffre6.Text = chiffre1d
                        Else
                            calculshaut.chiffre5.Text = chiffre1d
                            calculshaut.chiffre6.Text = chiffre4g
                        End If
                        calculshaut.signe3.Text = "x"
                    ElseIf operation = 4 Then
                        If chiffre4g > chiffre1d Then
                            calculshaut.chiffre5.Text = chiffre4g
                            calculshaut.chiffre6.Text = chiffre1d
                        Else
                            calculshaut.chiffre5.Text = chiffre1d
                            calculshaut.chiffre6.Text = chiffre4g
                        End If
                        calculshaut.signe3.Text = ":"
                    End If
                End If

                ' Missing contacts again show "/" and disable their result box, and the total box
                ' is disabled when neither extra contact was found.
                If trd3 = 0 Then
                    calculshaut.chiffre3.Text = "/"
                    calculshaut.chiffre4.Text = "/"
                    calculshaut.resultat2.Text = "/"
                    calculshaut.resultat2.Enabled = False
                End If
                If trh3 = 0 Then
                    calculshaut.chiffre5.Text = "/"
                    calculshaut.chiffre6.Text = "/"
                    calculshaut.resultat3.Text = "/"
                    calculshaut.resultat3.Enabled = False
                End If
                If trd3 = 0 And trh3 = 0 Then
                    calculshaut.total.Text = "/"
                    calculshaut.total.Enabled = False
                End If
                If chiffremultiple = 1 Then
                    calculshaut.m1.Text = nombrechiffre & " x"
                    calculshaut.m2.Text = nombrechiffre & " x"
                    If trd3 = 1 Then
                        calculshaut.m3.Text = nombrechiffre & " x"
                        calculshaut.m4.Text = nombrechiffre & " x"
                    End If
                    If trh3 = 1 Then
                        calculshaut.m5.Text = nombrechiffre & " x"
                        calculshaut.m6.Text = nombrechiffre & " x"
                    End If
                End If
            End If
        End If
        ' No placement succeeded here, for example after a drop below the socle1 line or far from
        ' every placed piece, so the piece returns to triangle26_1's position. This path never
        ' changes Enabled, because the piece is only disabled together with setting a trg flag.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then
            triangle26_4.Top = triangle26_1.Top
            triangle26_4.Left = triangle26_1.Left
        End If
        ' Each accepted drop adds exactly one to compteurtriangle, whichever placement succeeded,
        ' and compteur shows the new count. Rejected drops leave earlier through Exit Sub and
        ' never reach this point.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then
            compteurtriangle += 1
            compteur.Text = compteurtriangle
        End If
    End Sub

End Class
