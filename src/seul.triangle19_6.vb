' Handles the release of the triangle19_6 piece on the seul form. A right-button release swaps it
' for triangle19_1; any other release tries to seat it against a piece already on the board in
' Panel1. Three placements are tried in turn: to the right of a target, to its left, then below
' it. Each is gated by a colour code that couleur_triangle leaves in couleur for the target's
' touching edge, and once the piece is seated its other two edges are checked against neighbours
' at exact offsets. Success opens a calculseul form with one arithmetic row per touching edge and
' raises the piece counter; a colour clash or an overlap sends the piece back to triangle19_1's
' position.
Imports AxTransPicture

Partial Public Class seul
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Apart from the right-button swap, every release ends with the piece either seated and
    ''' disabled, or moved back onto triangle19_1's Top and Left. The handler works through
    ''' form-level fields that couleur_triangle and chiffrage also read or write, so each of those
    ''' calls must come after the field that feeds it (couleur1 or chiffre) has been assigned.
    ''' </summary>
    Private Sub triangle19_6_MouseUpEvent(sender As Object, e As __TransPictureCtl_MouseUpEvent) Handles triangle19_6.MouseUpEvent

        ' The right button swaps this piece for triangle19_1 by visibility. The drop checks below do
        ' not run on triangle19_6 afterwards.
        If e.button = 2 Then

            ' Exit Sub here also skips the _mouseDown reset below, so a right-button release
            ' leaves that flag as it was.
            Me.triangle19_6.Visible = False
            Me.triangle19_1.Visible = True
            Me.triangle19_1.BringToFront()
            Exit Sub

        End If

        If e.button = 1 Then

            ' Only button 1 clears _mouseDown. A release with any other button value except 2
            ' still runs every drop check below, with the flag unchanged.
            _mouseDown = False

        End If

        ' trg1, trg2 and trg3 record which of the three placements seated the piece. trdN and trhN
        ' record whether that placement's second and third edges found a neighbour. All are zeroed
        ' on every release, so results from an earlier release cannot fill rows of the form built
        ' now.
        trg1 = 0
        trd1 = 0
        trh1 = 0

        trg2 = 0
        trd2 = 0
        trh2 = 0

        trg3 = 0
        trd3 = 0
        trh3 = 0

        ' These are this piece's own edge values, paired against neighbour values in the form
        ' rows: chiffre1g faces the target in the first placement, chiffre1d faces it in the
        ' second, and chiffre1h faces it in the third.
        chiffre1g = 9
        chiffre1d = 2
        chiffre1h = 2

        ' a runs 1 to 61 and b takes 1, 3 and 5, giving 183 names. Each name is found by walking
        ' all of Panel1.Controls, so only odd-suffixed pieces can serve as targets.
        For a = 1 To 61
            For b = 1 To 5 Step 2

                triangle = "triangle" & a & "_" & b
                For Each ctrl In Panel1.Controls

                    If ctrl.Name = triangle Then

                        ' A disabled control counts as a piece already on the board. The height
                        ' test only allows a drop whose Top is above socle1 by at least one
                        ' triangle1_1 height; for example, with socle1.Top 500 and a height of 53
                        ' the piece needs Top below 447.
                        If ctrl.Enabled = False And triangle19_6.Top < Me.socle1.Top - triangle1_1.Height Then

                            ' Mid from character 9 drops the eight letters of "triangle", so
                            ' "triangle19_1" yields the key "coul19_1d". The d key is the one read
                            ' for the target edge that faces a piece placed 30 pixels to its
                            ' right.
                            couleur1 = "coul" & Mid(triangle, 9, 12) & "d"
                            ' The colour is looked up for every disabled control, even one far
                            ' from the piece, before the distance test.
                            couleur_triangle()


                            ' Snap window of ±10 pixels around the spot 30 to the right of the
                            ' target. With the target at Left 100 and Top 200, a piece at Left 135
                            ' and Top 195 gives offsets 5 and −5 and is accepted.
                            If triangle19_6.Top - ctrl.Top <= 10 And triangle19_6.Top - ctrl.Top >= -10 And triangle19_6.Left - (ctrl.Left + 30) <= 10 And triangle19_6.Left - (ctrl.Left + 30) >= -10 Then


                                ' Only codes 2 or 4 accept this edge. Any other code on a target
                                ' inside the window sends the piece back and ends the release, so
                                ' the left and below placements are never tried.
                                If couleur = 2 Or couleur = 4 Then

                                    ' chiffrage is handed the same key through chiffre, and its
                                    ' value is read back from chiffred.
                                    chiffre = "coul" & Mid(triangle, 9, 12) & "d"
                                    chiffrage()

                                    chiffre2d = chiffred
                                    ' Snapping puts the piece on exact offsets from the target.
                                    ' The later neighbour tests use strict equality and depend on
                                    ' this.
                                    triangle19_6.Top = ctrl.Top
                                    triangle19_6.Left = ctrl.Left + 30
                                    ' Disabling the piece puts it in the same state these scans
                                    ' treat as a piece on the board.
                                    triangle19_6.Enabled = False
                                    trg1 = 1

                                Else

                                    ' A colour clash sends the piece back to triangle19_1's
                                    ' position; no form opens and the counter is not raised.
                                    triangle19_6.Top = Me.triangle19_1.Top
                                    triangle19_6.Left = Me.triangle19_1.Left
                                    Exit Sub

                                End If

                            End If

                        End If

                    End If

                Next

            Next

        Next

        ' Second edge of the first placement: a placed piece exactly 30 pixels further right, on
        ' the same Top, whose g key is read.
        If trg1 = 1 Then

            For c = 1 To 61
                For d = 1 To 5 Step 2

                    triangle2 = "triangle" & c & "_" & d
                    For Each ctrl2 In Panel1.Controls

                        If ctrl2.Name = triangle2 Then

                            If ctrl2.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle2, 9, 12) & "g"
                                couleur_triangle()

                                ' Example: a piece seated at Left 130 and Top 200 matches a
                                ' neighbour at exactly Left 160 and Top 200. A neighbour at 161 is
                                ' ignored, because there is no tolerance here.
                                If triangle19_6.Left + 30 = ctrl2.Left And triangle19_6.Top = ctrl2.Top Then

                                    ' The g edge accepts codes 1 or 4, just as the d edge accepts
                                    ' 2 or 4.
                                    If couleur = 1 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle2, 9, 12) & "g"
                                        chiffrage()


                                        ' chiffre3g is later paired with this piece's chiffre1d in
                                        ' row two of the form.
                                        chiffre3g = chiffreg
                                        trd1 = 1


                                    Else

                                        ' The piece was disabled when it snapped, so it is
                                        ' re-enabled as it returns. trg1 stays 1, but Exit Sub
                                        ' skips the form and the counter.
                                        triangle19_6.Top = Me.triangle19_1.Top
                                        triangle19_6.Left = Me.triangle19_1.Left

                                        Me.triangle19_6.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next


                Next
            Next

        End If

        ' Third edge: a placed piece exactly 53 pixels above, at the same Left, whose b key is
        ' read and which accepts codes 3 or 4.
        If trg1 = 1 Then

            For f = 1 To 61
                For g = 1 To 5 Step 2

                    triangle3 = "triangle" & f & "_" & g
                    For Each ctrl3 In Panel1.Controls

                        If ctrl3.Name = triangle3 Then

                            If ctrl3.Enabled = False Then

                                couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                couleur_triangle()


                                ' Example: with the piece at Top 253 and Left 130, only a placed
                                ' piece at Top 200 and Left 130 matches.
                                If triangle19_6.Top - 53 = ctrl3.Top And triangle19_6.Left = ctrl3.Left Then


                                    If couleur = 3 Or couleur = 4 Then


                                        chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                        chiffrage()
                                        ' chiffre4b feeds row three, paired with chiffre1h.
                                        chiffre4b = chiffreb
                                        trh1 = 1


                                    Else

                                        triangle19_6.Top = Me.triangle19_1.Top
                                        triangle19_6.Left = Me.triangle19_1.Left

                                        Me.triangle19_6.Enabled = True
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next
            Next

        End If

        ' Overlap check over the even-suffixed pieces (2, 4, 6). This runs even when the first
        ' placement failed.
        For h = 1 To 61
            For i = 2 To 6 Step 2

                triangle4 = "triangle" & h & "_" & i
                For Each ctrl4 In Panel1.Controls

                    If ctrl4.Name = triangle4 Then

                        If ctrl4.Enabled = False Then

                            ' The name test keeps the piece from matching itself, since
                            ' triangle19_6 is in the even set. An exact Top and Left match with
                            ' any other disabled even piece counts as landing on it, and the piece
                            ' is sent back.
                            If triangle19_6.Top = ctrl4.Top And triangle19_6.Left = ctrl4.Left And ctrl4.Name <> "triangle19_6" Then

                                triangle19_6.Enabled = True
                                triangle19_6.Top = Me.triangle19_1.Top
                                triangle19_6.Left = Me.triangle19_1.Left
                                Me.triangle19_6.Enabled = True
                                Exit Sub


                            End If

                        End If

                    End If

                Next

            Next
        Next

        ' A new calculseul instance is created and shown on each successful release. Rows are
        ' filled after Show, and Timer2 and valide are set before the rows.
        If trg1 = 1 Then

            Dim calculseul1 As New calculseul

            calculseul1.Show()
            Me.Timer2.Enabled = True
            Me.valide.Text = "1"

            ' operation selects the sign: 1 is "+", 2 is "-", 3 is "x" and 4 is ":". Row one
            ' always pairs the target's number chiffre2d with this piece's chiffre1g.
            If operation = 1 Then

                calculseul1.chiffre1.Text = chiffre2d
                calculseul1.chiffre2.Text = chiffre1g
                calculseul1.signe1.Text = "+"

            ElseIf operation = 2 Then

                ' The value that compares greater goes first. On a tie the Else branch puts
                ' chiffre1g first. For example, chiffre2d 4 against chiffre1g 9 shows "9 - 4".
                If chiffre2d > chiffre1g Then

                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g

                Else

                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d

                End If

                calculseul1.signe1.Text = "-"

            ElseIf operation = 3 Then

                ' Randomize reseeds Rnd, which returns a value in [0,1). Doubled and shifted it
                ' lies in [1,3), so Int gives 1 or 2 and the operand order is a coin toss.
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

                ' Division orders its operands like subtraction, with the greater value first.
                If chiffre2d > chiffre1g Then

                    calculseul1.chiffre1.Text = chiffre2d
                    calculseul1.chiffre2.Text = chiffre1g

                Else

                    calculseul1.chiffre1.Text = chiffre1g
                    calculseul1.chiffre2.Text = chiffre2d

                End If

                calculseul1.signe1.Text = ":"

            End If

            ' Row two pairs the right neighbour's chiffre3g with this piece's chiffre1d, using the
            ' same operand rules as row one.
            If trd1 = 1 Then

                If operation = 1 Then

                    calculseul1.chiffre3.Text = chiffre3g
                    calculseul1.chiffre4.Text = chiffre1d
                    calculseul1.signe2.Text = "+"

                ElseIf operation = 2 Then

                    ' Tie goes to the Else branch, which shows chiffre1d first.
                    If chiffre3g > chiffre1d Then

                        calculseul1.chiffre3.Text = chiffre3g
                        calculseul1.chiffre4.Text = chiffre1d

                    Else

                        calculseul1.chiffre3.Text = chiffre1d
                        calculseul1.chiffre4.Text = chiffre3g

                    End If

                    calculseul1.signe2.Text = "-"

                ElseIf operation = 3 Then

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

            ' Row three pairs the upper neighbour's chiffre4b with chiffre1h.
            If trh1 = 1 Then


                If operation = 1 Then

                    calculseul1.chiffre5.Text = chiffre4b
                    calculseul1.chiffre6.Text = chiffre1h
                    calculseul1.signe3.Text = "+"

                ElseIf operation = 2 Then

                    ' Greater value first; on a tie chiffre1h leads.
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

            ' A row with no neighbour is filled with "/" and its result box is disabled, so only
            ' touching edges can be answered.
            If trd1 = 0 Then

                calculseul1.chiffre3.Text = "/"
                calculseul1.chiffre4.Text = "/"
                calculseul1.resultat2.Text = "/"
                calculseul1.resultat2.Enabled = False

            End If

            If trh1 = 0 Then

                calculseul1.chiffre5.Text = "/"
                calculseul1.chiffre6.Text = "/"
                calculseul1.resultat3.Text = "/"
                calculseul1.resultat3.Enabled = False

            End If

            ' With neither extra row in use, the total box is also marked "/" and disabled.
            If trd1 = 0 And trh1 = 0 Then

                calculseul1.total.Text = "/"
                calculseul1.total.Enabled = False

            End If
            ' When chiffremultiple is 1, every row in use gets the nombrechiffre prefix; unused
            ' rows keep their labels.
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

        ' Second placement, tried only if nothing seated to the right: the piece goes 30 pixels to
        ' the left of a target, and the target's g key is read.
        If trg1 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2

                    triangle = "triangle" & a & "_" & b
                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then


                            ' The same socle1 height limit applies as in the first placement.
                            If ctrl.Enabled = False And triangle19_6.Top < Me.socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "g"
                                couleur_triangle()


                                ' Example: with the target at Left 100, the window centres on Left
                                ' 70, so a piece at Left 62 (offset −8) is accepted.
                                If triangle19_6.Top - ctrl.Top <= 10 And triangle19_6.Top - ctrl.Top >= -10 And triangle19_6.Left - (ctrl.Left - 30) <= 10 And triangle19_6.Left - (ctrl.Left - 30) >= -10 Then

                                    ' Codes 1 or 4 accept the g edge. A mismatch inside the window
                                    ' ends the release, and the below placement is skipped.
                                    If couleur = 1 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "g"
                                        chiffrage()

                                        ' chiffre2g is later paired with chiffre1d. gauche is set
                                        ' only by this placement.
                                        chiffre2g = chiffreg
                                        triangle19_6.Top = ctrl.Top
                                        triangle19_6.Left = ctrl.Left - 30
                                        triangle19_6.Enabled = False
                                        trg2 = 1
                                        gauche = 1

                                    Else

                                        ' The piece has not been disabled on this path, so only
                                        ' its position is restored.
                                        triangle19_6.Top = Me.triangle19_1.Top
                                        triangle19_6.Left = Me.triangle19_1.Left

                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next
            Next

            ' The other side of a left-seated piece is checked for a neighbour exactly 30 pixels
            ' further left, using its d key.
            If trg2 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d
                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Example: with the piece seated at Left 70, only a placed
                                    ' piece at exactly Left 40 and the same Top matches.
                                    If triangle19_6.Left - 30 = ctrl2.Left And triangle19_6.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()


                                            ' chiffre3d meets this piece's chiffre1g in row two.
                                            chiffre3d = chiffred
                                            trd2 = 1

                                        Else

                                            triangle19_6.Top = Me.triangle19_1.Top
                                            triangle19_6.Left = Me.triangle19_1.Left
                                            ' Re-enabled because the snap above disabled the
                                            ' piece.
                                            Me.triangle19_6.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next


                    Next
                Next

            End If

            ' The upper edge is checked exactly as in the first placement and writes the same
            ' chiffre4b field.
            If trg2 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "b"
                                    couleur_triangle()


                                    If triangle19_6.Top - 53 = ctrl3.Top And triangle19_6.Left = ctrl3.Left Then


                                        If couleur = 3 Or couleur = 4 Then


                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "b"
                                            chiffrage()
                                            chiffre4b = chiffreb
                                            trh2 = 1


                                        Else

                                            triangle19_6.Top = Me.triangle19_1.Top
                                            triangle19_6.Left = Me.triangle19_1.Left

                                            Me.triangle19_6.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next
                Next

            End If

            ' Overlap check after the left placement, using the same even-suffix rule and
            ' self-exclusion as before.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle19_6.Top = ctrl4.Top And triangle19_6.Left = ctrl4.Left And ctrl4.Name <> "triangle19_6" Then

                                    triangle19_6.Enabled = True
                                    triangle19_6.Top = Me.triangle19_1.Top
                                    triangle19_6.Left = Me.triangle19_1.Left
                                    Me.triangle19_6.Enabled = True
                                    Exit Sub


                                End If

                            End If

                        End If

                    Next

                Next
            Next

            ' The form rows for a left placement pair chiffre2g with chiffre1d, chiffre3d with
            ' chiffre1g, and chiffre4b with chiffre1h.
            If trg2 = 1 Then

                Dim calculseul2 As New calculseul

                calculseul2.Show()
                Me.Timer2.Enabled = True
                Me.valide.Text = "1"

                If operation = 1 Then

                    calculseul2.chiffre1.Text = chiffre2g
                    calculseul2.chiffre2.Text = chiffre1d
                    calculseul2.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Greater first; a tie shows chiffre1d first.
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


                ' Row two appears only when a neighbour sat 30 pixels further left.
                If trd2 = 1 Then

                    If operation = 1 Then

                        calculseul2.chiffre3.Text = chiffre3d
                        calculseul2.chiffre4.Text = chiffre1g
                        calculseul2.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        ' Greater first; a tie puts chiffre1g first.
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

                ' Row three appears only when a piece sat exactly 53 pixels above.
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

                ' Unused rows are marked "/" and their result boxes disabled, as in the first
                ' placement.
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

                ' The total is disabled only when both extra rows are unused.
                If trd2 = 0 And trh2 = 0 Then

                    calculseul2.total.Text = "/"
                    calculseul2.total.Enabled = False

                End If

                ' The same prefix rule applies: the first row always gets it, and the others only
                ' when in use.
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

        ' Third placement, tried only when neither side placement seated the piece: it goes 53
        ' pixels below a target, and the target's b key is read.
        If trg1 = 0 And trg2 = 0 Then

            For a = 1 To 61
                For b = 1 To 5 Step 2
                    triangle = "triangle" & a & "_" & b

                    For Each ctrl In Panel1.Controls

                        If ctrl.Name = triangle Then

                            If ctrl.Enabled = False And triangle19_6.Top < Me.socle1.Top - triangle1_1.Height Then

                                couleur1 = "coul" & Mid(triangle, 9, 12) & "b"
                                couleur_triangle()

                                ' Example: with the target at Top 200 and Left 100, a piece at Top
                                ' 260 and Left 95 gives offsets 7 and −5 and is accepted.
                                If triangle19_6.Top - ctrl.Top - 53 <= 10 And triangle19_6.Top - ctrl.Top - 53 >= -10 And triangle19_6.Left - ctrl.Left <= 10 And triangle19_6.Left - ctrl.Left >= -10 Then

                                    ' Codes 3 or 4 accept the b edge; any other code ends the
                                    ' release with the piece sent back.
                                    If couleur = 3 Or couleur = 4 Then

                                        chiffre = "coul" & Mid(triangle, 9, 12) & "b"
                                        chiffrage()
                                        chiffre2b = chiffreb
                                        ' The piece snaps exactly 53 below the target, at the same
                                        ' Left.
                                        triangle19_6.Top = ctrl.Top + 53
                                        triangle19_6.Left = ctrl.Left
                                        triangle19_6.Enabled = False
                                        trg3 = 1

                                    Else

                                        triangle19_6.Top = Me.triangle19_1.Top
                                        triangle19_6.Left = Me.triangle19_1.Left
                                        Exit Sub

                                    End If

                                End If

                            End If

                        End If

                    Next

                Next
            Next

            ' Once the piece is seated below, its left side is checked for a neighbour 30 pixels
            ' left, using that neighbour's d key and recording the result in trd3.
            If trg3 = 1 Then

                For c = 1 To 61
                    For d = 1 To 5 Step 2

                        triangle2 = "triangle" & c & "_" & d

                        For Each ctrl2 In Panel1.Controls

                            If ctrl2.Name = triangle2 Then

                                If ctrl2.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle2, 9, 12) & "d"
                                    couleur_triangle()

                                    ' Example: with the piece at Left 100, a match needs a placed
                                    ' piece at exactly Left 70 and the same Top.
                                    If triangle19_6.Left - 30 = ctrl2.Left And triangle19_6.Top = ctrl2.Top Then

                                        If couleur = 2 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle2, 9, 12) & "d"
                                            chiffrage()
                                            chiffre3d = chiffred
                                            trd3 = 1

                                        Else

                                            triangle19_6.Top = Me.triangle19_1.Top
                                            triangle19_6.Left = Me.triangle19_1.Left
                                            Me.triangle19_6.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next
                Next

            End If

            ' The right side is checked for a neighbour 30 pixels right, using its g key. The
            ' result is recorded in trh3 and chiffre4g, so in this placement the third row is a
            ' side edge.
            If trg3 = 1 Then

                For f = 1 To 61
                    For g = 1 To 5 Step 2

                        triangle3 = "triangle" & f & "_" & g
                        For Each ctrl3 In Panel1.Controls

                            If ctrl3.Name = triangle3 Then

                                If ctrl3.Enabled = False Then

                                    couleur1 = "coul" & Mid(triangle3, 9, 12) & "g"
                                    couleur_triangle()

                                    ' Example: with the piece at Left 100, a match needs a placed
                                    ' piece at exactly Left 130 and the same Top.
                                    If triangle19_6.Left + 30 = ctrl3.Left And triangle19_6.Top = ctrl3.Top Then

                                        If couleur = 1 Or couleur = 4 Then

                                            chiffre = "coul" & Mid(triangle3, 9, 12) & "g"
                                            chiffrage()
                                            chiffre4g = chiffreg
                                            trh3 = 1

                                        Else

                                            triangle19_6.Top = Me.triangle19_1.Top
                                            triangle19_6.Left = Me.triangle19_1.Left
                                            Me.triangle19_6.Enabled = True
                                            Exit Sub

                                        End If

                                    End If

                                End If

                            End If

                        Next

                    Next
                Next

            End If

            ' Overlap check after the below placement, identical to the earlier two.
            For h = 1 To 61
                For i = 2 To 6 Step 2

                    triangle4 = "triangle" & h & "_" & i
                    For Each ctrl4 In Panel1.Controls

                        If ctrl4.Name = triangle4 Then

                            If ctrl4.Enabled = False Then

                                If triangle19_6.Top = ctrl4.Top And triangle19_6.Left = ctrl4.Left And ctrl4.Name <> "triangle19_6" Then

                                    triangle19_6.Enabled = True
                                    triangle19_6.Top = Me.triangle19_1.Top
                                    triangle19_6.Left = Me.triangle19_1.Left
                                    Me.triangle19_6.Enabled = True
                                    Exit Sub

                                End If

                            End If

                        End If

                    Next


                Next
            Next

            ' The rows for a below placement pair chiffre2b with chiffre1h, chiffre3d with
            ' chiffre1g, and chiffre4g with chiffre1d.
            If trg3 = 1 Then

                Dim calculseul3 As New calculseul

                calculseul3.Show()
                Me.Timer2.Enabled = True
                Me.valide.Text = "1"

                If operation = 1 Then

                    calculseul3.chiffre1.Text = chiffre2b
                    calculseul3.chiffre2.Text = chiffre1h
                    calculseul3.signe1.Text = "+"

                ElseIf operation = 2 Then

                    ' Greater first; a tie shows chiffre1h first.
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


                If trd3 = 1 Then

                    If operation = 1 Then

                        calculseul3.chiffre3.Text = chiffre3d
                        calculseul3.chiffre4.Text = chiffre1g
                        calculseul3.signe2.Text = "+"

                    ElseIf operation = 2 Then

                        ' Greater first; a tie shows chiffre1g first.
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

                ' Row three here uses the right-hand neighbour found above, not a piece above.
                If trh3 = 1 Then

                    If operation = 1 Then

                        calculseul3.chiffre5.Text = chiffre4g
                        calculseul3.chiffre6.Text = chiffre1d
                        calculseul3.signe3.Text = "+"

                    ElseIf operation = 2 Then

                        ' Greater first; a tie shows chiffre1d first.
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


                ' Unused rows are marked "/" and disabled, just as in the other placements.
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
                ' The nombrechiffre prefix goes on row one always and on rows two and three only
                ' when their flags are set.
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

        ' No placement seated the piece, so it goes back to triangle19_1's position while staying
        ' enabled.
        If trg1 = 0 And trg2 = 0 And trg3 = 0 Then

            triangle19_6.Top = triangle19_1.Top
            triangle19_6.Left = triangle19_1.Left

        End If

        ' The counter rises only on a release that reaches this point with a seat recorded. Every
        ' Exit Sub above skips it, including those reached after a snap.
        If trg1 = 1 Or trg2 = 1 Or trg3 = 1 Then

            compteurtriangle += 1
            compteur.Text = compteurtriangle

        End If

    End Sub

End Class
